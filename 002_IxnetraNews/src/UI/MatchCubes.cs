/*
 * A small panel that shows a read-only previous value beside a drop-down of OLAP cubes and reports
 * the chosen cube. The combo's display strings and cmbCubeListCubes are parallel lists kept index
 * for index. Index 0 holds a localized placeholder paired with null, so Value maps the selected
 * index straight to a cube. Selection changes surface as SelectedItem_Changed.
 */
namespace Ixnetra.News.UI
{
	public class MatchCubes : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.TextBox txtPrevious;
		private System.Windows.Forms.PictureBox pictureBox1;
		private System.Windows.Forms.ComboBox cmbCubeList;
		private System.Windows.Forms.Label lblCurrent;
		private System.Windows.Forms.Label lblPrevious;
        public event System.EventHandler SelectedItem_Changed;
        private void OnSelectedItem_Changed()
        {
            if (SelectedItem_Changed != null) SelectedItem_Changed(this,null);
        }
		/// <summary>
		/// Parallel to cmbCubeList.Items: entry i is the cube shown at item i, and entry 0 is null
		/// for the placeholder.
		/// </summary>
		private System.Collections.ArrayList cmbCubeListCubes = new System.Collections.ArrayList();
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public MatchCubes()
		{
			// Required designer support
			InitializeComponent();

			// Runs before the SelectedIndexChanged handler is attached, so selecting the
			// placeholder here does not raise SelectedItem_Changed.
			Clear();

			// Localize labels
            this.lblCurrent.Text = Ixnetra.News.Resources.Tx.Get("LBL_MATCH_CUBES_CURRENT") + ":";
            this.lblPrevious.Text = Ixnetra.News.Resources.Tx.Get("LBL_MATCH_CUBES_PREVIOUS") + ":";

			cmbCubeList.SelectedIndexChanged += new System.EventHandler(this.cmbCubeList_SelectedIndexChanged);
		}

		public void SetSelectedIndex(int index)
		{
			this.cmbCubeList.SelectedIndex = index;
		}

		public void Clear()
		{
			this.cmbCubeList.Items.Clear();
			this.cmbCubeListCubes.Clear();
            this.cmbCubeList.Items.Add(Ixnetra.News.Resources.Tx.Get("LBL_SELECCIONAR_CMB"));
			// Both lists are emptied and refilled together so their indices stay aligned.
			// Selecting the placeholder makes Value return null until a cube is chosen.
			this.cmbCubeList.SelectedItem = (string)this.cmbCubeList.Items[0];
			this.cmbCubeListCubes.Add(null);
		}

		public void AddCube(Ixnetra.News.Entities.OlapCube c)
		{
			this.cmbCubeList.Items.Add(c.GetFullId());
			this.cmbCubeListCubes.Add(c);
		}
		
		public string Previous
		{
			get
			{
				return this.txtPrevious.Text;
			}
			set
			{
				this.txtPrevious.Text = value;
			}
		}

		public Ixnetra.News.Entities.OlapCube Value
		{
			get
			{
				if(this.cmbCubeList.SelectedIndex != -1)
					return (Ixnetra.News.Entities.OlapCube) this.cmbCubeListCubes[this.cmbCubeList.SelectedIndex];
				else
					return null;
			}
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

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.txtPrevious = new System.Windows.Forms.TextBox();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.cmbCubeList = new System.Windows.Forms.ComboBox();
            this.lblCurrent = new System.Windows.Forms.Label();
            this.lblPrevious = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // txtPrevious
            // 
            this.txtPrevious.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtPrevious.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(243)))), ((int)(((byte)(243)))), ((int)(((byte)(243)))));
            this.txtPrevious.Location = new System.Drawing.Point(80, 7);
            this.txtPrevious.Name = "txtPrevious";
            this.txtPrevious.ReadOnly = true;
            this.txtPrevious.Size = new System.Drawing.Size(180, 20);
            this.txtPrevious.TabIndex = 11;
            this.txtPrevious.Text = "textBox1";
            // 
            // pictureBox1
            // 
            this.pictureBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.pictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pictureBox1.Location = new System.Drawing.Point(0, 51);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(264, 2);
            this.pictureBox1.TabIndex = 10;
            this.pictureBox1.TabStop = false;
            // 
            // cmbCubeList
            // 
            this.cmbCubeList.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.cmbCubeList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbCubeList.Location = new System.Drawing.Point(80, 27);
            this.cmbCubeList.Name = "cmbCubeList";
            this.cmbCubeList.Size = new System.Drawing.Size(180, 21);
            this.cmbCubeList.TabIndex = 7;
            // 
            // lblCurrent
            // 
            this.lblCurrent.Location = new System.Drawing.Point(4, 33);
            this.lblCurrent.Name = "lblCurrent";
            this.lblCurrent.TabIndex = 9;
            this.lblCurrent.Text = "Actual:";
            // 
            // lblPrevious
            // 
            this.lblPrevious.Location = new System.Drawing.Point(4, 9);
            this.lblPrevious.Name = "lblPrevious";
            this.lblPrevious.TabIndex = 8;
            this.lblPrevious.Text = "Previo:";
            // 
            // MatchCubes
            // 
            this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(246)))), ((int)(((byte)(246)))), ((int)(((byte)(246)))));
            this.Controls.Add(this.txtPrevious);
            this.Controls.Add(this.pictureBox1);
            this.Controls.Add(this.cmbCubeList);
            this.Controls.Add(this.lblCurrent);
            this.Controls.Add(this.lblPrevious);
            this.Name = "MatchCubes";
            this.Size = new System.Drawing.Size(264, 54);
            this.ResumeLayout(false);

		}

		private void cmbCubeList_SelectedIndexChanged(object sender, System.EventArgs e)
		{
            OnSelectedItem_Changed();
		}
	}
}
