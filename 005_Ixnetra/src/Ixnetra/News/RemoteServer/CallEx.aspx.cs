using System;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;

namespace Ixnetra.News.RemoteServer
{
	public class CallEx : System.Web.UI.Page
	{
		
		private void Page_Load(object sender, System.EventArgs e)
		{
			
			
		}
		protected override void  Render(HtmlTextWriter writer)
		{
			
			try
			{
				string xmlCall;
				int ExpandedSize;
				byte [] ParametersArray;

				int C_MAX_UNCOMPRESSED;

				Ixnetra.News.RemoteServer.ProcessRequest.ParseSOAPInput(Request.InputStream , out xmlCall,out  ExpandedSize, out ParametersArray,out C_MAX_UNCOMPRESSED);
								
				Call call=new Call();

				byte [] ret=null;

				ret=call.Go(xmlCall,ParametersArray,ref ExpandedSize,C_MAX_UNCOMPRESSED);
			

				Ixnetra.News.RemoteServer.ProcessRequest.RenderSOAPOutput(this.Response,writer,ret,ExpandedSize);
								


			}
			catch(Exception ex)
			{

				throw(ex);
			}	

		}
		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		///		Required method for Designer support - do not modify
		///		the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
	}
}
