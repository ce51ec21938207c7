/*
 * Runs one server-side method by name for a remote COM+ caller and returns its serialized result.
 * Go first copies the caller's context into the server environment and loads features. It then
 * decodes the parameters, creates the target object, resolves and invokes the method, and encodes
 * the result. ExpandedSize works in both directions: on input it says whether the parameter bytes
 * are deflated, and on output it gives the uncompressed result length, or -1.
 */
using System.EnterpriseServices;
using System.Reflection;
using System.Runtime.InteropServices;
using Ixnetra.News.Serializing;
using Ixnetra.News.Entities;
using Ixnetra.News.ExceptionsManager;

namespace Ixnetra.News.Server.Complus
{
	[GuidAttribute("881235E3-2AA6-40d1-B282-DB2178045444")]
	[Description("NEWS Calling Service")]
	[ProgId("Ixnetra.News")]
	public class Call : ServicedComponent
	{
		public byte[] Go(string Namespace,string Call,byte[] ParametersArray,ref int ExpandedSize,int C_MAX_UNCOMPRESSED,string Identity,string storage,bool IsAnonymous, string appName, string[] drillThroughFixedMembers, bool useUnicode, bool HideOneMemberDimension)
		{
			Common.SetIdentity(Identity,IsAnonymous);
			Common.SetStorageLocation(storage);
			Common.SetNewsLocation(Namespace);
			Common.SetAppName(appName);
			Common.SetDrillThroughFixedMembers(drillThroughFixedMembers);
			Common.SetUseUnicode(useUnicode);
			Common.SetHideOneMemberDimension(HideOneMemberDimension);

			Common.LoadFeatures();

			object[] Parameters=Common.ParametersPrepare(ParametersArray,ExpandedSize);
			object o=Common.GetInstance(Namespace,Call);
			MethodInfo m=Common.GetMethod(o,Parameters,Call);
			object ret=Common.CallMethod(o,m,Parameters);
			// A null result becomes an empty array, and ExpandedSize keeps the value the caller
			// passed in.
			if(ret==null)
				return new byte[0];
			// A method marked DoNotCompress gets int.MaxValue as its threshold, so the kilobyte
			// test in ConvertToCompressedByteArray never passes and its result goes out plain.
			int i=Common.GetIfCanCompress(m)?C_MAX_UNCOMPRESSED:int.MaxValue;
			return Common.ConvertToCompressedByteArray(ret,i,ref ExpandedSize);
		}
	}
} 
