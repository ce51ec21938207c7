/*
 * Runs the same decode, instantiate, invoke and encode sequence as Call.Go, but as a plain class
 * rather than a serviced component, and without the per-method DoNotCompress check.
 */
using System.EnterpriseServices;
using System.Reflection;
using ICSharpCode.SharpZipLib.Zip.Compression.Streams;
using Ixnetra.News.Serializing;
using Ixnetra.News.ExceptionsManager;

namespace Ixnetra.News.Server.Complus
{
	public class CallW2003
	{
		public byte[] Go(string Namespace, string Call, byte[] ParametersArray, ref int ExpandedSize, int C_MAX_UNCOMPRESSED, string Identity, string storage, bool IsAnonymous, string appName, string[] drillThroughFixedMembers, bool useUnicode, bool HideOneMemberDimension)
		{
			Common.SetIdentity(Identity, IsAnonymous);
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
			// A null result becomes an empty array, and ExpandedSize is left as passed in.
			if(ret==null)
				return new byte[0];
			// Every result larger than C_MAX_UNCOMPRESSED whole kilobytes is deflated, whatever
			// attributes the method carries.
			return Common.ConvertToCompressedByteArray(ret,C_MAX_UNCOMPRESSED,ref ExpandedSize);
		}
	}
} 
