/*
 * Builds a fixed layout for header text, footer text and page-numbering options. The header box is
 * docked at the top and the numbering box at the bottom, with the footer box filling the space
 * between them. The text boxes start with placeholder tags such as #TITULO# and #NUMERO_PAGINA#,
 * and nothing in this control reads or stores their contents.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Ixnetra.News.Entities;
using Ixnetra.News.UI.Controls;
using Ixnetra.News.Resources;
using Ixnetra.News.Windows.Forms;
using Ixnetra.News.Scripting;

namespace Ixnetra.News.Editor
{
	/// <summary>
	/// Summary description for tabHeaderFooter.
	/// </summary>
	public class tabHeaderFooter : System.Windows.Forms.UserControl
	{
		private Ixnetra.News.Windows.Forms.nGroupBox nGroupBox3;
		private System.Windows.Forms.Label label3;
		private Ixnetra.News.Windows.Forms.nGroupBox nGroupBox1;
		private System.Windows.Forms.Label label2;


	

		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		private Ixnetra.News.Windows.Forms.nGroupBox nGroupBox2;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.RichTextBox richTextBox1;
		private Ixnetra.News.Windows.Forms.nCheckBox nCheckBox1;
		private System.Windows.Forms.RichTextBox richTextBox2;
		private System.Windows.Forms.ComboBox cmdNumeros;
   
	

		public tabHeaderFooter()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			// Selects the first numbering style, 1, 2, 3, so the drop-down list does not start
			// empty. This must follow InitializeComponent, which adds the four items.
			cmdNumeros.SelectedIndex = 0;
		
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

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.nGroupBox3 = new Ixnetra.News.Windows.Forms.nGroupBox();
			this.richTextBox2 = new System.Windows.Forms.RichTextBox();
			this.label3 = new System.Windows.Forms.Label();
			this.nGroupBox1 = new Ixnetra.News.Windows.Forms.nGroupBox();
			this.richTextBox1 = new System.Windows.Forms.RichTextBox();
			this.label2 = new System.Windows.Forms.Label();
			this.nGroupBox2 = new Ixnetra.News.Windows.Forms.nGroupBox();
			this.cmdNumeros = new System.Windows.Forms.ComboBox();
			this.label6 = new System.Windows.Forms.Label();
			this.nCheckBox1 = new Ixnetra.News.Windows.Forms.nCheckBox();
			this.nGroupBox3.SuspendLayout();
			this.nGroupBox1.SuspendLayout();
			this.nGroupBox2.SuspendLayout();
			this.SuspendLayout();
			// 
			// nGroupBox3
			// 
			this.nGroupBox3.Controls.Add(this.richTextBox2);
			this.nGroupBox3.Controls.Add(this.label3);
			this.nGroupBox3.Dock = System.Windows.Forms.DockStyle.Top;
			this.nGroupBox3.LineColor = System.Drawing.Color.FromArgb(((System.Byte)(119)), ((System.Byte)(119)), ((System.Byte)(119)));
			this.nGroupBox3.Location = new System.Drawing.Point(0, 0);
			this.nGroupBox3.Name = "nGroupBox3";
			this.nGroupBox3.Size = new System.Drawing.Size(264, 104);
			this.nGroupBox3.TabIndex = 3;
			this.nGroupBox3.Text = "Encabezado";
			this.nGroupBox3.Paint += new System.Windows.Forms.PaintEventHandler(this.nGroupBox3_Paint);
			// 
			// richTextBox2
			// 
			this.richTextBox2.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right;
			this.richTextBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.richTextBox2.Location = new System.Drawing.Point(16, 40);
			this.richTextBox2.Name = "richTextBox2";
			this.richTextBox2.Size = new System.Drawing.Size(212, 52);
			this.richTextBox2.TabIndex = 2;
			this.richTextBox2.Text = "#TITULO#  _________________________________";
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(16, 24);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(72, 16);
			this.label3.TabIndex = 0;
			this.label3.Text = "Texto:";
			// 
			// nGroupBox1
			// 
			this.nGroupBox1.Controls.Add(this.richTextBox1);
			this.nGroupBox1.Controls.Add(this.label2);
			this.nGroupBox1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.nGroupBox1.LineColor = System.Drawing.Color.FromArgb(((System.Byte)(119)), ((System.Byte)(119)), ((System.Byte)(119)));
			this.nGroupBox1.Location = new System.Drawing.Point(0, 104);
			this.nGroupBox1.Name = "nGroupBox1";
			this.nGroupBox1.Size = new System.Drawing.Size(264, 196);
			this.nGroupBox1.TabIndex = 4;
			this.nGroupBox1.Text = "Pie de página";
			// 
			// richTextBox1
			// 
			this.richTextBox1.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right;
			this.richTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.richTextBox1.Location = new System.Drawing.Point(16, 40);
			this.richTextBox1.Name = "richTextBox1";
			this.richTextBox1.Size = new System.Drawing.Size(212, 68);
			this.richTextBox1.TabIndex = 1;
			this.richTextBox1.Text = "_________________________________#NUMERO_PAGINA#";
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(16, 24);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(72, 16);
			this.label2.TabIndex = 0;
			this.label2.Text = "Texto:";
			// 
			// nGroupBox2
			// 
			this.nGroupBox2.Controls.Add(this.cmdNumeros);
			this.nGroupBox2.Controls.Add(this.label6);
			this.nGroupBox2.Controls.Add(this.nCheckBox1);
			this.nGroupBox2.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.nGroupBox2.LineColor = System.Drawing.Color.FromArgb(((System.Byte)(119)), ((System.Byte)(119)), ((System.Byte)(119)));
			this.nGroupBox2.Location = new System.Drawing.Point(0, 224);
			this.nGroupBox2.Name = "nGroupBox2";
			this.nGroupBox2.Size = new System.Drawing.Size(264, 76);
			this.nGroupBox2.TabIndex = 5;
			this.nGroupBox2.Text = "Numeración";
			// 
			// cmdNumeros
			// 
			this.cmdNumeros.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmdNumeros.Items.AddRange(new object[] {
															"1, 2, 3, 4...",
															"i, ii, iii, iv...",
															"a, b, c, d...",
															"I, II, III, IV..."});
			this.cmdNumeros.Location = new System.Drawing.Point(116, 20);
			this.cmdNumeros.Name = "cmdNumeros";
			this.cmdNumeros.Size = new System.Drawing.Size(76, 21);
			this.cmdNumeros.TabIndex = 7;
			// 
			// label6
			// 
			this.label6.Location = new System.Drawing.Point(16, 24);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(104, 16);
			this.label6.TabIndex = 0;
			this.label6.Text = "Estilo de números:";
			// 
			// nCheckBox1
			// 
			this.nCheckBox1.ActiveBorderColor = System.Drawing.SystemColors.WindowFrame;
			this.nCheckBox1.ActiveBorderColorLight = System.Drawing.SystemColors.ControlDark;
			this.nCheckBox1.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
			this.nCheckBox1.Checked = false;
			this.nCheckBox1.CheckState = System.Windows.Forms.CheckState.Unchecked;
			this.nCheckBox1.Location = new System.Drawing.Point(4, 56);
			this.nCheckBox1.Name = "nCheckBox1";
			this.nCheckBox1.Size = new System.Drawing.Size(272, 20);
			this.nCheckBox1.TabIndex = 6;
			this.nCheckBox1.Text = "Mostrar encabezados sólo en impresión";
			this.nCheckBox1.TriState = false;
			// 
			// tabHeaderFooter
			// 
			this.Controls.Add(this.nGroupBox2);
			this.Controls.Add(this.nGroupBox1);
			this.Controls.Add(this.nGroupBox3);
			this.Name = "tabHeaderFooter";
			this.Size = new System.Drawing.Size(264, 300);
			this.nGroupBox3.ResumeLayout(false);
			this.nGroupBox1.ResumeLayout(false);
			this.nGroupBox2.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		private void nGroupBox3_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
		
		}

	}
}
