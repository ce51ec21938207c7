/*
 * Runs the license activation page: Page_Load sets the localized image, activation label and title
 * bar and wires the Activate button. On click the pasted activation number is sent to the back
 * end; on success a client-side script moves the browser to Default.aspx, and on failure known
 * messages map to localized errors.
 */
using System;
using System.Collections.Specialized;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

using Ixnetra.News;
using Ixnetra.News.Admin.Controls;
using Ixnetra.News.Entities;
using Ixnetra.News.Resources;

namespace Ixnetra.News.Admin
{
	/// <summary>
	/// Summary description for License_Activate.
	/// </summary>
	public class License_Activate : BasePage
	{
	
		#region Protected DataGrid Variables
		protected System.Web.UI.WebControls.Table Table2;
		protected Label Label1;
		protected Label lblLicenseInfo;
		protected System.Web.UI.WebControls.Table Table3;
		protected HyperLink HyperLink1;
		protected System.Web.UI.WebControls.Table Table1;
		protected Titles tltMain;
		protected Label lblInstructions;
		protected TextBox txtSerialNumber;
		protected Button cmdActivate;
		protected TextBox txtActivationNumber;
		protected Image Image1;
		protected Label lblActivationNumber;
        protected Ixnetra.News.Admin.Controls.Block blkLicense = new Ixnetra.News.Admin.Controls.Block();
        protected Ixnetra.News.Admin.Controls.Block blkServersAndCubes = new Ixnetra.News.Admin.Controls.Block();
		#endregion

		private void Page_Load(object sender, System.EventArgs e)
		{
			Image1.ImageUrl = "images/" + Tx.Get("LBL_IMAGE_ACTIVATE"); 

			// The handler is attached on every load, which comes before postback events are
			// raised, so the click is handled.
			cmdActivate.Click += new EventHandler(cmdActivate_Click);

			// The markup text is a resource key. Spaces become &nbsp; so the translated label does
			// not wrap.
			lblActivationNumber.Text = Tx.Get(lblActivationNumber.Text).Replace(" ", "&nbsp;");

			// Title bar entries map resource keys to links; the empty link marks the current page.
			ListDictionary titleList = new ListDictionary();
			titleList.Add("LBL_HOME", "../Default.aspx");
			titleList.Add("LBL_LICENSE_ACTIVATE_PAGE_TITLE", "");
			tltMain.TitleBar = titleList;
			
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

		/// <summary>
		/// Activates with the entered number and, on success, registers the script that sends the
		/// browser to Default.aspx.
		/// </summary>
		private void cmdActivate_Click(object sender, EventArgs e)
		{
			try
			{
				// Newlines are stripped after trimming, so a number pasted across several lines is
				// sent as one string.
				Calls.Call("SystemOptions.ActivateServer", txtActivationNumber.Text.Trim().Replace("\n", ""));
                doPostBack("Default.aspx");
			}
			catch (Exception ex)
			{
				// Messages are matched in lower case: an already-activated key and an invalid key
				// each get their own resource message, and any other error is shown as is.
				if (ex.Message.ToLower().IndexOf("this key has already been activated in this server") != -1) ErrorHandler.Show("ERR_LICENSE_ALREADY_ACTIVATED", Response);
				else if (ex.Message.ToLower().IndexOf("invalid key") != -1) ErrorHandler.Show("ERR_LICENSE_INVALID_KEY", Response);
				else ErrorHandler.Show(ex, Response);
			}
		}
		/// <summary>
		/// Writes a script block that sets the browser location to URL once the response is
		/// rendered, instead of a server-side redirect.
		/// </summary>
		private void doPostBack(string URL)
		{
			this.RegisterClientScriptBlock("reload", "<script language=JavaScript> this.location = '"+URL+"'</script>"); 		
		}
	}
}
