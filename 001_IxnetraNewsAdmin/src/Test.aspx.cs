/*
 * A bare page whose only button fetches the stored server array through Calls.Call; loading the
 * page does nothing else.
 */
using System;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using Ixnetra.News.Entities;

namespace Ixnetra.News.Admin
{
	/// <summary>
	/// Descripción breve de Test.
	/// </summary>
	public class Test : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.Button Button1;

		private void Page_Load(object sender, System.EventArgs e)
		{
		}



		private void InitializeComponent()
		{
			this.Button1.Click += new System.EventHandler(this.Button1_Click);
			this.Load += new System.EventHandler(this.Page_Load);

		}

		private void Button1_Click(object sender, System.EventArgs e)
		{
			// The result is held in a local and not used; an exception from the call is not caught
			// here.
			OlapServer[] ss = (OlapServer[])Calls.Call("OlapServers.GetServersFromStorage");
		}
		protected override void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}
	}
}
