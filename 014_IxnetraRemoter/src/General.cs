using System.Reflection;
using System.Data.SqlClient;
using System.Data;

namespace Ixnetra.Remoter
{
	internal class General
	{
		/// <summary>
		/// Copy collection values to an object 
		/// </summary>
		/// <param name="collection"></param>
		/// <param name="obj"></param>
		static public void Fields_ArrayToObject ( object[] collection , object obj)
		{
			FieldInfo[] objFields = obj.GetType().GetFields();
			if ( objFields.Length > 0 )
			{
				for ( int i = 0 ; i < objFields.Length ; i++ )
				{
					objFields[i].SetValue( obj , collection[i]);
				}
			}
		}

		/// <summary>
		/// Copy the fields values of an object to an array
		/// </summary>
		/// <param name="obj"></param>
		static public object[] Fields_ObjectToArray ( object obj )
		{
			object[] ret = null;
			FieldInfo[] objFields = obj.GetType().GetFields();

			if ( objFields.Length > 0 )
			{
				ret = new object[objFields.Length];
				for ( int i = 0 ; i < objFields.Length ; i++ )
				{
					ret[i] = objFields[i].GetValue(obj);
				}
			}
			return ret;
		}

	}
}
