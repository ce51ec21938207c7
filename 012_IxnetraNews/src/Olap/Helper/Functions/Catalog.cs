namespace Ixnetra.News.Olap.Helper.Functions 
{
	using System;
	using System.Reflection;
	using System.Collections;
	using System.Collections.Specialized;
   
	/// <summary>
	/// This class offers static procedures for reading and executing functions
	/// </summary>
	public class Catalog
	{
		/// <summary>
		/// Static Member functions
		/// </summary>
		static	private ArrayList	prAllFunctions =null;
		/// <summary>
		/// Operators are filled during the function scan, so every accessor triggers
		/// GetAllFunctions first.
		/// </summary>
		static	private string[]	prOperators;
		/// <summary>
		/// Maps each operator sign to the precedence of the first function that declared it.
		/// </summary>
		static	private ListDictionary auxPrecedenceByPosition = new ListDictionary();
		static	private string[] _functionNames;
		/// <summary>
		/// Returns a list of all available functions
		/// </summary>
		public static ArrayList Functions
		{
			get
			{
				if (prAllFunctions==null)
					prAllFunctions = GetAllFunctions();
				return prAllFunctions;
			}
		}

		/// <summary>
		/// Returns a list of all available operators
		/// </summary>
		public static string[] Operators
		{
			get
			{
				// Operators are only built as a side effect of loading functions, so functions are
				// loaded even though they are not returned here.
				if (prAllFunctions==null)
					prAllFunctions = GetAllFunctions();	
				return prOperators;
			}
		}

		/// <summary>
		/// Returns the Function's name based on a given type. Used for the Solve method.
		/// </summary>
		public static string GetFunctionName(Type t)
		{
			// Only direct subclasses are accepted; a type deriving through an intermediate class
			// such as Identity is rejected.
			if (t.BaseType != typeof(Function))
				throw new Exception("Type does not inherit from 'Function'");
			
			// A new instance is created just to read its name.
			return ((Function)System.Activator.CreateInstance(t)).Name;
		}

		
		/// <summary>
		/// Returns a function instance by name
		/// </summary>
		public static Function GetFunction(string Name)
		{
			foreach (Function f in Functions)
				if (f.Name.ToUpper() == Name.ToUpper())
					return f;
			return null;
		}

		/// <summary>
		/// Returns a function instance by operator
		/// </summary>
		public static Function GetFunctionByOperator(string Operator)
		{
			// Do not use Equals() instead of =
			foreach (Function f in Functions)
				if (f.Sign!=null && f.Sign == Operator)
					return f;
			return null;
		}

		private static ArrayList GetAllFunctions()
		{
			ArrayList list = new ArrayList();
            
			// Only the assembly defining FunctionAttributes is scanned, so functions in other
			// assemblies are never listed.
			Assembly asm = Assembly.GetAssembly(typeof(Ixnetra.News.Olap.Helper.Functions.FunctionAttributes));
			Type[] typearr = asm.GetTypes();

			foreach(Type t in typearr)
				if(t.IsSubclassOf(typeof(Ixnetra.News.Olap.Helper.Functions.Function))
					&& t != typeof(Helper.Functions.Parenthesis)
                    && (!t.Equals(typeof(Ixnetra.News.Olap.Helper.Functions.Bound)) || Ixnetra.News.Entities.Features.Current.Contains(Ixnetra.News.Entities.FeaturesEnum.Bound))
                    
					)
				{
					list.Add(Activator.CreateInstance(t));
					//Adds  the operator char to the list of all the Operators
					AddOperatorToList((Ixnetra.News.Olap.Helper.Functions.Function)list[list.Count-1]);
				}
			//Sorts Operators and functions by precedence values
			list = SortByPrecedence(list);
			// Operators are sorted separately, because one sign may belong to several functions
			// but appears once.
			SortOperatorPrecedence();
			GenerateNameList(list);
			return list;
		}

		private static void GenerateNameList(ArrayList functions)
		{
			_functionNames = new string[functions.Count];
			int i = 0;
			foreach(Function f in functions)
			{
				_functionNames[i] = f.Name.ToUpper();
				i++;
			}
		}
		
		public static string[] FunctionNames
		{
			get
			{
				if (_functionNames==null)
					GetAllFunctions();
				return _functionNames;
			}
		}
		/// <summary>
		///	Sorts the list of functions in list by the value of their precedence field
		/// </summary>
		private static ArrayList SortByPrecedence(ArrayList list)
		{
			// Selection sort: each pass takes the lowest-precedence function not yet taken, so
			// equal precedences keep their scan order.
			ArrayList sortedArray = new ArrayList();
			Function minValue = null;
			for(int j = 0 ; j < list.Count ; j ++)
			{
				foreach(Function f in list)
				{
					if(minValue==null || f.Precedence < minValue.Precedence)
					{
						if(!sortedArray.Contains(f))
						{
							minValue = f;
						}
					}
				}
				sortedArray.Add(minValue);
				minValue = null;
			}
			return sortedArray;
		}

		/// <summary>
		/// Sorts operators list using their precedece field values 
		/// </summary>
		private static void SortOperatorPrecedence()
		{
			//copy the ArrayList to Array
			prOperators = new string[auxPrecedenceByPosition.Count];

			int j=0;
			int	minValue = int.MaxValue;
			// When more entries remain than distinct operators, the last found operator repeats;
			// the loop relies on each key being unique.
			string  minOperator = string.Empty;

			for (; j < prOperators.Length ; j++)
			{
				foreach (DictionaryEntry entry in auxPrecedenceByPosition)
				{
					if ((int)entry.Value < minValue && !Exists(entry.Key.ToString()))
					{
						minValue = (int)entry.Value;
						minOperator = entry.Key.ToString();
					}
				}
				prOperators[j] = minOperator;
				minValue = int.MaxValue;
			}
		}
		/// <summary>
		/// Checks to see if the given operator has been added before in prOperators array
		/// </summary>
		/// <param name="ch"></param>
		/// <returns></returns>
		private static bool Exists( string ch )
		{
			for (int i=0; i < prOperators.Length ; i++ )
			{
				// The array fills from the front, so the first null marks the end of the operators
				// placed so far.
				if (prOperators[i] == null)
				{
					break;
				}
				if (prOperators[i].ToString() == ch)
					return true;

			}
			return false;
		}
		/// <summary>
		/// Adds the given function's operator to the list of all the operators
		/// </summary>
		 
		private static void AddOperatorToList(Function f)
		{
			if (auxPrecedenceByPosition == null)
				auxPrecedenceByPosition = new ListDictionary();
			// The first function seen with a sign keeps it; later duplicates are ignored.
			if (f.Sign != null && !auxPrecedenceByPosition.Contains(f.Sign))
				auxPrecedenceByPosition.Add(f.Sign, f.Precedence);
		}


		/// <summary>
		/// Returns true if any function of this category is visible (could be used in GUI).
		/// </summary>
		/// <param name="Category"></param>
		/// <returns></returns>
		public static bool CategoryHasVisibleFunctions(FunctionCategory Category)
		{
			foreach (Function f in Functions)
				if (f.Category() == Category && f.Visible)
					return true;
			return false;
		}
	}

}
