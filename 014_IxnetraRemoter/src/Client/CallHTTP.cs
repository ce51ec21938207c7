namespace Ixnetra.Remoter.Client
{
	/// <summary>
	/// The SOAP Go of wanda.Call posted to the service's CallEx.aspx, which reads the envelope itself.
	/// The client refers to it only to find this assembly.
	/// </summary>
	public class CallHTTP : Ixnetra.Remoter.Client.wanda.Call
	{
		public CallHTTP()
		{
			this.Url = Ixnetra.Remoter.Interception.AppSettings.Get("httpServer") + "/CallEx.aspx";
		}
	}
}
