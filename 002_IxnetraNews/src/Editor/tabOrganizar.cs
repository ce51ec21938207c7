/*
 * Lets the user pick one of four page layouts by clicking a picture, which highlights it and
 * raises SelectedChanged with the matching Layout value. A click maps the picture's name to a
 * layout, while setting the Layout property goes the other way and highlights the matching
 * picture. Both paths clear every highlight first, so at most one picture is highlighted at a
 * time. On load, outside the designer, the control is passed to Tx.ReplaceTags; its labels and
 * caption hold tag-like texts such as LBL_ONE.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using Ixnetra.News.UI.Controls;
using Ixnetra.News.Windows.Forms;
using Ixnetra.News.Resources;

namespace Ixnetra.News.Editor
{
	/// <summary>
	/// Summary description for tabOrganizar.
	/// </summary>
	public class tabOrganizar : System.Windows.Forms.UserControl
	{

		#region " members "

		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.Label label8;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.Label label5;
		private Ixnetra.News.Windows.Forms.nPictureBox pcbCustom;
		private Ixnetra.News.Windows.Forms.nPictureBox pcbFour;
		private Ixnetra.News.Windows.Forms.nPictureBox pcbTwo;
		private Ixnetra.News.Windows.Forms.nPictureBox pcbOne;
		
		#endregion

		#region " properties "

		private Layout _layout;
		/// <summary>
		/// Redirects Text to the group box caption rather than to the control's own text.
		/// </summary>
		public string Text
		{
			get {return nGroupBox1.Text; }
			set { nGroupBox1.Text = value; }
		}
		public Layout Layout
		{
			get { return _layout; }
			// Stores the value, highlights its picture and raises SelectedChanged, even when the
			// value has not changed.
			set 
			{ 
				_layout = value; 
				SetSelected(_layout);			
			}
		}
		

		
		#endregion	

		#region " fields "
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		private Ixnetra.News.Windows.Forms.nGroupBox nGroupBox1;
		/// <summary>
		/// Lookup list for GetPictureByName; RegisterPictures fills it once, after
		/// InitializeComponent has created the pictures.
		/// </summary>
		private ArrayList _pictures = new ArrayList();
		#endregion

		#region " constructors "

		public tabOrganizar()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			RegisterPictures();
		}
		#endregion

		#region " methods "

		private void RegisterPictures()
		{
			_pictures.Add(pcbOne);
			_pictures.Add(pcbTwo);
			_pictures.Add(pcbFour);
			_pictures.Add(pcbCustom);
		}
		#endregion
	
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

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(tabOrganizar));
			this.label7 = new System.Windows.Forms.Label();
			this.pcbCustom = new Ixnetra.News.Windows.Forms.nPictureBox();
			this.label8 = new System.Windows.Forms.Label();
			this.pcbFour = new Ixnetra.News.Windows.Forms.nPictureBox();
			this.label6 = new System.Windows.Forms.Label();
			this.pcbTwo = new Ixnetra.News.Windows.Forms.nPictureBox();
			this.label5 = new System.Windows.Forms.Label();
			this.pcbOne = new Ixnetra.News.Windows.Forms.nPictureBox();
			this.nGroupBox1 = new Ixnetra.News.Windows.Forms.nGroupBox();
			this.nGroupBox1.SuspendLayout();
			this.SuspendLayout();
			// 
			// label7
			// 
			this.label7.Location = new System.Drawing.Point(104, 148);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(74, 12);
			this.label7.TabIndex = 7;
			this.label7.Text = "LBL_CUSTOM";
			this.label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// pcbCustom
			// 
			this.pcbCustom.ActiveBorderColor = System.Drawing.SystemColors.WindowFrame;
			this.pcbCustom.ActiveBorderColorLight = System.Drawing.SystemColors.ControlDark;
			this.pcbCustom.Image = ((System.Drawing.Image)(resources.GetObject("pcbCustom.Image")));
			this.pcbCustom.Location = new System.Drawing.Point(104, 96);
			this.pcbCustom.Name = "pcbCustom";
			this.pcbCustom.Selected = false;
			this.pcbCustom.Size = new System.Drawing.Size(66, 45);
			this.pcbCustom.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
			this.pcbCustom.TabIndex = 6;
			this.pcbCustom.TabStop = false;
			this.pcbCustom.Click += new System.EventHandler(this.Picture_Click);
			// 
			// label8
			// 
			this.label8.Location = new System.Drawing.Point(26, 148);
			this.label8.Name = "label8";
			this.label8.Size = new System.Drawing.Size(68, 12);
			this.label8.TabIndex = 5;
			this.label8.Text = "LBL_FOUR";
			this.label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// pcbFour
			// 
			this.pcbFour.ActiveBorderColor = System.Drawing.SystemColors.WindowFrame;
			this.pcbFour.ActiveBorderColorLight = System.Drawing.SystemColors.ControlDark;
			this.pcbFour.Image = ((System.Drawing.Image)(resources.GetObject("pcbFour.Image")));
			this.pcbFour.Location = new System.Drawing.Point(24, 96);
			this.pcbFour.Name = "pcbFour";
			this.pcbFour.Selected = false;
			this.pcbFour.Size = new System.Drawing.Size(66, 45);
			this.pcbFour.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
			this.pcbFour.TabIndex = 4;
			this.pcbFour.TabStop = false;
			this.pcbFour.Click += new System.EventHandler(this.Picture_Click);
			// 
			// label6
			// 
			this.label6.Location = new System.Drawing.Point(104, 76);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(68, 12);
			this.label6.TabIndex = 3;
			this.label6.Text = "LBL_TWO";
			this.label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// pcbTwo
			// 
			this.pcbTwo.ActiveBorderColor = System.Drawing.SystemColors.WindowFrame;
			this.pcbTwo.ActiveBorderColorLight = System.Drawing.SystemColors.ControlDark;
			this.pcbTwo.Image = ((System.Drawing.Image)(resources.GetObject("pcbTwo.Image")));
			this.pcbTwo.Location = new System.Drawing.Point(104, 24);
			this.pcbTwo.Name = "pcbTwo";
			this.pcbTwo.Selected = false;
			this.pcbTwo.Size = new System.Drawing.Size(66, 45);
			this.pcbTwo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
			this.pcbTwo.TabIndex = 2;
			this.pcbTwo.TabStop = false;
			this.pcbTwo.Click += new System.EventHandler(this.Picture_Click);
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(24, 76);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(68, 12);
			this.label5.TabIndex = 1;
			this.label5.Text = "LBL_ONE";
			this.label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// pcbOne
			// 
			this.pcbOne.ActiveBorderColor = System.Drawing.SystemColors.WindowFrame;
			this.pcbOne.ActiveBorderColorLight = System.Drawing.SystemColors.ControlDark;
			this.pcbOne.Image = ((System.Drawing.Image)(resources.GetObject("pcbOne.Image")));
			this.pcbOne.Location = new System.Drawing.Point(24, 24);
			this.pcbOne.Name = "pcbOne";
			this.pcbOne.Selected = false;
			this.pcbOne.Size = new System.Drawing.Size(66, 45);
			this.pcbOne.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
			this.pcbOne.TabIndex = 0;
			this.pcbOne.TabStop = false;
			this.pcbOne.Click += new System.EventHandler(this.Picture_Click);
			// 
			// nGroupBox1
			// 
			this.nGroupBox1.Controls.Add(this.pcbOne);
			this.nGroupBox1.Controls.Add(this.pcbTwo);
			this.nGroupBox1.Controls.Add(this.pcbFour);
			this.nGroupBox1.Controls.Add(this.pcbCustom);
			this.nGroupBox1.Controls.Add(this.label5);
			this.nGroupBox1.Controls.Add(this.label6);
			this.nGroupBox1.Controls.Add(this.label7);
			this.nGroupBox1.Controls.Add(this.label8);
			this.nGroupBox1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.nGroupBox1.LineColor = System.Drawing.Color.FromArgb(((System.Byte)(119)), ((System.Byte)(119)), ((System.Byte)(119)));
			this.nGroupBox1.Location = new System.Drawing.Point(0, 0);
			this.nGroupBox1.Name = "nGroupBox1";
			this.nGroupBox1.Size = new System.Drawing.Size(208, 188);
			this.nGroupBox1.TabIndex = 0;
			this.nGroupBox1.Text = "LBL_LAYOUTPANEL";
			// 
			// tabOrganizar
			// 
			this.Controls.Add(this.nGroupBox1);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.Name = "tabOrganizar";
			this.Size = new System.Drawing.Size(208, 188);
			this.Load += new System.EventHandler(this.tabOrganizar_Load);
			this.nGroupBox1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		#region " delegate "
		public delegate void SelectedChangedDelegate(Layout l);
		#endregion
		#region " events "
		public event SelectedChangedDelegate SelectedChanged;
		#endregion
		#region " event handlers "

		private void Picture_Click(object sender, System.EventArgs e)
		{
			// All four pictures share this handler, and the sender's Name picks the layout; for
			// example, pcbTwo gives Layout.Two.
			string name = ((PictureBox)sender).Name;
			SetSelected(name);
		}

		#endregion
		#region " private methods "

		private void SetSelected(string name)
		{
			// GetPictureByName ignores case but this switch does not, so only the exact control
			// names change _layout.
			ClearSelected();
			GetPictureByName(name).Selected = true;

			switch (name)
			{
				case "pcbOne":
					_layout = Layout.One;
					break;
				case "pcbTwo":
					_layout = Layout.Two;
					break;
				case "pcbFour":
					_layout = Layout.Four;
					break;
				case "pcbCustom":
					_layout = Layout.Custom;
					break;
			}
			if (SelectedChanged != null) SelectedChanged(_layout);
		}

		/// <summary>
		/// Set the selected layout in OrganizarPanel
		/// </summary>
		private void SetSelected(Layout layout)			
		{
			// The Layout setter has already stored _layout. A value outside the four cases leaves
			// every picture unhighlighted but still raises the event.
			ClearSelected();
			
			switch ( layout ) 
			{
				case Layout.One:
					pcbOne.Selected = true;
					break;
				case Layout.Two:
					pcbTwo.Selected = true;
					break;
				case Layout.Four:
					pcbFour.Selected = true;
					break;
				case Layout.Custom:
					pcbCustom.Selected = true;
					break;
			}

			if ( SelectedChanged != null ) 
				SelectedChanged(_layout);
		}

		private void ClearSelected()
		{
			pcbOne.Selected = false; 
			pcbTwo.Selected = false; 
			pcbFour.Selected = false; 
			pcbCustom.Selected = false;
		}

		private nPictureBox GetPictureByName(string name)
		{
			foreach (nPictureBox np in _pictures)
			{
				// Compares lower-cased names, so differences in case still match; a name with no
				// match falls through to the exception.
				if (np.Name.ToLower() == name.ToLower()) return np;
			}
			throw new Exception("Picture not found");
		}

		#endregion

		private void tabOrganizar_Load(object sender, System.EventArgs e)
		{
			// DesignMode skips the call inside the designer, which then shows the raw texts.
			if (!DesignMode) Tx.ReplaceTags(this);
		}

	
	}
}
