using System;
using System.Data;
using System.IO;
using Ixnetra.News.Serializing;
using Ixnetra.News.Entities;
using System.Reflection;
namespace Ixnetra.News.Server.Persistance
{
	/// <summary>
	/// Base class that contains the methods for serializing...
	/// </summary>
	public abstract class TableBase
	{
		protected string _connectionString;
		protected string _tableName;
		protected bool _isLargeEntity;

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="connectionString">Path where the file will be stored.</param>
		/// <param name="tableType">Type of data that will be serialized. This is used to get the name of the table.</param>
		public TableBase (string connectionString, Type tableType)
		{
			_connectionString = connectionString;
			_tableName = tableType.Name;
			object[] attr = tableType.GetCustomAttributes(typeof(LargeEntityAttribute), true);
			_isLargeEntity = attr.Length > 0;
		}
		
		
		/// <summary>
		/// Overload for array reads starting at row 0; arrayType is required whenever isArray is
		/// true.
		/// </summary>
		protected object FieldToObject(System.Data.DataView t, bool isArray, Type arrayType)
		{
			return FieldToObject(t, isArray, 0, arrayType);
		}
		protected object FieldToObject(System.Data.DataView t, bool isArray)
		{
			return FieldToObject(t, isArray, 0, null);
		}
		protected object FieldToObject(System.Data.DataView t, bool isArray, int iPos)
		{
			return FieldToObject(t, isArray, iPos, null);
			
		}
		
		/// <summary>
		/// Builds entities from view rows starting at iPos. In array mode it returns an arrayType
		/// array of Count - iPos items; otherwise it returns only the entity at iPos.
		/// </summary>
		protected object FieldToObject(System.Data.DataView t, bool isArray, int iPos, Type arrayType)
		{
			if (isArray && arrayType == null)
				throw new Exception("Cannot request an error omitting type.");
			
			// iPos is -1 when DataView.Find has no match, so a miss gives null, or an empty array
			// in array mode.
			if (t.Count == 0 || iPos == -1)
			{
				if (isArray) return Array.CreateInstance(arrayType, 0);
				return null;
			}
			else
			{
				object[] output;
				if (isArray) output = (object[])Array.CreateInstance(arrayType, t.Count - iPos);
				else output = new object[1];
				
				for (var i = iPos; i < t.Count; i++)
				{
					// The entity type is resolved by table name from the Ixnetra.News.Types
					// assembly, so the table name must equal an entity class name there.
					var handle = (System.Runtime.Remoting.ObjectHandle)Activator.CreateInstance("Ixnetra.News.Types", "Ixnetra.News.Entities." + _tableName);
					BaseStorageElement e = (BaseStorageElement)handle.Unwrap();
					
					// Loaded entities are flagged as not new, so a later Set updates the row
					// instead of inserting it.
					BaseManager.setNew(e, false);
					
					e.id = GetGUID(t[i]["id"]);
					e.Name = (string)t[i]["Name"];
					if (t[i]["Parent"] != System.DBNull.Value)
						e.Parent = GetGUID(t[i]["Parent"]);
					else e.Parent = Guid.Empty;
					
					if (t[i]["Content"] != DBNull.Value)
                    {
                    	byte[] content = (byte[])t[i]["Content"];
                        // Type names inside the stored content are rewritten before deserializing.
                        // The third Replace restores the Server.MDX names that the first one also
                        // changed.
                        string s = System.Text.Encoding.GetEncoding(28591).GetString(content); // Latin-1 gives every byte back as it was; Encoding.Default is UTF-8 under Mono and would not
                        s = s.Replace("norlevex.Newton.", "   Ixnetra.News."); //sustituimos todos las referencias a Newton por las equivalentes de Ixnetra.News
                        s = s.Replace("norlevex.UI.",  " Ixnetra.UI.");		//sustituimos todos las referencias a UI por las equivalentes de Ixnetra.UI
                        s = s.Replace("   Ixnetra.News.Server.MDX", "norlevex.Newton.Server.MDX"); //para que no sustituya también en Ixnetra.News
                        // The rewritten bytes are written back into the row, so the view's
                        // underlying table holds the converted content.
                        t[i]["Content"] = System.Text.Encoding.GetEncoding(28591).GetBytes(s);


                        
						MemoryStream ms = new MemoryStream((byte[])t[i]["Content"], false);
						Serializator s2 = new Serializator();
						//[20090922] Compatibility with 58 and less versions on serialized options
						if (!Serializator.ManagedTypes.Contains(typeof(OlapServer)))
							Serializator.ManagedTypes.Add(typeof(OlapServer));
						//END [20090922]
						try{
							object[] val = (object[])(s2.Deserialize(ms));
							// The content is a flat array of alternating field-name and value
							// pairs.
							for (int j = 0; j < val.Length; j+=2)
							{
								string n = (string)val[j];
								object v = val[j+1];
								
								// en según que casos n puede ser null, en cuyo caso imposible sacar $fieldInfo;
								if(n != null)
								{
		                            FieldInfo fieldInfo = e.GetType().GetField(n);
		                            // Stored fields that no longer exist on the type are ignored.
		                            if (fieldInfo != null)
		                                fieldInfo.SetValue(e, v);
						        }
	                        }
	                    } catch (Exception ae)
	                    { e.Name += "[missing]"; }
                    }
                    output[i - iPos] = e;
                    if (!isArray)
                        break;
				}
				
				if (isArray) return output;
				return output[0];
			}
		}


        private Guid GetGUID(object o)
        {
            if (o is Guid)
            {
                return (Guid)o;
            }
            else
            {
                // Backends that store ids as text return strings, which are parsed here.
                return new Guid(o.ToString());
            }
        }
		
		/// <summary>
		/// Serializes only the public fields declared below BaseStorageElement, as name/value pairs
		/// read back by FieldToObject.
		/// </summary>
		protected byte[] ObjectToField(BaseStorageElement value)
		{
			System.Reflection.FieldInfo[] fis = value.GetType().GetFields();
			
			// The array is sized by the number of subclass-only fields.
			int n = fis.Length - typeof(BaseStorageElement).GetFields().Length;
            Object[] o = new object[n * 2];
			
			int j, k = 0;
			FieldInfo fi;
			for (j = 0; j < fis.Length; j++ )
			{
				fi = fis[j];
				if (typeof(BaseStorageElement).GetField(fi.Name) == null)
				{
					// Entries are indexed by a separate counter of subclass-only fields.
					o[k * 2] = fi.Name;
					o[k * 2 + 1] = fi.GetValue(value);
					k++;
				}
			}
			
			MemoryStream ms = new MemoryStream();
			Serializator s = new Serializator();
			s.Serialize(ms, o);
			return ms.ToArray();
		}
	}
}
