/*
 * Holds named values in a NameObjectCollectionBase that always starts with two reserved entries, a
 * version at position 0 and a type name at position 1, and hides them from Count and the integer
 * indexer. SaveObject copies an object's public fields and writable non-indexed properties into
 * the bag by reflection. LoadObject writes entries back onto an object by name, falling back to
 * HardCast when a stored value cannot be assigned directly. The whole bag is written to or read
 * from a file (optionally through a Deflate stream) or a byte array with Serializator. The
 * reserved entries must stay first, because the offsets of 2 used throughout depend on that order.
 */
using System;
using System.Collections.Specialized;
using System.ComponentModel;
using System.IO;

using System.Reflection;
using System.Runtime.Serialization;

using ICSharpCode.SharpZipLib.Zip.Compression;
using ICSharpCode.SharpZipLib.Zip.Compression.Streams;

using Ixnetra.News.Serializing;

namespace Ixnetra.News.UI.Controls
{
    [Serializable]
    public class PropertyBag : NameObjectCollectionBase
    {
        /// <summary>
        /// Reads and writes slot 1 by position, which the constructor seeds with an empty string.
        /// </summary>
        internal string TypeFullNamespace
        {
            get
            {
                return (string)base.BaseGet(1);
            }
            set
            {
                base.BaseSet(1, value);
            }
        }

        /// <summary>
        /// Reads slot 0 through Convert.ToInt16, so the boxed int 0 stored by the constructor comes
        /// back as short 0; a stored value above 32767 would throw OverflowException.
        /// </summary>
        internal short Version
        {
            get
            {
                return Convert.ToInt16(base.BaseGet(0));
            }
            set
            {
                base.BaseSet(0, value);
            }
        }

        /// <summary>
        /// Returns a fixed 100, independent of the Version slot stored in the collection.
        /// </summary>
        internal short internalVersion
        {
            get
            {
                return 100;
            }
        }
    
        internal PropertyBag()
        {
            // These two entries must be added first and in this order, since Version reads index
            // 0, TypeFullNamespace reads index 1, and Count and the indexer shift by 2.
            base.BaseAdd("_Version", 0);
            base.BaseAdd("TypeFullNamespace", "");
        }

        public override int Count
        {
            get
            {
                // Excludes the two reserved slots: a new bag reports 0, and one with three added
                // entries reports 3.
                return base.Count - 2;
            }
        }

        public object this[int i]
        {
            get
            {
                // Index i maps to underlying position i + 2, so this[0] is the first added entry,
                // not the version.
                return base.BaseGet(i + 2);
            }
        }

        /// <summary>
        /// Deserialization constructor; the base class restores every entry, the reserved ones
        /// included.
        /// </summary>
        public PropertyBag( SerializationInfo info,StreamingContext context ):base(info,context)
		{
		}

        /// <summary>
        /// Passes through to IsReadOnly; once true, BaseAdd and BaseSet throw
        /// NotSupportedException, so Add and the Version and TypeFullNamespace setters fail.
        /// </summary>
        internal bool ReadOnly
        {
            get
            {
                return base.IsReadOnly;
            }
            set
            {
                base.IsReadOnly = value;
            }
        }

        public void SaveToFile(string Filename)
        {
            SaveToFile(Filename, false);
        }

        /// <summary>
        /// Save the contents of the property bag to a file, optionally compressing the contents.
        /// </summary>
        /// <param name="Filename">Filename to save to</param>
        /// <param name="Compressed">Compress the output.</param>
        public void SaveToFile(string Filename, bool Compressed)
        {
            // Deleting first lets FileMode.CreateNew succeed below, which would otherwise throw
            // IOException for an existing file.
            if (File.Exists(Filename))
            {
                File.Delete(Filename);
            }

            Stream fs;
            FileStream rawOutput=null;

            if (!Compressed)
            {
                fs=File.Open(Filename,FileMode.CreateNew);
            }
            else
            {
                rawOutput = new FileStream(Filename, FileMode.CreateNew);

                // rawOutput keeps a reference to the file stream beneath the deflater so it can be
                // closed after serialization.
                fs = new DeflaterOutputStream(rawOutput);
            }
            Serializator serializator = new Serializator();
            serializator.Serialize(fs, this);
            // Closing the deflater stream writes out any compressed data still buffered before the
            // file is closed.
            fs.Flush();
            fs.Close();
            if (Compressed)
            {
                rawOutput.Close();
            }
        }

        public byte[] ToByteArray()
        {
            Stream sm = new MemoryStream();
            Serializator serializator = new Serializator();
            serializator.Serialize(sm, this);
            long size = sm.Length;
            // Serialize leaves the position at the end; without rewinding, Read would copy nothing
            // into the array.
            sm.Seek(0, SeekOrigin.Begin);
            byte[] byteArray = new byte[size];
            sm.Read(byteArray, 0, (int)size);
            sm.Close();
            return byteArray;
        }
        public static PropertyBag LoadFromFile(string Filename)
        {
            return LoadFromFile(Filename, false);
        }
        /// <summary>
        /// Load the contents of the propertybag from a file, decompressing it if required.
        /// </summary>
        /// <param name="Filename">filename to load from.</param>
        /// <param name="Compressed">contents are compressed.</param>
        public static PropertyBag LoadFromFile(string Filename, bool Compressed)
        {
            Stream fs = null;
            FileStream rawInput = null;
            // The finally block closes the streams whether deserialization succeeds or throws; the
            // catch rethrows the original exception unchanged.
            try
            {
                if (!Compressed)
                {
                    fs = File.Open(Filename, FileMode.Open);
                }
                else
                {
                    rawInput = new FileStream(Filename, FileMode.Open);

                    // Compressed must match how the file was written, i.e. SaveToFile with
                    // Compressed true; otherwise the raw bytes are read as the wrong format.
                    fs = new InflaterInputStream(rawInput);
                }

                PropertyBag p;

                Serializator serializator =new Serializator();
                // The cast throws InvalidCastException if the stream holds some other type.
                p = (PropertyBag)serializator.Deserialize(fs);
                return p;
            }
            catch
            {
                throw;
            }
            finally
            {
                if (fs != null)
                {
                    fs.Close();
                }
                if (Compressed && rawInput != null)
                {
                    rawInput.Close();
                }
            }
        }
        public static PropertyBag LoadFromByteArray(byte[] byteArray)
        {
            PropertyBag pb;
            // The memory stream wraps the given array without making it writable.
            Stream sm = new MemoryStream(byteArray, false);
            Serializator serializator=new Serializator();
            object o = serializator.Deserialize(sm);
            pb = (PropertyBag)o;
            sm.Close();
            return pb;
        }

        /// <summary>
        /// BaseAdd does not replace an existing key; adding "Width" twice stores two entries, and
        /// LoadObject applies both in order, so the later value ends up on the object.
        /// </summary>
        public void Add(string name, object value)
        {
            base.BaseAdd(name, value);
        }

        /// <summary>
        /// Saves all public fields and writable, non-indexed public properties into the property bag.
        /// </summary>
        /// <param name="o">object to save</param>
        internal void SaveObject(object o)
        {
            Type typeObject = o.GetType();

            //visit each public field.
			
			FieldInfo[] fieldInfos = typeObject.GetFields(BindingFlags.Public | BindingFlags.Instance);	
            foreach (FieldInfo fieldInfo in fieldInfos)
            {
                // Members marked with DoNotSaveAttribute, directly or through inheritance, are
                // left out.
                if(fieldInfo.GetCustomAttributes(typeof(DoNotSaveAttribute), true).Length ==0)
                {
                    Add(fieldInfo.Name, fieldInfo.GetValue(o));
                }
            }

            //visit each public property.
            PropertyInfo[] propertyInfos = typeObject.GetProperties(BindingFlags.Public | BindingFlags.Instance);

            foreach (PropertyInfo propInfo in propertyInfos)
            {
                // Only properties with a setter and no index parameters are saved, so each saved
                // property can be assigned back by LoadObject.
                if (propInfo.GetCustomAttributes(typeof(DoNotSaveAttribute), true).Length == 0 && propInfo.CanWrite && propInfo.GetIndexParameters().Length == 0)
                {
                    Add(propInfo.Name, propInfo.GetValue(o, null));
                }
            }
        }

        internal void LoadObject(object o)
        {
            // Iterates the underlying entries, reserved ones included, so "_Version" and
            // "TypeFullNamespace" are applied too whenever the target has a public member with
            // exactly that name.
            for (int i = 0; i < this.Count + 2; i++)
            {

                string key = base.BaseGetKey(i);

                Type typeObject = o.GetType();

                // Lookup is by exact name among public members; when no field matches, the
                // property branch is tried.
                FieldInfo fieldInfo = typeObject.GetField(key);

                if (fieldInfo != null)
                {

                    try
                    {
                        // Direct assignment is tried first; if it throws, HardCast builds a new
                        // instance of the field type from the stored value, and any exception from
                        // that attempt propagates to the caller.
                        fieldInfo.SetValue(o, base.BaseGet(i));
                    }
                    catch
                    {
                        fieldInfo.SetValue(o, HardCast(fieldInfo.FieldType, base.BaseGet(i)));
                    }

                }
                else
                {
                    //look for property.

                    PropertyInfo propInfo = typeObject.GetProperty(key);

                    // Keys that match neither a field nor a property are skipped without error.
                    if (propInfo != null)
                    {
                        try
                        {
                            propInfo.SetValue(o, base.BaseGet(i), null);
                        }
                        catch
                        {
                            propInfo.SetValue(o, HardCast(propInfo.PropertyType, base.BaseGet(i)), null);
                        }
                    }

                }
            }
        }
        /// <summary>
        /// Creates a default instance of the target type, which therefore needs a public
        /// parameterless constructor or must be a value type. It then copies each public instance
        /// field and each writable, non-indexed property of o onto the member of the same name. A
        /// member whose value cannot be assigned is converted by calling HardCast recursively on
        /// the destination member type. A null o throws at GetType.
        /// </summary>
        internal static object HardCast(Type typeToReturn, object o)
        {
            object toReturn = Activator.CreateInstance(typeToReturn);

            //visit each public field.

            Type typeObject = o.GetType();
            FieldInfo[] fieldInfos = typeObject.GetFields(BindingFlags.Public | BindingFlags.Instance);
            foreach (FieldInfo fieldInfo in fieldInfos)
            {
                if (fieldInfo.GetCustomAttributes(typeof(DoNotSaveAttribute), true).Length == 0)
                {
                    // Source fields with no same-named public field on the target are skipped.
                    if (typeToReturn.GetField(fieldInfo.Name) == null) continue;
                    try
                    {
                        typeToReturn.GetField(fieldInfo.Name).SetValue(toReturn, fieldInfo.GetValue(o));
                    }
                    catch
                    {
                        Type destType = typeToReturn.GetField(fieldInfo.Name).FieldType;
                        object o2;
                        try
                        {
                            o2 = fieldInfo.GetValue(o);
                        }
                        catch
                        {
                            // If the source value cannot be read, a default instance of the
                            // destination type is converted in its place.
                            o2 = Activator.CreateInstance(destType);
                        }
                        typeToReturn.GetField(fieldInfo.Name).SetValue(toReturn, HardCast(destType, o2));

                    }
                }
            }

            //visit each public property.
            PropertyInfo[] propertyInfos = typeObject.GetProperties(BindingFlags.Public | BindingFlags.Instance);
            foreach (PropertyInfo propInfo in propertyInfos)
            {

                //Do not copy read only members or members with indices.
                if (propInfo.GetCustomAttributes(typeof(DoNotSaveAttribute), true).Length == 0 && propInfo.CanWrite && propInfo.GetIndexParameters().Length == 0)
                {
                    try
                    {
                        // Same order as for fields: direct assignment first, with a recursive
                        // HardCast on the destination property type if that throws.
                        typeToReturn.GetProperty(propInfo.Name).SetValue(toReturn, propInfo.GetValue(o, null), null);
                    }
                    catch
                    {
                        Type destType = typeToReturn.GetProperty(propInfo.Name).PropertyType;
                        object o2;
                        try
                        {
                            o2 = propInfo.GetValue(o, null);
                        }
                        catch
                        {
                            o2 = Activator.CreateInstance(destType);
                        }
                        typeToReturn.GetProperty(propInfo.Name).SetValue(toReturn, HardCast(destType, o2), null);

                    }
                }
            }

            // The returned object is always a new instance, never o itself, even when o already
            // has the target type.
            return toReturn;
        }


    }
}
