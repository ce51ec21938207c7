/*
 * Static helpers behind both Go methods. The setters forward request context into Environment's
 * static state. The remaining helpers form a pipeline called in this order: decode the parameter
 * bytes, load the server assembly under the namespace root and instantiate the type, resolve the
 * method from the argument types, invoke it, then serialize and possibly deflate the result.
 * ExpandedSize of -1 marks plain bytes on both legs.
 */
using System;
using System.EnterpriseServices;
using System.Reflection;
using System.IO;
using ICSharpCode.SharpZipLib.Zip.Compression.Streams;
using Ixnetra.News.Serializing;
using Ixnetra.News.ExceptionsManager;
using Ixnetra.News.Entities;

namespace Ixnetra.News.Server.Complus
{

	public class Common
	{
		internal static void SetIdentity(string user,bool IsAnonymous)
		{
			Ixnetra.News.Server.Environment.SetCurrentUser(user,IsAnonymous);
		}

		internal static void SetNewsLocation(string root)
		{
			Ixnetra.News.Server.Environment.SetRoot(root);
		}

		internal static void SetAppName(string appName)
		{
			Ixnetra.News.Server.Environment.SetAppName(appName);
		}

		internal static void SetDrillThroughFixedMembers(string[] drillThroughFixedMembers)
		{
			Ixnetra.News.Server.Environment.SetDrillThroughFixedMembers(drillThroughFixedMembers);
		}

		internal static void SetUseUnicode(bool UseUnicode)
		{
			Ixnetra.News.Server.Environment.SetUseUnicode(UseUnicode);
		}

		internal static void SetHideOneMemberDimension(bool HideOneMemberDimension)
		{
			Ixnetra.News.Server.Environment.SetHideOneMemberDimension(HideOneMemberDimension);
		}

		internal static void SetStorageLocation(string location)
		{
			Ixnetra.News.Server.Environment.SetStorageLocation(location);
		}

		internal static object[] ParametersPrepare(byte[] ParametersArray,int ExpandedSize)
		{
			Stream s;
			// -1 means the bytes are a raw serialized array. Any other value means they are a
			// deflate stream that must be inflated first.
			if(ExpandedSize!=-1)
				s=new InflaterInputStream(new MemoryStream(ParametersArray,false));
			else
				s=new MemoryStream(ParametersArray,false);

			object[] Parameters;

			Serializator sr=new Serializator();
			try
			{
				Parameters=(object[])sr.Deserialize(s);
				s.Close();
			}
			catch(Exception ex1)
			{
				throw ex1;
			}
			return Parameters;
		}

		internal static object GetInstance(string Namespace,string Call)
		{
			// Dropping a trailing backslash keeps the separator single: "root\" and "root" both
			// give "root\bin\Ixnetra.News.Server.dll".
			if(Namespace.EndsWith("\\"))
				Namespace=Namespace.Substring(0,Namespace.Length-1);

			string file=Namespace+"\\bin\\Ixnetra.News.Server.dll";

			Assembly ass=null;
			try
			{
				string str=file;
				ass=Assembly.LoadFrom(str);
				if(ass==null)
					Assembly.LoadFile(str);
				if(ass==null)
					throw new Exception("Could not load assembly");
			}
			catch(Exception ex1)
			{
				throw ex1;
			}
			
			// Call is "Type.Method". Given "Reports.Run", the type is
			// "Ixnetra.News.Server.Reports"; given "A.B.Run", the type is "A.B". A Call with no
			// dot makes Substring throw ArgumentOutOfRangeException.
			int n1=Call.LastIndexOf(".");
			string tmp=Call.Substring(0,n1);
			if(tmp.LastIndexOf(".")==-1)
				tmp="Ixnetra.News.Server."+tmp;

			// throwOnError makes a missing type throw here. CreateInstance then needs a public
			// parameterless constructor.
			Type t=ass.GetType(tmp,true);
			object o=System.Activator.CreateInstance(t);
			return o;

		}

		internal static MethodInfo GetMethod(object o,object[] Parameters,string Call)
		{
			Type[] Types=new Type[Parameters.Length];
			bool nil=false;
			for(int i=0;i<Parameters.Length;i++)
				if(Parameters[i]!=null)
					Types[i]=Parameters[i].GetType();
				else
				{
					// A null argument has no runtime type, so type-based lookup is abandoned for
					// this call.
					nil=true;
					break;
				}

			MethodInfo mi=null;
			int n=Call.LastIndexOf(".");
			string name=Call.Substring(n+1);
			if(!nil)
				mi=o.GetType().GetMethod(name,Types);
			else
			{
				// The fallback takes the first public method, in GetMethods order, whose name and
				// parameter count match. Overloads of the same arity are not told apart.
				MethodInfo[] mis=o.GetType().GetMethods();
				foreach(MethodInfo mi1 in mis)
				{
					if(mi1.Name==name && mi1.GetParameters().Length==Parameters.Length)
					{
						mi=mi1;
						break;
					}
				}
				if(mi==null)
					throw new System.MethodAccessException("Could not find method "+Call);
			}


			if(mi!=null)
				return mi;
			else
				throw new System.MethodAccessException("Could not find method "+Call);
		}

		internal static object CallMethod(object o, MethodInfo m,object[] Parameters)
		{
			object ret;
			try
			{
				ret=m.Invoke(o,Parameters);
			}
			catch(Exception ex)
			{
				// Invoke wraps the target's exceptions in TargetInvocationException, so the inner
				// one is logged. It is then returned as the result and serialized back to the
				// client rather than thrown.
				Exception inner=ex.InnerException!=null?ex.InnerException:ex;
				Manager.LogException(inner);
				ret=inner;
			}
			return ret;
		}
		internal static byte[] ConvertToCompressedByteArray(object ret,int C_MAX_UNCOMPRESSED,ref int ExpandedSize)
		{
			MemoryStream ms=new MemoryStream();
			Serializator s=new Serializator();
			s.Serialize(ms,ret);
			byte[] o=ms.ToArray();
			int i=o.Length;
			ms.Close();

			// Integer division sets a kilobyte threshold. With a threshold of 64, 66000 bytes
			// gives 64 and stays plain, while 66560 gives 65 and is deflated.
			if(i/1024>C_MAX_UNCOMPRESSED)
			{
				MemoryStream ms1=new MemoryStream();
				DeflaterOutputStream s1=new DeflaterOutputStream(ms1);
				s1.Write(o,0,o.Length);
				s1.Flush();
				// Closing the deflater writes its final block. ToArray still works on the closed
				// MemoryStream.
				s1.Close();
				// The receiver needs the original length to inflate the bytes.
				ExpandedSize=i;
				o=ms1.ToArray();
				ms1.Close();
			}
			else
				ExpandedSize=-1;
			return o;
		}

		internal static bool GetIfCanCompress(MethodInfo m)
		{
			// Attributes are matched by the text of ToString, which defaults to the type's full
			// name. Any one DoNotCompress attribute turns compression off.
			object[] o=m.GetCustomAttributes(false);
			bool compress=true;
			for(int i=0;i<o.Length;i++)
				if(o[i].ToString()=="Ixnetra.News.Server.DoNotCompress")
					compress=false;
			return compress;
		}

		internal static string parentOf(string path) 
		{
			// Returns the text before the last backslash. A path without one makes Substring
			// throw.
			return path.Substring(0,path.LastIndexOf("\\"));
		}

		internal static void LoadFeatures()
		{
			Features.LoadFeatures();
		}
	}
} 
