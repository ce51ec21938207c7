namespace Ixnetra.News.Olap.Helper.Functions
{
	using System;	
	
	[Serializable]
	public class Scalar
	{
		public decimal Value;
		public bool Error;
        /// <summary>
        /// decimal.MaxValue marks a scalar with no meaningful value, as in the error constructor.
        /// </summary>
        public Scalar() : this(decimal.MaxValue,false) { }
        
		/// <summary>
		/// Constructs a Scalar object with the given number as value
		/// </summary>
		/// <param name="value">The Scalar's value</param>
		public Scalar(decimal value) : this(value,false)
		{	
		}
		/// <summary>
		/// Constructs a Scalar object with the given flag as Error value(please see the definition for the Error property)
		/// </summary>
		/// <param name="error">The Scalar Value's error flag</param>

		public Scalar(bool error) : this(decimal.MaxValue,error)
		{	
		}
		/// <summary>
		/// Constructs a Scalar object with the given number and error flag
		/// </summary>
		/// <param name="value">The Scalar's value</param>
		/// <param name="error">The Scalar Value's error flag</param>
		public Scalar(decimal value,bool error)
		{
			this.Value = value;
			this.Error = error;
		}
	}
	
	[Serializable]
	public class NullElement : Scalar	
	{
		/// <summary>
		/// A value of -1 with no error flag marks a null element.
		/// </summary>
		public NullElement() : base(-1,false)
		{}
	}	
	
	[Serializable]
	public class Result
	{
		public Result()
		{
		}
		public string ColumnTuple;
		public string RowTuple;
		public Scalar Value;
	}
}
