/*
 * A SOAP client proxy for a remote Go operation. Go sends a call name and a base64 byte array and
 * gets a base64 byte array back, with ExpandedSize passed both ways. The synchronous call and the
 * Begin/End asynchronous pair use the same wire layout.
 */
namespace Ixnetra.Remoter.Client.wanda
{
	using System;
	using System.ComponentModel;
	using System.Diagnostics;
	using System.Web.Services;
	using System.Web.Services.Protocols;
	using System.Xml.Serialization;

	/// <summary>
	/// SOAP proxy of the service's Call.asmx (Ixnetra.News.RemoteServer.Call, namespace http://tempuri.org/).
	/// Its address is the httpServer setting.
	/// </summary>
	[DebuggerStepThrough()]
	[DesignerCategory("code")]
	[WebServiceBinding(Name="CallSoap", Namespace="http://tempuri.org/")]
	public class Call : SoapHttpClientProtocol
	{
		public Call()
		{
			// The address is read from the httpServer setting each time a proxy is constructed, so
			// a changed setting only affects later instances.
			this.Url = Ixnetra.Remoter.Interception.AppSettings.Get("httpServer") + "/Call.asmx";
		}

		[SoapDocumentMethod("http://tempuri.org/Go", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
		[return: XmlElement(DataType="base64Binary")]
		public byte[] Go(string Call, [XmlElement(DataType="base64Binary")] byte[] ParametersArray, ref int ExpandedSize, int C_MAX_UNCOMPRESSED)
		{
			object[] results = this.Invoke("Go", new object[] {Call, ParametersArray, ExpandedSize, C_MAX_UNCOMPRESSED});
			// Invoke returns the return value first and ref parameters after it, so results[1] is
			// the ExpandedSize sent back by the server.
			ExpandedSize = (int) results[1];
			return (byte[]) results[0];
		}

		public IAsyncResult BeginGo(string Call, byte[] ParametersArray, int ExpandedSize, int C_MAX_UNCOMPRESSED, AsyncCallback callback, object asyncState)
		{
			// Here ExpandedSize is only sent; its returned value is read back in EndGo.
			return this.BeginInvoke("Go", new object[] {Call, ParametersArray, ExpandedSize, C_MAX_UNCOMPRESSED}, callback, asyncState);
		}

		public byte[] EndGo(IAsyncResult asyncResult, out int ExpandedSize)
		{
			object[] results = this.EndInvoke(asyncResult);
			ExpandedSize = (int) results[1];
			return (byte[]) results[0];
		}
	}
}
