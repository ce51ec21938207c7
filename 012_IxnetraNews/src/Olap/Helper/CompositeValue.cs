/*
 * Holds one value slot per cube for a single tuple, and reports either the sum of the filled slots
 * or one chosen slot.
 */
namespace Ixnetra.News.Olap.Helper
{
	using System;

	/// <summary>
	/// Represent among the same Tupla the different values send by the different cubes 
	/// </summary>
	[Serializable]
	public class CompositeValue
	{
		private object[] values;	

		public CompositeValue(int indexCount)
		{
			values = new object[indexCount];
		}
		
		public object Value
		{
			get { return GetValueFiltered(-1); }
		}

		/// <summary>
		/// With -1, every non-null slot is summed: slots 2, null, 3 give 5. With any other index,
		/// that slot alone is returned. An empty slot, or an index past the end, yields null.
		/// </summary>
		public object GetValueFiltered(int cubeFilter) 
		{
			decimal accumulated = 0;
			bool error = true;
			if (cubeFilter == -1) 
			{
				for (int i=0; i<values.Length; i++)
					if (values[i]!=null)
				{
					accumulated+=(decimal)values[i];					
					error = false;
				}
			}
			else 
			{
				if(cubeFilter < values.Length && values[cubeFilter]!=null)
				{
					accumulated = (decimal)values[cubeFilter];
					error = false;
				}
			}
			return error ? null : (object)accumulated;
		}
	
		/// <summary>
		/// Stores boxed decimals, which is the type the unboxing in GetValueFiltered expects.
		/// </summary>
		public decimal this[int index]
		{			
			set { values[index] = value; }
		}
	}
}
