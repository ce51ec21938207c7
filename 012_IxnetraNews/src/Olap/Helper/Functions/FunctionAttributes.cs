/*
 * Declares a class-level attribute that carries a function's name, sign, precedence, visibility
 * and minimum and maximum parameter counts. Every shorter constructor chains to the six-argument
 * one and fills in defaults for what it omits. Values are fixed at construction and exposed
 * through read-only properties.
 */
using System;
namespace Ixnetra.News.Olap.Helper.Functions
{
	#region FunctionAttributes
	/// <summary>
	/// AllowMultiple = false limits each class to one instance, and Inherited = true lets
	/// reflection with inheritance report it on derived classes.
	/// </summary>
	[AttributeUsage(AttributeTargets.Class, Inherited = true, AllowMultiple = false)]
	public class FunctionAttributes : Attribute
	{
		private string _name;
		private string _sign;
		private int _iMaxParamenters;
		private int _iMinParamenters;
		private int _precedence;
		private bool _visible;
		/// <summary>
		/// The only constructor that assigns fields, so any new field must be set here.
		/// </summary>
		public FunctionAttributes(string Name, int Precedence, string Sign, int iMinParamenters, int iMaxParamenters, bool Visible)
		{
			_name = Name;
			_sign = Sign;
			_iMaxParamenters = iMaxParamenters;
			_iMinParamenters = iMinParamenters;
			_precedence = Precedence;
			_visible = Visible;
		}
		/// <summary>
		/// Omitted precedence becomes Int32.MaxValue - 1, sign becomes null and Visible becomes
		/// true.
		/// </summary>
		public FunctionAttributes(string Name, int iMinParamenters, int iMaxParamenters):this(Name, Int32.MaxValue-1, null, iMinParamenters, iMaxParamenters, true)
		{
		}
		/// <summary>
		/// An omitted maximum becomes Int32.MaxValue.
		/// </summary>
		public FunctionAttributes(string Name, int iMinParamenters): this(Name, Int32.MaxValue-1, null, iMinParamenters, Int32.MaxValue, true)
		{
		}
		public FunctionAttributes(string Name, int Precedence, string Sign, int iMinParamenters): this(Name, Precedence, Sign, iMinParamenters, Int32.MaxValue, true)
		{
		}
		public FunctionAttributes(string Name, int Precedence, string Sign, int iMinParamenters, int iMaxParamenters): this(Name, Precedence,  Sign, iMinParamenters, iMaxParamenters, true)
		{
		}
		public FunctionAttributes(string Name, int iMinParamenters, int iMaxParamenters, bool Visible):this(Name, Int32.MaxValue-1,null ,iMinParamenters, iMaxParamenters, Visible)
		{
		}
		public FunctionAttributes(string Name, int iMinParamenters, bool Visible):this(Name, Int32.MaxValue-1,null ,iMinParamenters, Int32.MaxValue, Visible)
		{
		}
		public FunctionAttributes(string Name, int Precedence, string Sign, int iMinParamenters, bool Visible):this(Name, Precedence, Sign, iMinParamenters, Int32.MaxValue, Visible)
		{
		}
		/// <summary>
		/// Getters only, so attribute data cannot change after construction.
		/// </summary>
		public string Name{get{return _name;}}
		public string Sign{get{return _sign;}}
		public int iMaxParamenters{get{return _iMaxParamenters;}}
		public int iMinParamenters{get{return _iMinParamenters;}}
		public int Precedence{get{return _precedence;}}
		public bool Visible{get{return _visible;}}
	}
	#endregion
}
