using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Ixnetra.News.Entities;
using Ixnetra.News.Resources;
using Ixnetra.News.UI;
using Ixnetra.News.UI.Controls;
using Report = Ixnetra.News.UI.Controls.Report;

namespace Ixnetra.News.Editor
{
	/// <summary>
	/// A report names its cubes by server and cube; when one of them is not among the cubes the
	/// service offers now, the user picks the cube that takes its place. One MatchCubes row is
	/// shown per missing cube; OK replaces it in every control of the report that uses it.
	/// </summary>
	public class frmMatchCubes : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Panel panCubes;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		private Report _report;
		private ArrayList _rows = new ArrayList();
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public frmMatchCubes()
		{
			InitializeComponent();
			this.Icon = Constants.NewsIcon;
			this.Text = Tx.Get("LBL_CUBES");
			this.btnOK.Text = Tx.Get(this.btnOK.Text);
			this.btnCancel.Text = Tx.Get(this.btnCancel.Text);
		}

		/// <summary>
		/// The full ids (server/cube) of the report's cubes that none of the deployed cubes has,
		/// each once, in the order the report uses them.
		/// </summary>
		private static ArrayList GetMissingCubes(ArrayList deployed, Report rep)
		{
			Hashtable available = new Hashtable();
			foreach (OlapCube cube in deployed)
				available[cube.GetFullId()] = cube;
			ArrayList missing = new ArrayList();
			foreach (Page page in rep.Pages)
			{
				foreach (BaseControl control in page.Controls)
				{
					IOlapCubesEnumeratable cubes = control as IOlapCubesEnumeratable;
					if (cubes == null)
						continue;
					for (int n = 0; n < cubes.OlapCubeCount; n++)
					{
						string id = cubes.GetOlapCube(n).GetFullId();
						if (!available.ContainsKey(id) && !missing.Contains(id))
							missing.Add(id);
					}
				}
			}
			return missing;
		}

		public static bool HasMissingCubes(ArrayList deployed, Report rep)
		{
			return GetMissingCubes(deployed, rep).Count > 0;
		}

		/// <summary>
		/// Builds one row per missing cube, each offering every deployed cube. Returns false when
		/// nothing is missing, so there is nothing to ask.
		/// </summary>
		public bool LoadReport(ArrayList deployed, Report rep)
		{
			_report = rep;
			ArrayList missing = GetMissingCubes(deployed, rep);
			int top = 0;
			foreach (string id in missing)
			{
				MatchCubes row = new MatchCubes();
				row.Previous = id;
				foreach (OlapCube cube in deployed)
					row.AddCube(cube);
				row.Location = new Point(0, top);
				row.Width = panCubes.ClientSize.Width;
				row.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
				row.SelectedItem_Changed += new EventHandler(this.row_SelectedItem_Changed);
				panCubes.Controls.Add(row);
				_rows.Add(row);
				top += row.Height;
			}
			btnOK.Enabled = false;
			return missing.Count > 0;
		}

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
			this.panCubes = new System.Windows.Forms.Panel();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// panCubes
			// 
			this.panCubes.AutoScroll = true;
			this.panCubes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.panCubes.Location = new System.Drawing.Point(16, 16);
			this.panCubes.Name = "panCubes";
			this.panCubes.Size = new System.Drawing.Size(288, 168);
			this.panCubes.TabIndex = 0;
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(148, 196);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 1;
			this.btnOK.Text = "CMD_OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(229, 196);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 2;
			this.btnCancel.Text = "CMD_CANCEL";
			// 
			// frmMatchCubes
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(320, 230);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.panCubes);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmMatchCubes";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// OK is offered once every missing cube has a replacement.
		/// </summary>
		private void row_SelectedItem_Changed(object sender, EventArgs e)
		{
			bool complete = true;
			foreach (MatchCubes row in _rows)
				if (row.Value == null)
					complete = false;
			btnOK.Enabled = complete;
		}

		private void btnOK_Click(object sender, EventArgs e)
		{
			Hashtable replacements = new Hashtable();
			foreach (MatchCubes row in _rows)
			{
				if (row.Value == null)
					return;
				replacements[row.Previous] = row.Value;
			}
			foreach (Page page in _report.Pages)
			{
				foreach (BaseControl control in page.Controls)
				{
					IOlapCubesEnumeratable cubes = control as IOlapCubesEnumeratable;
					if (cubes == null)
						continue;
					for (int n = 0; n < cubes.OlapCubeCount; n++)
					{
						OlapCube replacement = (OlapCube)replacements[cubes.GetOlapCube(n).GetFullId()];
						if (replacement != null)
							cubes.ReplaceOlapCube(n, replacement);
					}
				}
			}
			this.DialogResult = DialogResult.OK;
		}
	}
}
