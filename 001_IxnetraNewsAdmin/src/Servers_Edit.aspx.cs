/*
 * Adds or edits one server entry, choosing the mode from the Server query value: a non-empty value
 * loads that server and wires btnAdd to the update handler, while an empty one starts a blank
 * OlapServer and wires the add handler. The controls are filled from the entry only on the first
 * request; on postbacks BuildOlapServer turns the form into a server object that the test, add and
 * update handlers pass to Calls.Call. The password field shows a fixed placeholder, and the real
 * value is kept in the session under a per-form key. Results and errors collect in the messages
 * label, which each load empties.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using Ixnetra.News.Entities;
using Ixnetra.News.Server.Persistance;

namespace Ixnetra.News.Admin
{
	/// <summary>
	/// Descripción breve de Servers_Edit.
	/// </summary>
	public class Servers_Edit : BasePage
	{
		#region Declaraciones
		/// <summary>
		/// Placeholder written into the password field; a posted value equal to it means the
		/// password was left unchanged.
		/// </summary>
		private const string stars = "********";
		protected Ixnetra.News.Admin.MasterPages.Content Content;
		protected Ixnetra.News.Admin.MasterPages.ContentContainer ContentContainer1;
		protected Controls.Block blkMain;
		protected System.Web.UI.WebControls.Label Label1;
		protected System.Web.UI.WebControls.Label Label2;
		protected System.Web.UI.WebControls.Label Label3;
		protected System.Web.UI.WebControls.Label Label4;
		protected System.Web.UI.WebControls.Label Label5;
		protected System.Web.UI.WebControls.TextBox txtName;
		protected System.Web.UI.WebControls.TextBox txtDescription;
		protected System.Web.UI.WebControls.TextBox txtServer;
		protected System.Web.UI.WebControls.DropDownList listBoxProviders;
		/// <summary>
		/// True when the Server query value is non-empty; it selects update or add both in the
		/// button wiring and in BuildOlapServer.
		/// </summary>
		private bool _isEditing;
		private string _server;
		private OlapServer _olapServer;
		protected System.Web.UI.WebControls.RadioButton rEnabled;
		protected System.Web.UI.WebControls.RadioButton rDisabled;
		protected System.Web.UI.WebControls.RadioButton rShowNewCubes;
		protected System.Web.UI.WebControls.RadioButton rHideNewCubes;
		protected System.Web.UI.WebControls.TextBox txtUser;
		protected System.Web.UI.WebControls.TextBox txtPassword;
		protected System.Web.UI.WebControls.Label Label6;
		protected System.Web.UI.WebControls.Label Label7;
		protected System.Web.UI.WebControls.Label Label8;
		protected System.Web.UI.WebControls.Label Label9;
		protected System.Web.UI.WebControls.Label Label10;
		protected System.Web.UI.WebControls.Label Label11;
		protected System.Web.UI.WebControls.Button btnTestConnection;
		protected System.Web.UI.WebControls.Button btnAdd;
		protected System.Web.UI.WebControls.Button btnCancel;
		protected System.Web.UI.WebControls.Label messages;
		protected Controls.PathBar PathBar1;
		protected System.Web.UI.WebControls.Label lblSubtitle;
		#endregion

		private void Page_Load(object sender, System.EventArgs e)
		{


			this._server = this.Request["Server"];
			this._isEditing = (this._server != null && this._server != "");

			if (_isEditing)
			{
				this._olapServer = (OlapServer)Calls.Call("OlapServers.GetServer", _server);


				// The handler is attached in Page_Load on every request, which works because
				// postback click events are raised after Load.
				btnAdd.Click += new System.EventHandler(this.btnUpdate_Click);
			}
			else
			{
				this._olapServer = new OlapServer();
				btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
			}
			// Filling the controls only on the first request keeps the user's posted edits from
			// being overwritten.
			if (!IsPostBack) this.InitializeControlValues();
			// When editing and a new password was typed, it is kept in the session, because later
			// postbacks send back the placeholder instead.
			if (_isEditing && txtPassword.Text != string.Empty && txtPassword.Text != stars)
				this.Session[this.PassKey] = txtPassword.Text;



			Ixnetra.News.Resources.Tx.ReplaceTags(this.Page.Controls);
			this.PathBar1.PathInfo.Add("LBL_HOME", "../Default.aspx");
			this.PathBar1.PathInfo.Add("LBL_SERVERS_PAGE_TITLE", "../Servers.aspx");
			this.PathBar1.PathInfo.Add("LBL_SERVERS_EDIT_PAGE_TITLE", "");
			this.rEnabled.Text = Ixnetra.News.Resources.Tx.Get(this.rEnabled.Text);
			this.rDisabled.Text = Ixnetra.News.Resources.Tx.Get(this.rDisabled.Text);
			this.rHideNewCubes.Text = Ixnetra.News.Resources.Tx.Get(this.rHideNewCubes.Text);
			this.rShowNewCubes.Text = Ixnetra.News.Resources.Tx.Get(this.rShowNewCubes.Text);

			this.messages.Text = "";

		}

		/// <summary>
		/// A random key created on first use and kept in view state, so each open edit form has its
		/// own session slot for the password.
		/// </summary>
		private string PassKey
		{
			get
			{
				if (ViewState["PassKey"] == null)
					ViewState["PassKey"] = "Pass_" + Guid.NewGuid().ToString();
				return (string)ViewState["PassKey"];
			}
		}

		private void Page_PreRender(object sender, EventArgs e)
		{
			// The attribute makes the password box show the placeholder when editing or after a
			// password was posted; in add mode before anything is typed the box stays empty.
			if (_isEditing || (IsPostBack && txtPassword.Text != string.Empty))
				this.txtPassword.Attributes.Add("value", stars);
		}


		private void AddMessage(string text)
		{

			this.messages.Text += text + "\n";

			// The style is chosen from the whole accumulated text: success styling only when it
			// contains the localized success message, error styling otherwise.
			if (messages.Text.IndexOf(Ixnetra.News.Resources.Tx.Get("LBL_CONNECTION_COMPLETED_SUCCESSFULLY")) != -1)
				messages.CssClass = "cubes_success_message";
			else
				messages.CssClass = "cubes_err_message";

		}

		private void InitializeControlValues()
		{
			txtName.Text = this._olapServer.Name;
			txtDescription.Text = this._olapServer.Description;
			txtServer.Text = this._olapServer.Server;

			Common.LoadProviders(listBoxProviders);

			string prov;
			// With no stored provider the default name is used; the loop selects the first item
			// whose text equals prov and leaves the list's default selection when none does.
			if (this._olapServer.Provider == null)
				prov = "MS Analysis Services";
			else
				prov = this._olapServer.Provider;
			int n = 0;
			foreach (Object o in this.listBoxProviders.Items)
			{
				if (o.ToString() == prov)
				{
					this.listBoxProviders.SelectedIndex = n;
					break;
				}
				n++;
			}

			if (this._olapServer.UsesMemberSecurity)
			{
				this.rEnabled.Checked = true;
				this.rDisabled.Checked = false;
			}
			else
			{
				this.rEnabled.Checked = false;
				this.rDisabled.Checked = true;
			}

			if (this._olapServer.SelectAllCubes)
			{
				this.rShowNewCubes.Checked = true;
				this.rHideNewCubes.Checked = false;
			}
			else
			{
				this.rShowNewCubes.Checked = false;
				this.rHideNewCubes.Checked = true;
			}



			this.txtUser.Text = this._olapServer.Username;
		}


		protected override void OnInit(EventArgs e)
		{
			InitializeComponent();
			base.OnInit(e);
		}

		private void InitializeComponent()
		{
			btnTestConnection.Click += new System.EventHandler(this.btnTestConnection_Click);
			btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			Load += new System.EventHandler(this.Page_Load);
			PreRender += new EventHandler(Page_PreRender);

		}
		private void btnAdd_Click(object sender, System.EventArgs e)
		{

			if (!this.validateFields())
				return;
			if (this.ExistsAlias(this.txtName.Text.Trim()) > 0)
				AddMessage("ERR_EXISTS_ALIAS");
			else
			{
				try
				{
					OlapServer newServer = this.BuildOlapServer();

					// The connection is tested before storing; if this throws, the catch reports
					// it and nothing is added. The id is assigned only after the test passes.
					Calls.Call("OlapServers.GetCatalogsTestConn", (object)newServer);

					newServer.id = Guid.NewGuid();
					Calls.Call("OlapServers.AddServer", (object)newServer);
					// The cube cache is cleared after the stored servers change, then the browser
					// is sent to Default.aspx.
					Calls.Call("OlapCubes.ClearCubeCache");
					this.doPostBack("Default.aspx");

				}
				catch (Exception exc)
				{
					this.ErrHandler(exc);
				}
			}
		}

		/// <summary>
		/// Checks name, server and user in that order and reports only the first empty one;
		/// description and password may be empty.
		/// </summary>
		private bool validateFields()
		{
			if (this.txtName.Text.Trim() == string.Empty)
			{
				this.AddMessage("ERR_SERVER_ALIAS_FIELD");
				return false;
			}
			else if (this.txtServer.Text.Trim() == string.Empty)
			{
				this.AddMessage("ERR_SERVER_FIELD");
				return false;
			}
			else if (this.txtUser.Text.Trim() == string.Empty)
			{
				this.AddMessage("ERR_USERNAME_FIELD");
				return false;
			}
			return true;
		}

		private void doPostBack(string URL)
		{
			this.RegisterClientScriptBlock("reload", "<script language=JavaScript> this.location = '" + URL + "'</script>");
		}

		private void btnTestConnection_Click(object sender, System.EventArgs e)
		{
			if (!this.validateFields())
				return;
			try
			{
				OlapServer newServer = this.BuildOlapServer();

				// The returned table is not used; the success message is appended only if the call
				// returns without throwing.
				DataTable res = (DataTable)Calls.Call("OlapServers.GetCatalogsTestConn", (object)newServer);
				this.AddMessage(Ixnetra.News.Resources.Tx.Get("LBL_CONNECTION_COMPLETED_SUCCESSFULLY"));
			}
			catch (Exception exc)
			{
				this.ErrHandler(exc);
				return;
			}
		}



		private void btnUpdate_Click(object sender, EventArgs e)
		{
			if (!this.validateFields()) return;
			// A renamed server must match no stored name, while one keeping its name (ignoring
			// case and spaces) may match once, its own entry. Renaming Sales to sales with only
			// Sales stored gives 1 > 1, false, so it is allowed, but renaming it to an existing
			// Other gives 1 > 0 and an error.
			if (this.ExistsAlias(this.txtName.Text.Trim()) > (this.txtName.Text.Trim().ToLower() == this._olapServer.Name.Trim().ToLower() ? 1 : 0))
				AddMessage("ERR_EXISTS_ALIAS");
			else
			{
				try
				{
					OlapServer editedServer = this.BuildOlapServer();
					Calls.Call("OlapServers.UpdateServer", (object)editedServer);
					Calls.Call("OlapCubes.ClearCubeCache");
					this.doPostBack("Default.aspx");
				}
				catch (Exception exc)
				{
					this.ErrHandler(exc);
				}
			}
		}



		/// <summary>
		/// In edit mode it starts from a fresh copy of the stored server, so properties not on the
		/// form keep their stored values. A typed password, even an empty one, replaces the stored
		/// one; the placeholder uses the session value if there is one, or else keeps the stored
		/// password. On any exception it shows the error and returns null.
		/// </summary>
		private OlapServer BuildOlapServer()
		{

			try
			{
				OlapServer editedServer;

				if (this._isEditing)
				{
					editedServer = (OlapServer)Calls.Call("OlapServers.GetServer", this._server);
				}
				else
					editedServer = new OlapServer();
				editedServer.Name = this.txtName.Text;
				editedServer.Description = this.txtDescription.Text;
				editedServer.Server = this.txtServer.Text;
				editedServer.UsesMemberSecurity = this.rEnabled.Checked;
				editedServer.SelectAllCubes = this.rShowNewCubes.Checked;

				if (this.txtUser.Text != editedServer.Username)
					editedServer.Username = this.txtUser.Text;
				if (txtPassword.Text != stars)
					editedServer.Password = this.txtPassword.Text;
				else if (Session[this.PassKey] != null)
					editedServer.Password = (string) this.Session[this.PassKey];

				// After this the session holds the resolved password, so the next placeholder
				// post, for example after a successful test, resolves to the same value.
				Session[this.PassKey] = editedServer.Password;

				editedServer.Provider = this.listBoxProviders.SelectedItem.ToString();
				return editedServer;
			}
			catch (Exception exc)
			{
				ErrorHandler.Show(exc, this.Response);
				return null;
			}
		}

		/// <summary>
		/// Counts stored servers whose trimmed, lower-cased names equal the alias, so " Sales" and
		/// "sales" both match "SALES".
		/// </summary>
		private int ExistsAlias(string alias)
		{
			int num = 0;
			OlapServer[] servidores = (OlapServer[])Calls.Call("OlapServers.GetServers");
			foreach (OlapServer o in servidores)
				if (o.Name.Trim().ToLower() == alias.Trim().ToLower()) num++;
			return num;
		}

		/// <summary>
		/// Maps the lower-cased exception text to localized messages by substring, checked in
		/// order. A logonuser() message that also contains "1385" gets its own key, and text that
		/// matches nothing is shown as it is.
		/// </summary>
		private void ErrHandler(Exception exc)
		{
			string msg = exc.Message.ToLower();
			if (msg.IndexOf("unable to connect") != -1)
				AddMessage(Ixnetra.News.Resources.Tx.Get("ERR_COULD_NOT_CONNECT").Replace("%1", this.txtServer.Text.Trim()));


			else if (msg.IndexOf("logonuser()") != -1)
				if (msg.IndexOf("1385") != -1)
					AddMessage(Ixnetra.News.Resources.Tx.Get("ERR_USER_PERMISSION_1385"));
				else
					AddMessage(Ixnetra.News.Resources.Tx.Get("ERR_USER_PERMISSION"));

			else if (msg.IndexOf("no error information available") != -1 ||
				msg.IndexOf("user specified does not exist") != -1 ||
				msg.IndexOf("(1030011) invalid character in name in essapi function specified") != -1)
				AddMessage(Ixnetra.News.Resources.Tx.Get("ERR_USER_OR_PASSWORD_INVALID"));
			else if (msg.IndexOf("the 'mssolap' provider is no registered on the local machine") != -1)
				AddMessage(Ixnetra.News.Resources.Tx.Get("ERR_MSOLAP_NOT_REGISTERED"));
			else
				AddMessage(exc.Message);
		}

		private void btnCancel_Click(object sender, EventArgs e)
		{
			// Cancel only navigates back by script; nothing is saved.
			this.doPostBack("Servers.aspx");
		}


	}
}
