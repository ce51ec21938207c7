using System;
using System.ComponentModel;
using System.IO;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

namespace Ixnetra.News.NewsService
{
	public class DownloadFramework : System.Web.UI.Page
	{


		private void Page_Load(object sender, System.EventArgs e)
		{
			if (File.Exists(Server.MapPath("")+"\\dotnetfx.exe")) Response.Redirect(Request.Url.ToString().Replace("DownloadFramework.aspx","")+"dotnetfx.exe");
				else Response.Redirect(Resources.Tx.Get("URL_FRAMEWORK_DOWNLOAD_FILE")); 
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
