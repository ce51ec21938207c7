using System;
using System.IO;
using System.Collections;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;

namespace Ixnetra.News.Serializing
{
	/// <summary>
	/// Serializator serializes and deserializes streams and objects (including custom types)
	/// It can serialize information to/from files as well.	
	/// </summary>
	public class Serializator
	{
		public Serializator()
		{
		}

		/// <summary>
		/// Deserializes stream to object
		/// </summary>
		/// <param name="s">Stream</param>
		/// <returns>Object</returns>
		public object Deserialize(Stream s)
		{
			BinaryFormatter deserializer = new BinaryFormatter();
			deserializer.Binder = new SerializatorBinder();

			SurrogateSelector selector = new SurrogateSelector();
			foreach (Type t in ManagedTypes)
				selector.AddSurrogate(t, new StreamingContext(StreamingContextStates.All), new SerializatorSurrogate());
			deserializer.SurrogateSelector = selector;

			return deserializer.Deserialize(s);
		}

		/// <summary>
		///  Serializes an object to stream
		/// </summary>
		/// <param name="m">Stream</param>
		/// <param name="o">Object</param>
		public void Serialize(Stream m, object o)
		{
			BinaryFormatter serializer = new BinaryFormatter();

			serializer.Serialize(m, o);
		}


		/// <summary>
		/// Serializes an object to a file on the disk
		/// </summary>
		/// <param name="fileName">File name</param>
		/// <param name="o">Object</param>
		public void SerializeToFile(string fileName, object o)
		{
			Stream m = new FileStream(fileName, FileMode.Create);
			Serialize(m, o);		
			m.Close();
		}


		/// <summary>
		/// Deserialize Object from a file
		/// </summary>
		/// <param name="fileName">File name</param>
		/// <returns>Object</returns>
		public object DeserializeFromFile(string fileName)
		{
			Stream s = new FileStream(fileName, FileMode.Open);
			object o = Deserialize(s);
			s.Close();
			return o;

		}

		/// <summary>
		/// Deserializes object from a stream using XML serialization (XMLSerializer)
		/// Note: Custom serialization will not deserialize object. Use only for single objects!
		/// </summary>
		/// <param name="s">Stream</param>
		/// <param name="type">Type of the object</param>
		/// <returns>Object</returns>
		public object DeserializeXML(Stream s, Type type)
		{
			System.Xml.Serialization.XmlSerializer deserializer = 
				new System.Xml.Serialization.XmlSerializer(type);
			return deserializer.Deserialize(s);			
		}

		/// <summary>
		/// Serializes object to a stream using XML serialization (XMLSerializer)
		/// Note: Custom serialization will not serialize object. Use only for single objects!
		/// </summary>
		/// <param name="m">Stream</param>
		/// <param name="o">Object</param>
		public void SerializeXML(Stream m, object o)
		{
			System.Xml.Serialization.XmlSerializer serializer = 
				new System.Xml.Serialization.XmlSerializer(o.GetType());
			serializer.Serialize(m, o);
		}


		/// <summary>
		/// Managed types to be serialized and deserialized using its own surrogate.
		/// </summary>
		public static ArrayList ManagedTypes = new ArrayList();

	
	}


	/// <summary>
	/// Serialization binder instructs preprocessing of objects during serialization/deserialization process.
	/// </summary>
	public class SerializatorBinder : SerializationBinder
	{
		/// <summary>
		/// Method BindToType is called for every structure/type in the serialized stream.
		/// </summary>
		/// <param name="assemblyName">Full assembly name</param>
		/// <param name="typeName">Full type name</param>
		/// <returns>Type</returns>
		public override Type BindToType(string assemblyName, string typeName)
		{
			Type t = null;
	
			if (typeName.StartsWith(" ")) typeName = typeName.TrimStart();

			t = Type.GetType(string.Format("{0}, {1}", typeName, assemblyName));
			

			return t;
		}

		
	}


	/// <summary>
	/// ISerializationSurrogate is current method for creating custom serializators.
	/// It enables defining of serialization statements on object level.
	/// </summary>
	public class SerializatorSurrogate : ISerializationSurrogate
	{
		public SerializatorSurrogate()
		{
		}

		/// <summary>
		/// Stores nothing; only deserialization is handled by this surrogate.
		/// </summary>
		/// <param name="obj">Object</param>
		/// <param name="info">SerializationInfo</param>
		/// <param name="context">StreamingContext</param>
		public void GetObjectData(object obj, System.Runtime.Serialization.SerializationInfo info, StreamingContext context)
		{
		}

		/// <summary>
		/// Sets the object data from serialization info (deserialized data preprocessed by binder)
		/// </summary>
		/// <param name="obj">Object</param>
		/// <param name="info">SerializationInfo</param>
		/// <param name="context">StreamingContext</param>
		/// <param name="selector">ISurrogateSelector</param>
		/// <returns>Deserialized object</returns>
		public object SetObjectData(object obj, SerializationInfo info, StreamingContext context, 
			ISurrogateSelector selector)
		{
			if (obj.GetType().Name == "Format" || obj.GetType().Name == "FormatFull")
			{
				object[] values = (object[])info.GetValue("Values", typeof(object[]));
				System.Reflection.FieldInfo f = obj.GetType().GetField("Values");
				f.SetValue(obj, values);

				bool[] isnull = (bool[])info.GetValue("IsNull", typeof(bool[]));
				f = obj.GetType().GetField("IsNull");
				f.SetValue(obj, isnull);
				if (obj.GetType().Name == "FormatFull")
				{
					bool[] isconflicted = (bool[])info.GetValue("IsConflicted", typeof(bool[]));
					f = obj.GetType().GetField("IsConflicted");
					f.SetValue(obj, isconflicted);

				}

				return null;
			}

			foreach (System.Reflection.FieldInfo field in
				obj.GetType().GetFields(System.Reflection.BindingFlags.Public |
					System.Reflection.BindingFlags.Instance))
			{
				object value = null;
				bool ok = true;
				try
				{
					value = info.GetValue(field.Name, field.FieldType);
				}
				catch { ok = false; }
				if (ok) field.SetValue(obj, value);
			}
			// set PropertyInfo members and its values
			foreach (System.Reflection.PropertyInfo property in
				obj.GetType().GetProperties(System.Reflection.BindingFlags.Public |
					System.Reflection.BindingFlags.Instance))
				if (property.CanRead && property.CanWrite)
				{
					object value = null;
					bool ok = true;
					try
					{
						if (property.Name.ToLower() == "server") value = info.GetValue("_server", property.PropertyType);
						else value = info.GetValue(property.Name, property.PropertyType);
					}
					catch { 
						ok = false; 
					}
					if (ok)  property.SetValue(obj, value, new object[] {});
				}


			return null;


		}
	}
}
