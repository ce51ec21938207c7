using System;
using System.ComponentModel;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using Ixnetra.News.Admin;


using System.Data.SqlClient;
using Ixnetra.News.Entities;

namespace Ixnetra.News.Admin
{
	/// <summary>
	/// Summary description for Show_Error.
	/// </summary>
	public class Show_Error : BasePage
	{
		protected Ixnetra.News.Admin.MasterPages.Content Content;
		protected Ixnetra.News.Admin.MasterPages.ContentContainer ContentContainer1;
		protected Ixnetra.News.Admin.Controls.Block blkMain;
		private System.Web.UI.WebControls.Button btnBack;

		private void Page_Load(object sender, System.EventArgs e)
		{
			this._Load();
		}


		private void _Load()
		{
			Label exceptionMessage = new Label();
			exceptionMessage.Text = System.Web.HttpUtility.HtmlEncode(System.Web.HttpContext.Current.Server.UrlDecode(this.Request["E"]));
			this.blkMain.ContentControls.Add(exceptionMessage);

			this.btnBack = new Button();

			this.btnBack.Text = Ixnetra.News.Resources.Tx.Get("LBL_BACK");
			this.btnBack.ID = "btnBack";
			this.btnBack.CssClass = "botones_navegacion";
			this.btnBack.Attributes.Add("OnCLick", "history.back();");
			this.blkMain.InsertBlankLine();
			this.blkMain.ContentControls.Add(btnBack);
		}

		private void btnBack_Click(object sender, EventArgs e)
		{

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
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
	}
}
