/*
 * Checks both sides of the exception manager. A logged exception returns a path from which the
 * same type and message are read back. The parser maps known exception kinds to fixed user texts
 * and keeps the message of any other kind.
 */
using System;
using System.IO;
using Ixnetra.News.ExceptionsManager;
using Xunit;

namespace Ixnetra.News.Tests
{
	public class ExceptionsManagerTests
	{
		[Fact]
		public void LoggedExceptionIsReadBack()
		{
			string path = Manager.LogException(new InvalidOperationException("cube is gone"));

			Assert.NotEqual("", path);
			Exception back = Manager.GetException(path);
			Assert.IsType<InvalidOperationException>(back);
			Assert.Equal("cube is gone", back.Message);
		}

		[Fact]
		public void ParserNamesKnownFailures()
		{
			// NullReferenceException becomes "Internal error" with its message in parentheses on a
			// new line. A TargetInvocationException is unwrapped to its inner exception, and a
			// missing file is reported by file name.
			Assert.Equal("Internal error\n(x)", Parser.ParseException(new NullReferenceException("x")));
			Assert.Equal("The value is too large", Parser.ParseException(new OverflowException()));
			Assert.Equal("inner", Parser.ParseException(
				new System.Reflection.TargetInvocationException(new Exception("inner"))));
			Assert.Equal("File not found: a.dll", Parser.ParseException(
				new System.Reflection.TargetInvocationException(new FileNotFoundException("m", "a.dll"))));
		}

		[Fact]
		public void ParserKeepsTheTextOfAnyOtherWebError()
		{
			Assert.Equal("The operation has timed out", Parser.ParseException(new System.Net.WebException("The operation has timed out")));
		}
	}
}
