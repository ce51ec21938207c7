/*
 * Lists the stored server entries in a table, with a checkbox for deleting and a link to
 * Servers_Edit.aspx for editing each one, above New and Delete image buttons. Page_Load registers
 * the client confirmation script and calls _Load, which builds the buttons and the table, and each
 * real server row adds its checkbox to _checkBoxes. On a Delete postback the click handler runs
 * after Page_Load, so it walks the checkboxes rebuilt in that same request and removes each
 * checked server. It then sends the browser back to Servers.aspx, because this response's table
 * was built before the removal.
 */
using System;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using Ixnetra.News.Entities;
using Ixnetra.News.Server.Persistance;
using Ixnetra.News.Resources;
using System.Collections;

namespace Ixnetra.News.Admin
{
	/// <summary>
	/// Descripción breve de Servers.
	/// </summary>
	public class Servers : BasePage
	{
		protected Controls.Block blkMain;
		/// <summary>
		/// Filled by _Load, and both the row loop and the footer counts read its Length, so it must
		/// be set before either runs.
		/// </summary>
		private OlapServer[] ds;
		private string _mode;
		protected Ixnetra.News.Admin.MasterPages.Content Content;
		protected Ixnetra.News.Admin.MasterPages.ContentContainer ContentContainer1;

		private void Page_Load(object sender, System.EventArgs e)
		{

			this._mode = this.Request["Mode"];
			this.blkMain.addTitlePath("LBL_HOME", "Default.aspx");
			this.blkMain.addTitlePath("LBL_SERVERS_PAGE_TITLE", "");


			this.RegisterClientScriptBlock("script", this.getScriptBlock());
			this._Load();
		}

		private string getScriptBlock()
		{
			string strValue = "";
			strValue = "<script language=JavaScript>";
			strValue = strValue + "function AnyChecked(){";
			// AnyChecked scans every element in document.all and returns true at the first checked
			// checkbox, so a checked checkbox anywhere on the page counts, not only one in the
			// server table.
			strValue = strValue + "for (i=0;i<document.all.length;i++){";
			strValue = strValue + "e = document.all[i];";
			strValue = strValue + "if (e.type=='checkbox'){";
			strValue = strValue + "if (e.checked) return true;";
			strValue = strValue + "}} return false;}";
			strValue = strValue + "\n";
			// DeleteServers returns false when nothing is checked or the confirm is declined, and
			// the Delete button's onclick returns that value, which cancels the submit so
			// ibDelete_Click never runs.
			strValue = strValue + "function DeleteServers(){";
			strValue = strValue + "if (AnyChecked()){ ";
			strValue = strValue + "if (confirm('" + Ixnetra.News.Resources.Tx.Get("LBL_CONFIRM_DELETE_SELECTED") + "'))";
			strValue = strValue + "return true; else return false;";
			strValue = strValue + "} else {";
			strValue = strValue + "alert('" + Ixnetra.News.Resources.Tx.Get("LBL_SELECT_SERVER_TO_DELETE") + "');";
			strValue = strValue + "return false;";
			strValue = strValue + "}}";
			strValue = strValue + "</script>";


			return strValue;



		}

		private void GenerateActionButtons()
		{
			Table tblActionButtons = new Table();
			tblActionButtons.Width = new Unit("250px");
			TableRow tr = new TableRow();
			tblActionButtons.Rows.Add(tr);
			TableCell tdActions = new TableCell();
			ImageButton ibNew = new ImageButton();
			ibNew.ImageAlign = ImageAlign.Left;
			ibNew.ImageUrl = "images\\" + Ixnetra.News.Resources.Tx.Get("URL_BTN_NEW");
			ibNew.Click += new ImageClickEventHandler(ibNew_Click);
			tdActions.Controls.Add(ibNew);
			ImageButton ibDelete = new ImageButton();
			ibDelete.ImageAlign = ImageAlign.Left;
			ibDelete.ImageUrl = "images\\" + Ixnetra.News.Resources.Tx.Get("URL_BTN_DELETE");
			ibDelete.Attributes.Add("onclick", "return DeleteServers();");
			ibDelete.Click += new ImageClickEventHandler(ibDelete_Click);
			tdActions.Controls.Add(ibDelete);
			tr.Cells.Add(tdActions);
			blkMain.ContentControls.Add(tblActionButtons);
		}
		private void _Load()
		{
			try
			{

				this.blkMain.InsertBlankLine();
				this.GenerateActionButtons();
				
				// Result is an OlapServer array; if this call throws, the catch below reports it
				// and no table is added.
				ds = (OlapServer[])Calls.Call("OlapServers.GetServersFromStorage");
				Table tblServers = new Table();
				tblServers.CssClass = "list_table";
				tblServers.CellPadding = 0;
				tblServers.CellSpacing = 0;
				TableRow tr;


				tr = new TableRow();
				tr.Height = new Unit("20px");
				tr.CssClass = "list_title_row";
				tblServers.Rows.Add(tr);

				TableCell td = new TableCell();
				td.CssClass = "list_title_row";
				tr.Cells.Add(td);
				td.Width = new Unit("32px");


				td = new TableCell();
				td.CssClass = "list_title_row";
				tr.Cells.Add(td);
				Label lblText = new Label();
				lblText.Text = Ixnetra.News.Resources.Tx.Get("LBL_NAME");
				td.Controls.Add(lblText);
				td.Width = new Unit("200px");


				td = new TableCell();
				td.CssClass = "list_title_row";
				tr.Cells.Add(td);
				lblText = new Label();
				lblText.Text = Ixnetra.News.Resources.Tx.Get("LBL_DESCRIPTION");
				td.Controls.Add(lblText);
				td.Width = new Unit("360px");


				blkMain.ContentControls.Add(tblServers);


				bool oddRow = true;

				string rowClass;

				// Pads the table to at least 10 rows: with 3 servers i runs 0 to 9, giving 3
				// server rows and 7 blank ones, while 12 servers give exactly 12 rows. oddRow
				// flips after every row, so classes alternate starting with list_odd_row.
				for (int i = 0; i < Math.Max(ds.Length, 10); i++)
				{

					if (oddRow == true)
						rowClass = "list_odd_row";
					else
						rowClass = "list_even_row";

					if (i < ds.Length)
					{
						OlapServer o = (OlapServer)ds.GetValue(i);
						tblServers.Controls.Add(this.GetServerTableRow(o.Name.ToString(), o.Description, rowClass));
					}
					else
						tblServers.Controls.Add(this.GetServerTableRow("", "", rowClass));
					oddRow = !oddRow;

				}

				tr = new TableRow();
				tr.CssClass = "list_footer";
				tblServers.Controls.Add(tr);
				td = new TableCell();
				td.ColumnSpan = 3;
				td.HorizontalAlign = HorizontalAlign.Center;
				tr.Controls.Add(td);
				lblText = new Label();
				lblText.Text = Ixnetra.News.Resources.Tx.Get("LBL_NUM_TO_NUM");
				// Fills the LBL_NUM_TO_NUM placeholders: %1 becomes 1 when any server exists and 0
				// otherwise, and %2 and %3 both become the server count, so 4 servers give 1, 4, 4
				// and none give 0, 0, 0.
				lblText.Text = lblText.Text.Replace("%1", System.Convert.ToString(System.Math.Min(1, ds.Length)));
				lblText.Text = lblText.Text.Replace("%2", ds.Length.ToString());
				lblText.Text = lblText.Text.Replace("%3", ds.Length.ToString());
				td.Controls.Add(lblText);
				blkMain.ContentControls.Add(tblServers);

				this.blkMain.InsertBlankLine();



			}
			catch (Exception ex)
			{

				// Any failure while fetching or building is passed to ErrorHandler.Show with the
				// current response instead of propagating.
				ErrorHandler.Show(ex, Response);

			}
		}

		/// <summary>
		/// Builds one three-cell row made of a checkbox, an edit link and a description. An empty
		/// ServerName yields a padding row with a non-breaking-space label in the first cell and
		/// empty other cells, and adds nothing to _checkBoxes.
		/// </summary>
		private TableRow GetServerTableRow(string ServerName, string Description, string RowCssClass)
		{
			TableRow tr = new TableRow();

			tr.Height = new Unit("20px");
			tr.CssClass = RowCssClass;
			TableCell td = new TableCell();
			td.HorizontalAlign = HorizontalAlign.Center;
			td.CssClass = RowCssClass;
			tr.Cells.Add(td);
			CheckBox chk;
			if (ServerName != string.Empty)
			{
				chk = new CheckBox();
				// The checkbox ID is the key DeleteServers later passes to OlapServers.GetServer,
				// so it gets the same literal removed as the edit link's Server parameter.
				chk.ID = ServerName.Replace("[missing]", "");
				this._checkBoxes.Add(chk);
				td.Controls.Add(chk);
			}
			else
			{
				Label lbl = new Label();
				lbl.Text = "&nbsp;";
				lbl.CssClass = "list_link";
				td.Controls.Add(lbl);
			}

			td = new TableCell();
			td.CssClass = RowCssClass;
			tr.Cells.Add(td);
			HyperLink lnk;
			if (ServerName != string.Empty)
			{
				lnk = new HyperLink();
				lnk.ID = ServerName + "_link";
				lnk.Text = ServerName;
				lnk.CssClass = "list_link";
				lnk.NavigateUrl = "Servers_Edit.aspx?Server=" + ServerName.Replace("[missing]", "");
				td.Controls.Add(lnk);
			}

			td = new TableCell();
			td.CssClass = RowCssClass;
			tr.Cells.Add(td);
			Label lbl3;
			if (ServerName != string.Empty)
			{
				lbl3 = new Label();
				lbl3.ID = ServerName + "_desc";
				lbl3.CssClass = "texto";
				lbl3.Text = Description;
				td.Controls.Add(lbl3);
			}

			return tr;
		}


		/// <summary>
		/// Holds only the checkboxes of real server rows created during this request's _Load;
		/// DeleteServers reads it.
		/// </summary>
		private ArrayList _checkBoxes = new ArrayList();

		private void InitializeComponent()
		{
			this.Load += new System.EventHandler(this.Page_Load);
			EnableViewState = false;
		}

		private void ibNew_Click(object sender, System.Web.UI.ImageClickEventArgs e)
		{
			// An empty Server parameter puts Servers_Edit.aspx into add mode.
			Response.Redirect("Servers_Edit.aspx?Server=");
		}



		private void ibDelete_Click(object sender, System.Web.UI.ImageClickEventArgs e)
		{
			this.DeleteServers();
		}

		/// <summary>
		/// For each checked box, loads the server by the box ID and removes it; unchecked boxes are
		/// skipped.
		/// </summary>
		private void DeleteServers()
		{
			OlapServer server;

			foreach (CheckBox chk in this._checkBoxes)
			{
				if (chk.Checked)
				{

					server = (OlapServer)Calls.Call("OlapServers.GetServer", chk.ID);

					Calls.Call("OlapServers.RemoveServer", server);

				}
			}
			this.doPostBack("Servers.aspx");
		}

		private void doPostBack(string URL)
		{
			// Navigation is done by emitting script that sets location, so the current response
			// still renders and the browser then loads URL.
			this.RegisterClientScriptBlock("reload", "<script language=JavaScript> this.location = '" + URL + "'</script>");
		}

		protected override void OnInit(EventArgs e)
		{
			InitializeComponent();
			base.OnInit(e);
		}


	}
}
