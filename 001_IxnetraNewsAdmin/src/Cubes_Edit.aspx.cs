/*
 * Builds an admin page that lists every OLAP server with its catalogs and cubes, one checkbox per
 * cube, and saves which cubes are chosen per server. Page_Load loads the server list (cached in
 * session between postbacks) and LoadCubes asks the back end for each server's cubes.
 * AddLineToList renders each server, catalog, cube or error line into blkServer and records every
 * cube checkbox in _checkBoxes. When OK is clicked, btnUpdate_Click reloads the servers and cubes,
 * finds each checkbox by its "server/catalog/cube" ID through GetCheckBox, and stores the chosen
 * set on the server. Both buttons go back to Default.aspx.
 */
using System;
using System.Collections;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

using Ixnetra.News;
using Ixnetra.News.Entities;
using Ixnetra.News.Resources;
using Ixnetra.News.Admin.Controls;
using Ixnetra.News.Server.Complus;

namespace Ixnetra.News.Admin
{
	/// <summary>
	/// Summary description for Cubes_Edit.
	/// </summary>
	public class Cubes_Edit : BasePage
	{
		/// <summary>
		/// Holds every cube checkbox built during this request, so GetCheckBox can find one by ID;
		/// it is filled again on each request by AddLineToList.
		/// </summary>
		private ArrayList _checkBoxes = new ArrayList();
        protected Ixnetra.News.Admin.MasterPages.Content Content;
        protected Ixnetra.News.Admin.MasterPages.ContentContainer ContentContainer1;

		/// <summary>
		/// Scrolling-style box that holds the server/catalog/cube tree; Page_Load places it under
		/// the "available cubes" label.
		/// </summary>
		protected Block blkServer = new Block();

		protected Block blkMain;

		private void Page_Load(object sender, System.EventArgs e)
		{
			// general titles
			blkMain.addTitlePath("LBL_HOME", "Default.aspx");
			blkMain.addTitlePath("LBL_CUBES_PAGE_TITLE", "");
			blkServer.Height = 220;
			blkServer.Width = 360;

			Label lblGeneral = new Label();
			lblGeneral.Text = Tx.Get("LBL_GENERAL");
			lblGeneral.CssClass = "texto";
			lblGeneral.Style.Add("font-weight", "bold");
			blkMain.ContentControls.Add(lblGeneral);
			
			Label lblAvailableCubes = new Label();
			lblAvailableCubes.Text = Tx.Get("LBL_AVAILABLE_CUBES:");
			lblAvailableCubes.CssClass = "texto";
			blkMain.AddMultiple(lblAvailableCubes, blkServer);

			// The server list is fetched on the first visit, or when the session copy is missing,
			// and postbacks reuse the session copy so the tree keeps the same servers.
			if (!IsPostBack || (Page.Session["olapServers"] == null))
				Session["olapServers"] = (OlapServer[])Calls.Call("OlapServers.GetServers");
		
			// The tree is rebuilt on every request, postbacks included, so the cube checkboxes
			// exist again with the same IDs and btnUpdate_Click can read their posted state.
			foreach(OlapServer olapServer in (OlapServer[])Session["olapServers"])
				LoadCubes(olapServer);
			blkMain.InsertBlankLine();
			// The buttons are also created on every request; without them on a postback their
			// Click handlers would not be raised.
			GenerateButtons();
		}

		Button btnUpdate;
		Button btnBack;

		private void GenerateButtons()
		{
			btnUpdate = new Button();
			btnUpdate.Text = Tx.Get("CMD_OK");
			btnUpdate.ID = "btnUpdate";
			btnUpdate.Click += new EventHandler(btnUpdate_Click);
			btnUpdate.CssClass = "botones_navegacion";

			btnBack = new Button();
			btnBack.Text = Tx.Get("CMD_CANCEL");
			btnBack.ID = "btnBack";
			btnBack.Click += new EventHandler(btnBack_Click);
			btnBack.CssClass = "botones_navegacion";

			Label lblnbsp = new Label();
			lblnbsp.Text = "&nbsp;&nbsp;";
			Label lblnbsp2 = new Label();
			lblnbsp2.Text = "&nbsp;&nbsp;";

       		// Two-row table: a 1px row styled as a divider line, then a right-aligned row holding
       		// OK and Cancel separated by non-breaking spaces.
       		Table tblbut = new Table();
			tblbut.Width = new Unit("100%");

			TableRow row = new TableRow();
			tblbut.Rows.Add(row);
			TableCell cell = new TableCell();
			row.Cells.Add(cell);
			row.Height = new Unit("1px");
			cell.CssClass = "linea_princ";
			row = new TableRow();
			tblbut.Rows.Add(row);
			row.HorizontalAlign = HorizontalAlign.Right;
			tblbut.Rows.Add(row);
			cell = new TableCell();
			row.Cells.Add(cell);
			cell.Controls.Add(btnUpdate);
			cell.Controls.Add(lblnbsp);
			cell.Controls.Add(btnBack);
			cell.Controls.Add(lblnbsp2);
		
			// Add the controls
			Content.Controls.Add(tblbut);
		}

		/// <summary>
		/// Adds one line to blkServer as a DIV; type picks the icon and styling ("server",
		/// "database", "cube", anything else gets no icon, and "error" also gets the error CSS
		/// class). A null id leaves the label without an ID.
		/// </summary>
		private void AddLineToList(string caption, string id, string type, bool ischecked)
		{
			Label lbl = new Label();
			String imagesrc;

			#region Set imageSrc
			
			switch(type)
			{
				case "server":
					imagesrc = "images/server.gif";
					break;
				case "database":
					imagesrc = "images/database.gif";
					break;
				case "cube":
					imagesrc = "images/cube.gif";
					break;
				default:
					imagesrc = null;
					break;
			}
			#endregion

			HtmlGenericControl div = new HtmlGenericControl("DIV");		

			if(type == "server")
			{
				div.Style.Add("background-color", "#EFEBEF");
				div.Style.Add("border-color", "#FFFFFF");
				div.Style.Add("border-style", "Solid");
				div.Style.Add("border-width", "1px");
			}
			// Only cube lines get a checkbox; its ID is the caller's id (for example
			// "Srv1/Sales/Budget") and it is kept in _checkBoxes for the save step.
			if(type == "cube")
			{
				CheckBox chk = new CheckBox();
				chk.ID = id;
				chk.Checked = ischecked;
				chk.EnableViewState = false;
				_checkBoxes.Add(chk);
				div.Controls.Add(chk);
				// The label takes the suffix so its ID differs from the checkbox that already uses
				// the plain id.
				id = id + "_label";
			}
			
			if(imagesrc != null)
			{
				Image imgIcon = new Image();
				imgIcon.ImageUrl = imagesrc;
				div.Controls.Add(imgIcon);
			}
			lbl = new Label();
			if (id != null) lbl.ID = id;
			lbl.Text = caption;
			lbl.EnableViewState = false;
			if (type == "error")
				lbl.CssClass = "cubes_err_message";
			else
				lbl.CssClass = "textoListaCubos";
			
			div.Controls.Add(lbl);

			blkServer.ContentControls.Add(div);
		}

		/// <summary>
		/// Writes the server line, then one catalog line per run of same-catalog rows and one line
		/// per cube or error row; a null server adds nothing.
		/// </summary>
		private void LoadCubes(OlapServer olapServer)
		{
			if (olapServer == null) 
				return;

			AddLineToList(olapServer.Name, olapServer.Name, "server", false);
			
			try
			{
				DataTable cubes = (DataTable) Calls.Call("OlapServers.GetAllCubes", olapServer, true);
				string catalog = string.Empty;

				// An empty result still shows the server, followed by a "no cubes found" error
				// line.
				if (cubes.Rows.Count == 0)
					AddLineToList(Tx.Get("LBL_NO_CUBES_FOUND"), olapServer.Name+"_ERROR", "error", false);

				foreach (DataRow row in cubes.Rows)
				{
					// A catalog line is written only when the catalog changes from the previous
					// row, so rows for one catalog must come in a run; with rows A, A, B the
					// catalog lines are A then B.
					if (catalog != row["CATALOG_NAME"].ToString())
					{
						AddLineToList(row["CATALOG_NAME"].ToString(), olapServer.Name+"/"+row["CATALOG_NAME"].ToString(), "database", false);
						catalog = row["CATALOG_NAME"].ToString();
					}
					// Rows whose CUBE_TYPE is "ERROR" carry a DESCRIPTION that is used as a
					// resource key, and they show as error lines with no checkbox.
					if(row["CUBE_TYPE"].ToString() == "ERROR")
					{
                        AddLineToList(Tx.Get(row["DESCRIPTION"].ToString()), olapServer.Name+"/"+row["CATALOG_NAME"].ToString()+"/"+row["CUBE_NAME"].ToString()+"_ERROR", "error", false);
					}
					else
					{
						// The checkbox starts checked when HasCube finds this catalog and cube in
						// the server's Cubes list.
						AddLineToList(row["CUBE_NAME"].ToString(), olapServer.Name+"/"+row["CATALOG_NAME"].ToString()+"/"+row["CUBE_NAME"].ToString(), "cube" , HasCube(olapServer , row["CATALOG_NAME"].ToString() , row["CUBE_NAME"].ToString()) );					
					}
				}
			}
			catch(Exception ex)
			{
				string msg;

				// A message containing "Unable to connect" becomes a localized text with the
				// server's trimmed host in place of %1; any other message is itself used as a
				// resource key.
				if (ex.Message.IndexOf("Unable to connect") != -1)
                    msg = Tx.Get("ERR_COULD_NOT_CONNECT").Replace("%1", olapServer.Server.Trim());
				else
					msg = Tx.Get(ex.Message);

				AddLineToList(msg, null, "error" , false);
			}
		}

		/// <summary>
		/// Linear search of olapServer.Cubes for a matching catalog and cube name; a null Cubes
		/// list returns false.
		/// </summary>
		private bool HasCube(OlapServer olapServer , string catalog , string cubename )
		{
			if(olapServer.Cubes != null)
			{
				foreach(OlapCube cube in olapServer.Cubes)
					if(catalog == cube.Catalog && cubename == cube.CubeName)
						return true;
			}
		return false;  
		}

		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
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
		/// Reads the server list again rather than the session copy, then for each server with a
		/// Server value builds the chosen cube list and saves it through UpdateServer.
		/// </summary>
		private void btnUpdate_Click(object sender, EventArgs e)
		{
			OlapServer[] olapServers = (OlapServer[]) Calls.Call("OlapServers.GetServers");
			foreach(OlapServer srv in olapServers)
			{
				if (srv.Server != null)
				{
					try
					{
						DataTable cubes = (DataTable) Calls.Call("OlapServers.GetAllCubes", srv);
						ArrayList cubeList = new ArrayList();
						foreach (DataRow row in cubes.Rows)
						{
							CheckBox thisCheck = GetCheckBox(srv.Name + "/" + row["CATALOG_NAME"].ToString() + "/" + row["CUBE_NAME"].ToString());
							if (thisCheck == null)
								continue;
							// The stored list holds checked cubes when SelectAllCubes is false,
							// and unchecked cubes when it is true; with cubes A checked and B
							// unchecked that gives [A] or [B].
							if ((thisCheck.Checked && !srv.SelectAllCubes) || (!thisCheck.Checked && srv.SelectAllCubes))
								cubeList.Add(new OlapCube(row["CATALOG_NAME"].ToString(), row["CUBE_NAME"].ToString()));
						}
						// Copies the ArrayList into a typed array, because ExplicitCubes takes
						// OlapCube[]; an empty list gives a zero-length array.
						OlapCube[] cube = new OlapCube[cubeList.Count];
						for (int i = 0; i < cubeList.Count; i++)
							cube[i] = (OlapCube)cubeList[i];

						srv.ExplicitCubes = cube;
						Calls.Call("OlapServers.UpdateServer", srv);
					}
					catch(Exception ex)
					{
						ErrorHandler.Show(ex, Response);
					}
				}
			}
			Response.Redirect("Default.aspx");
		}

		/// <summary>
		/// Returns the first checkbox with exactly this ID, or null when none exists, for example
		/// for a cube that was not on the rendered page.
		/// </summary>
		private CheckBox GetCheckBox(string id)
		{
			foreach(CheckBox chk in _checkBoxes)
			{
				if(chk.ID == id)
					return chk;
			}
			return null;
		}

		private void btnBack_Click(object sender, EventArgs e)
		{
			Response.Redirect("Default.aspx");
		}
	}
}
