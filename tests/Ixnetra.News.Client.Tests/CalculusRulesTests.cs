using System;
using Ixnetra.News.Editor;
using Ixnetra.News.Entities;
using Ixnetra.News.Olap.Helper;
using Ixnetra.News.Olap.Helper.Functions;
using Ixnetra.News.UI.Controls;
using Xunit;

namespace Ixnetra.News.Client.Tests
{
	/// <summary>
	/// The calculus panel's rules on formulas of plain numbers, the way its Apply takes a formula:
	/// CalculusSyntax checks it, CalculusParser rewrites it into nested calls, CalculusBuilder makes
	/// the 012 function tree, which is solved.
	/// </summary>
	public class CalculusRulesTests
	{
		readonly CalculusManager manager;
		readonly FormulaTextBox box = new FormulaTextBox();

		public CalculusRulesTests()
		{
			// the function catalog offers Bound only under its feature and is read once
			Features.Current[FeaturesEnum.Bound] = null;
			manager = new CalculusManager(box, null);
		}

		/// <summary>The value, null when missing, decimal.MinValue for an error (#ERR).</summary>
		decimal? Eval(string formula)
		{
			Function f = (Function)manager.Builder.BuildFunction(manager.Parser.ParseFormula(formula));
			Scalar s = f.Solve(new DimensionContext(0));
			if (s == null) return null;
			return s.Error ? decimal.MinValue : decimal.Round(s.Value, 6);
		}

		[Theory]
		[InlineData("2 + 3 * 4", 14)]
		[InlineData("(2 + 3) * 4", 20)]
		[InlineData("2 * 3 ^ 2", 18)]
		[InlineData("10 - 4 - 3", 3)]
		[InlineData("8 / 4 / 2", 1)]
		[InlineData("2 / 4 * 10", 5)]
		[InlineData("-2 * 3", -6)]
		[InlineData("2 - -3", 5)]
		[InlineData("1 + 2 > 2", 1)]
		[InlineData("1 = 1 & 2 > 3", 0)]
		[InlineData("Sum(1, 2) * (3 + 4)", 21)]
		[InlineData("Max(1, Min(4, 2), 3)", 3)]
		public void OperatorsBindByPrecedenceAndFunctionsNest(string formula, double value)
		{
			Assert.Equal((decimal)value, Eval(formula));
		}

		[Fact]
		public void StatisticalFunctions()
		{
			Assert.Equal(10m, Eval("Sum(1, 2, 3, 4)"));
			Assert.Equal(5m, Eval("Avg(2, 4, 9)"));
			Assert.Equal(2m, Eval("Min(7, 2, 9)"));
			Assert.Equal(9m, Eval("Max(7, 2, 9)"));
			Assert.Equal(3m, Eval("Count(7, 0, 9)"));
			Assert.Equal(1m, Eval("StdDev(1, 2, 3)"));
			Assert.Equal(2.5m, Eval("Ratio(4, 10)"));
			Assert.Equal(25m, Eval("RatioP(4, 1)"));
			Assert.Equal(7m, Eval("Variance(10, 3)"));
			Assert.Equal(10m, Eval("VarianceP(110, 100)"));
		}

		[Fact]
		public void MathFunctions()
		{
			Assert.Equal(3m, Eval("Abs(0 - 3)"));
			Assert.Equal(2m, Eval("Int(2.5)"));
			Assert.Equal(1m, Eval("Modulus(7, 3)"));
			Assert.Equal(1.24m, Eval("Round(1.2361, 2)"));
			Assert.Equal(-1m, Eval("Sign(0 - 5)"));
			Assert.Equal(3m, Eval("Sqrt(9)"));
			Assert.Equal(-4m, Eval("Opposite(4)"));
			Assert.InRange(Eval("Rand(10)").Value, 0m, 10m);
		}

		[Fact]
		public void LogicalAndConditionalFunctions()
		{
			Assert.Equal(1m, Eval("And(1, 2 >= 2)"));
			Assert.Equal(0m, Eval("Or(0, 3 <> 3)"));
			Assert.Equal(1m, Eval("Or(0, 1 <= 2)"));
			Assert.Equal(1m, Eval("Not(0)"));
			Assert.Equal(1m, Eval("IsZero(2 - 2)"));
			Assert.Equal(0m, Eval("False()"));
			Assert.Equal(1m, Eval("True()"));
			// If returns its third argument when the condition is false or missing, else its second
			Assert.Equal(30m, Eval("If(1 > 2, 20, 30)"));
			Assert.Equal(20m, Eval("If(2 > 1, 20, 30)"));
			Assert.Equal(30m, Eval("If(Count(), 20, 30)"));
		}

		/// <summary>Apply parses the formula while the box holds it, so the box is filled first.</summary>
		[Theory]
		[InlineData("2 * (3 + -4)", -2)]
		[InlineData("(1 + 2) * (3 - -4)", 21)]
		public void ANegativeNumberAfterRewrittenPartsKeepsItsSign(string formula, double value)
		{
			box.Text = formula;
			Assert.Equal((decimal)value, Eval(formula));
		}

		[Fact]
		public void EmptyParenthesesAreMarked()
		{
			foreach (string bad in new[] { "2 * ()", "2 * (  )" })
			{
				box.Text = bad;
				manager.Syntax.ValidateSyntaxAndDisplayErrors();
				Assert.False(box.IsValid, bad);
			}
		}

		[Fact]
		public void BadSyntaxIsMarkedAndSolvingErrorsAreReported()
		{
			foreach (string bad in new[] { "2 + * 3", "Avg(2, 3", "Foo(2)", "2 3" })
			{
				box.Text = bad;
				Assert.Equal("", manager.Syntax.ValidateSyntaxAndDisplayErrors());
				Assert.False(box.IsValid, bad);
			}
			box.Text = "Avg(2,    3)";
			Assert.Equal("Avg(2, 3)", manager.Syntax.ValidateSyntaxAndDisplayErrors());
			Assert.True(box.IsValid);

			Assert.Equal(decimal.MinValue, Eval("1 / 0"));
			Exception e = Assert.ThrowsAny<Exception>(() => Eval("Ratio(1, 2, 3)"));
			Assert.Contains("ERR_PARAMETRO_CANTIDAD", e.Message);
		}
	}
}
