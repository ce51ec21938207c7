/*
 * Lays out a fixed-size panel with three flat-button tabs and an Aplicar button anchored
 * bottom-right. General holds a vertical protection slider, two presentation images and password
 * and verification boxes. Organizar hosts a tabOrganizar and Encabezados hosts a tabHeaderFooter.
 * All layout is built once by InitializeComponent from the constructor, and both images are read
 * from the class's resource file.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Ixnetra.News.Windows.Forms;
using Ixnetra.News.Serializing;
using Ixnetra.News.Resources;

namespace Ixnetra.News.Editor
{
	/// <summary>
	/// Descripción breve de Presentacion.
	/// </summary>
	public class frmPresentacion : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.TabPage tab1;
		internal Ixnetra.News.Windows.Forms.nButton cmdPrint;
		private Ixnetra.News.Windows.Forms.nTabControl tabPresentacion;
		private Ixnetra.News.Windows.Forms.nGroupBox nGroupBox1;
		/// <summary>
		/// The slider runs from 0 to 4 in steps of 1 and starts at 4, while label1 reads Medio; no
		/// code here ties either label to the slider.
		/// </summary>
		private System.Windows.Forms.TrackBar trackBar1;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private Ixnetra.News.Windows.Forms.nGroupBox nGroupBox2;
		private Ixnetra.News.Windows.Forms.nGroupBox nGroupBox3;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label4;
		private Ixnetra.News.Windows.Forms.nTextBox textBox1;
		private Ixnetra.News.Windows.Forms.nTextBox textBox2;
		private System.Windows.Forms.PictureBox pictureBox2;
		private System.Windows.Forms.PictureBox pictureBox1;
		private System.Windows.Forms.TabPage tabPage1;
		private tabOrganizar tabOrganizar1;
		private System.Windows.Forms.TabPage tabPage2;
		private tabHeaderFooter tabHeaderFooter1;
		private System.ComponentModel.Container components = null;

		public frmPresentacion()
		{
			InitializeComponent();
		}


		/// <summary>
		/// Limpiar los recursos que se estén utilizando.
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



        #region Generated code
		/// <summary>
		/// Método necesario para admitir el Diseñador, no se puede modificar
		/// el contenido del método con el editor de código.
		/// </summary>
		private void InitializeComponent()
		{
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(frmPresentacion));
            tabPresentacion = new Ixnetra.News.Windows.Forms.nTabControl();
            tab1 = new System.Windows.Forms.TabPage();
            nGroupBox3 = new Ixnetra.News.Windows.Forms.nGroupBox();
            textBox2 = new Ixnetra.News.Windows.Forms.nTextBox();
            textBox1 = new Ixnetra.News.Windows.Forms.nTextBox();
            label4 = new System.Windows.Forms.Label();
            label3 = new System.Windows.Forms.Label();
            nGroupBox2 = new Ixnetra.News.Windows.Forms.nGroupBox();
            pictureBox1 = new System.Windows.Forms.PictureBox();
            pictureBox2 = new System.Windows.Forms.PictureBox();
            nGroupBox1 = new Ixnetra.News.Windows.Forms.nGroupBox();
            label2 = new System.Windows.Forms.Label();
            label1 = new System.Windows.Forms.Label();
            trackBar1 = new System.Windows.Forms.TrackBar();
            tabPage1 = new System.Windows.Forms.TabPage();
            tabOrganizar1 = new tabOrganizar();
            tabPage2 = new System.Windows.Forms.TabPage();
            tabHeaderFooter1 = new tabHeaderFooter();
            cmdPrint = new Ixnetra.News.Windows.Forms.nButton();
            tabPresentacion.SuspendLayout();
            tab1.SuspendLayout();
            nGroupBox3.SuspendLayout();
            nGroupBox2.SuspendLayout();
            nGroupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)trackBar1).BeginInit();
            tabPage1.SuspendLayout();
            tabPage2.SuspendLayout();
            SuspendLayout();
            //
            // tabPresentacion
            //
            tabPresentacion.Anchor = System.Windows.Forms.AnchorStyles.Top
                | System.Windows.Forms.AnchorStyles.Bottom
                | System.Windows.Forms.AnchorStyles.Left
                | System.Windows.Forms.AnchorStyles.Right;
            tabPresentacion.Appearance = System.Windows.Forms.TabAppearance.FlatButtons;
            tabPresentacion.Controls.Add(tab1);
            tabPresentacion.Controls.Add(tabPage1);
            tabPresentacion.Controls.Add(tabPage2);
            tabPresentacion.Location = new Point(0, 0);
            tabPresentacion.Name = "tabPresentacion";
            tabPresentacion.SelectedIndex = 0;
            tabPresentacion.Size = new Size(248, 296);
            tabPresentacion.TabIndex = 0;
            //
            // tab1
            //
            tab1.BackColor = Color.FromArgb(246, 246, 246);
            tab1.Controls.Add(nGroupBox3);
            tab1.Controls.Add(nGroupBox2);
            tab1.Controls.Add(nGroupBox1);
            tab1.DockPadding.All = 8;
            tab1.Location = new Point(4, 25);
            tab1.Name = "tab1";
            tab1.Size = new Size(240, 267);
            tab1.TabIndex = 0;
            tab1.Text = "General";
            //
            // nGroupBox3
            //
            nGroupBox3.Controls.Add(textBox2);
            nGroupBox3.Controls.Add(textBox1);
            nGroupBox3.Controls.Add(label4);
            nGroupBox3.Controls.Add(label3);
            nGroupBox3.Dock = System.Windows.Forms.DockStyle.Fill;
            nGroupBox3.LineColor = Color.FromArgb(119, 119, 119);
            nGroupBox3.Location = new Point(8, 184);
            nGroupBox3.Name = "nGroupBox3";
            nGroupBox3.Size = new Size(224, 75);
            nGroupBox3.TabIndex = 2;
            nGroupBox3.Text = "Seguridad";
            //
            // textBox2
            //
            textBox2.ActiveBorderColor = SystemColors.WindowFrame;
            textBox2.ActiveBorderColorLight = Color.Empty;
            textBox2.BackColor = SystemColors.Window;
            textBox2.Location = new Point(96, 48);
            textBox2.MaxLength = 32767;
            textBox2.Modified = false;
            textBox2.Name = "textBox2";
            textBox2.PasswordChar = '\0';
            textBox2.ReadOnly = false;
            textBox2.SelectionLength = 0;
            textBox2.SelectionStart = 0;
            textBox2.Size = new Size(96, 17);
            textBox2.TabIndex = 3;
            textBox2.Text = "textBox1";
            textBox2.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            textBox2.WordWrap = true;
            //
            // textBox1
            //
            textBox1.ActiveBorderColor = SystemColors.WindowFrame;
            textBox1.ActiveBorderColorLight = Color.Empty;
            textBox1.BackColor = SystemColors.Window;
            textBox1.Location = new Point(96, 24);
            textBox1.MaxLength = 32767;
            textBox1.Modified = false;
            textBox1.Name = "textBox1";
            textBox1.PasswordChar = '\0';
            textBox1.ReadOnly = false;
            textBox1.SelectionLength = 0;
            textBox1.SelectionStart = 0;
            textBox1.Size = new Size(96, 17);
            textBox1.TabIndex = 2;
            textBox1.Text = "textBox1";
            textBox1.TextAlign = System.Windows.Forms.HorizontalAlignment.Left;
            textBox1.WordWrap = true;
            //
            // label4
            //
            label4.Location = new Point(16, 48);
            label4.Name = "label4";
            label4.Size = new Size(72, 16);
            label4.TabIndex = 1;
            label4.Text = "Verificación:";
            //
            // label3
            //
            label3.Location = new Point(16, 24);
            label3.Name = "label3";
            label3.Size = new Size(72, 16);
            label3.TabIndex = 0;
            label3.Text = "Contraseña:";
            //
            // nGroupBox2
            //
            nGroupBox2.Controls.Add(pictureBox1);
            nGroupBox2.Controls.Add(pictureBox2);
            nGroupBox2.Dock = System.Windows.Forms.DockStyle.Top;
            nGroupBox2.LineColor = Color.FromArgb(119, 119, 119);
            nGroupBox2.Location = new Point(8, 104);
            nGroupBox2.Name = "nGroupBox2";
            nGroupBox2.Size = new Size(224, 80);
            nGroupBox2.TabIndex = 1;
            nGroupBox2.Text = "Presentación";
            //
            // pictureBox1
            //
            pictureBox1.BackColor = SystemColors.InactiveCaptionText;
            pictureBox1.Image = ((Image)(resources.GetObject("pictureBox1.Image")));
            pictureBox1.Location = new Point(120, 24);
            pictureBox1.Name = "pictureBox1";
            pictureBox1.Size = new Size(68, 47);
            pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            pictureBox1.TabIndex = 25;
            pictureBox1.TabStop = false;
            //
            // pictureBox2
            //
            pictureBox2.BackColor = SystemColors.InactiveCaptionText;
            pictureBox2.Image = ((Image)(resources.GetObject("pictureBox2.Image")));
            pictureBox2.Location = new Point(32, 24);
            pictureBox2.Name = "pictureBox2";
            pictureBox2.Size = new Size(68, 47);
            pictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            pictureBox2.TabIndex = 24;
            pictureBox2.TabStop = false;
            //
            // nGroupBox1
            //
            nGroupBox1.Controls.Add(label2);
            nGroupBox1.Controls.Add(label1);
            nGroupBox1.Controls.Add(trackBar1);
            nGroupBox1.Dock = System.Windows.Forms.DockStyle.Top;
            nGroupBox1.LineColor = Color.FromArgb(119, 119, 119);
            nGroupBox1.Location = new Point(8, 8);
            nGroupBox1.Name = "nGroupBox1";
            nGroupBox1.Size = new Size(224, 96);
            nGroupBox1.TabIndex = 0;
            nGroupBox1.Text = "Protección";
            //
            // label2
            //
            label2.Location = new Point(72, 48);
            label2.Name = "label2";
            label2.Size = new Size(112, 32);
            label2.TabIndex = 3;
            label2.Text = "- Descripción del nivel medio de seguridad.";
            //
            // label1
            //
            label1.Font = new Font("Tahoma", 8F, System.Drawing.FontStyle.Bold);
            label1.Location = new Point(72, 24);
            label1.Name = "label1";
            label1.Size = new Size(100, 16);
            label1.TabIndex = 2;
            label1.Text = "Medio";
            //
            // trackBar1
            //
            trackBar1.LargeChange = 1;
            trackBar1.Location = new Point(16, 16);
            trackBar1.Maximum = 4;
            trackBar1.Name = "trackBar1";
            trackBar1.Orientation = System.Windows.Forms.Orientation.Vertical;
            trackBar1.Size = new Size(42, 80);
            trackBar1.TabIndex = 1;
            trackBar1.TickStyle = System.Windows.Forms.TickStyle.Both;
            trackBar1.Value = 4;
            //
            // tabPage1
            //
            tabPage1.BackColor = Color.FromArgb(246, 246, 246);
            tabPage1.Controls.Add(tabOrganizar1);
            tabPage1.DockPadding.All = 8;
            tabPage1.Location = new Point(4, 25);
            tabPage1.Name = "tabPage1";
            tabPage1.Size = new Size(240, 267);
            tabPage1.TabIndex = 1;
            tabPage1.Text = "Organizar";
            //
            // tabOrganizar1
            //
            tabOrganizar1.Dock = System.Windows.Forms.DockStyle.Top;
            tabOrganizar1.Font = new Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((Byte)(0)));
            tabOrganizar1.Location = new Point(8, 8);
            tabOrganizar1.Name = "tabOrganizar1";
            tabOrganizar1.Size = new Size(224, 172);
            tabOrganizar1.TabIndex = 0;
            //
            // tabPage2
            //
            tabPage2.BackColor = Color.FromArgb(246, 246, 246);
            tabPage2.Controls.Add(tabHeaderFooter1);
            tabPage2.DockPadding.All = 8;
            tabPage2.Location = new Point(4, 25);
            tabPage2.Name = "tabPage2";
            tabPage2.Size = new Size(240, 267);
            tabPage2.TabIndex = 2;
            tabPage2.Text = "Encabezados";
            //
            // tabHeaderFooter1
            //
            tabHeaderFooter1.Dock = System.Windows.Forms.DockStyle.Fill;
            tabHeaderFooter1.Location = new Point(8, 8);
            tabHeaderFooter1.Name = "tabHeaderFooter1";
            tabHeaderFooter1.Size = new Size(224, 251);
            tabHeaderFooter1.TabIndex = 0;
            //
            // cmdPrint
            //
            cmdPrint.Anchor = (System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
            cmdPrint.BackColor = Color.FromArgb(246, 246, 246);
            cmdPrint.Font = new Font("Tahoma", 8F);
            cmdPrint.Location = new Point(168, 304);
            cmdPrint.Name = "cmdPrint";
            cmdPrint.Size = new Size(72, 22);
            cmdPrint.TabIndex = 3;
            cmdPrint.Text = "Aplicar";
            //
            // frmPresentacion
            //
            this.BackColor = Color.White;
            this.Controls.Add(cmdPrint);
            this.Controls.Add(tabPresentacion);
            this.Font = new Font("Tahoma", 8F);
            this.Name = "frmPresentacion";
            this.Size = new Size(248, 336);
            this.Load += new System.EventHandler(this.frmPresentacion_Load);
            tabPresentacion.ResumeLayout(false);
            tab1.ResumeLayout(false);
            nGroupBox3.ResumeLayout(false);
            nGroupBox2.ResumeLayout(false);
            nGroupBox1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)trackBar1).EndInit();
            tabPage1.ResumeLayout(false);
            tabPage2.ResumeLayout(false);
            ResumeLayout(false);

        }
        #endregion

        private void frmPresentacion_Load(object sender, System.EventArgs e)
        {

        }

    }
}
