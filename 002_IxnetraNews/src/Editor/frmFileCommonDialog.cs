using System;
using System.Drawing;
using System.Windows.Forms;
using Ixnetra.News.Entities;
using Ixnetra.News.Resources;
using Ixnetra.News.UI;
using Ixnetra.Remoter;

namespace Ixnetra.News.Editor
{
	/// <summary>
	/// Opens or saves a report in the service's report storage: the common folders
	/// (SystemReportStorage) and the user's personal folders (UserReportStorage), each shown only
	/// when the user may read it. Folders load as they are expanded; the reports of the selected
	/// folder are listed beside them. Saving asks for write permission on the chosen side.
	/// </summary>
	public class frmFileCommonDialog : System.Windows.Forms.Form
	{
		private System.Windows.Forms.TreeView treeFolders;
		private System.Windows.Forms.ListBox lstReports;
		private System.Windows.Forms.Label lblName;
		private System.Windows.Forms.TextBox txtName;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private ApplicationEditor _application;
		private bool _save;
		private TreeNode _personalRoot;
		// the node last selected: Mono's TreeView gives its first selection back once the dialog is closed
		private TreeNode _selected;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Save is true to choose where a report is written, false to choose one to open.
		/// </summary>
		public frmFileCommonDialog(ApplicationEditor application, bool save)
		{
			InitializeComponent();
			this.Icon = Constants.NewsIcon;
			this.btnOK.Text = Tx.Get(this.btnOK.Text);
			this.btnCancel.Text = Tx.Get(this.btnCancel.Text);
			_application = application;
			_save = save;
			txtName.ReadOnly = !save;

			Permissions permissions = (application.UserSettings != null) ? application.UserSettings.Permissions : null;
			if (permissions == null || permissions.CanReadCommonReports)
				AddRoot("Common", false);
			if (permissions == null || permissions.CanReadPersonalReports)
				AddRoot("Personal", true);
			if (treeFolders.Nodes.Count > 0)
				treeFolders.SelectedNode = _selected = treeFolders.Nodes[0];
		}

		#region Properties
		public string Filename
		{
			get { return txtName.Text.Trim(); }
			set { txtName.Text = value; }
		}

		/// <summary>
		/// The folder selected, or null when none is.
		/// </summary>
		public Folder Folder
		{
			get { return _selected == null ? null : (Folder)_selected.Tag; }
		}

		public bool FolderIsPersonal
		{
			get { return _selected != null && IsPersonal(_selected); }
		}
		#endregion

		#region Storage
		private bool IsPersonal(TreeNode node)
		{
			while (node.Parent != null)
				node = node.Parent;
			return node == _personalRoot;
		}

		private static string Storage(bool personal)
		{
			return personal ? "UserReportStorage" : "SystemReportStorage";
		}

		/// <summary>
		/// A root whose storage cannot be reached is left out and the error shown.
		/// </summary>
		private void AddRoot(string text, bool personal)
		{
			try
			{
				Folder root = (Folder)Rules.Call(Storage(personal) + ".GetFolder", "/");
				TreeNode node = new TreeNode(text);
				node.Tag = root;
				node.Nodes.Add(new TreeNode());
				treeFolders.Nodes.Add(node);
				if (personal)
					_personalRoot = node;
			}
			catch (Exception e)
			{
				ErrorBox.Show(e);
			}
		}

		/// <summary>
		/// The empty child stands for folders not loaded yet; it is replaced by the real ones.
		/// </summary>
		private void LoadChildren(TreeNode node)
		{
			if (node.Nodes.Count != 1 || node.Nodes[0].Tag != null)
				return;
			node.Nodes.Clear();
			Folder[] folders = (Folder[])Rules.Call(Storage(IsPersonal(node)) + ".GetFolders", (Folder)node.Tag);
			if (folders == null)
				return;
			foreach (Folder folder in folders)
			{
				TreeNode child = new TreeNode(folder.Name);
				child.Tag = folder;
				child.Nodes.Add(new TreeNode());
				node.Nodes.Add(child);
			}
		}

		private void LoadReports(TreeNode node)
		{
			lstReports.Items.Clear();
			Report[] reports = (Report[])Rules.Call(Storage(IsPersonal(node)) + ".GetReports", (Folder)node.Tag);
			if (reports == null)
				return;
			foreach (Report report in reports)
				lstReports.Items.Add(report.Name);
		}
		#endregion

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.treeFolders = new System.Windows.Forms.TreeView();
			this.lstReports = new System.Windows.Forms.ListBox();
			this.lblName = new System.Windows.Forms.Label();
			this.txtName = new System.Windows.Forms.TextBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// treeFolders
			// 
			this.treeFolders.HideSelection = false;
			this.treeFolders.Location = new System.Drawing.Point(16, 16);
			this.treeFolders.Name = "treeFolders";
			this.treeFolders.Size = new System.Drawing.Size(184, 232);
			this.treeFolders.TabIndex = 0;
			this.treeFolders.BeforeExpand += new System.Windows.Forms.TreeViewCancelEventHandler(this.treeFolders_BeforeExpand);
			this.treeFolders.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeFolders_AfterSelect);
			// 
			// lstReports
			// 
			this.lstReports.Location = new System.Drawing.Point(208, 16);
			this.lstReports.Name = "lstReports";
			this.lstReports.Size = new System.Drawing.Size(232, 232);
			this.lstReports.Sorted = true;
			this.lstReports.TabIndex = 1;
			this.lstReports.SelectedIndexChanged += new System.EventHandler(this.lstReports_SelectedIndexChanged);
			this.lstReports.DoubleClick += new System.EventHandler(this.lstReports_DoubleClick);
			// 
			// lblName
			// 
			this.lblName.Location = new System.Drawing.Point(16, 264);
			this.lblName.Name = "lblName";
			this.lblName.Size = new System.Drawing.Size(80, 16);
			this.lblName.TabIndex = 2;
			this.lblName.Text = "Name";
			// 
			// txtName
			// 
			this.txtName.Location = new System.Drawing.Point(104, 260);
			this.txtName.Name = "txtName";
			this.txtName.Size = new System.Drawing.Size(336, 20);
			this.txtName.TabIndex = 3;
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(284, 296);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 4;
			this.btnOK.Text = "CMD_OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(365, 296);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 5;
			this.btnCancel.Text = "CMD_CANCEL";
			// 
			// frmFileCommonDialog
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(456, 330);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.txtName);
			this.Controls.Add(this.lblName);
			this.Controls.Add(this.lstReports);
			this.Controls.Add(this.treeFolders);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmFileCommonDialog";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.ResumeLayout(false);
		}
		#endregion

		#region Events
		private void treeFolders_BeforeExpand(object sender, TreeViewCancelEventArgs e)
		{
			try
			{
				LoadChildren(e.Node);
			}
			catch (Exception ex)
			{
				e.Cancel = true;
				ErrorBox.Show(ex);
			}
		}

		private void treeFolders_AfterSelect(object sender, TreeViewEventArgs e)
		{
			_selected = e.Node;
			try
			{
				LoadReports(e.Node);
			}
			catch (Exception ex)
			{
				ErrorBox.Show(ex);
			}
		}

		private void lstReports_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (lstReports.SelectedItem != null)
				txtName.Text = lstReports.SelectedItem.ToString();
		}

		private void lstReports_DoubleClick(object sender, EventArgs e)
		{
			if (lstReports.SelectedItem != null)
				btnOK_Click(sender, e);
		}

		/// <summary>
		/// Open takes a report listed in the selected folder; save takes any non-empty name in a
		/// folder of a side the user may write, below the top of Common (a report's full name needs
		/// a folder there).
		/// </summary>
		private void btnOK_Click(object sender, EventArgs e)
		{
			if (Folder == null || Filename.Length == 0)
				return;
			if (_save)
			{
				if (_selected.Parent == null && !FolderIsPersonal)
					return;
				Permissions permissions = (_application.UserSettings != null) ? _application.UserSettings.Permissions : null;
				if (permissions != null && !(FolderIsPersonal ? permissions.CanWritePersonalReports : permissions.CanWriteCommonReports))
				{
					ErrorBox.Show("ERR_USER_PERMISSION");
					return;
				}
			}
			else if (!lstReports.Items.Contains(Filename))
			{
				return;
			}
			this.DialogResult = DialogResult.OK;
		}
		#endregion
	}
}
