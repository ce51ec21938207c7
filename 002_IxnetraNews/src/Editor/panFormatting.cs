using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

using Ixnetra.News.UI.Controls;
using Ixnetra.UI.Controls;

namespace Ixnetra.News.Editor
{
	public class panFormatting : Ixnetra.News.Editor.panBase
	{
		private Ixnetra.News.Editor.frmFormat frmFormat1;
		private System.ComponentModel.Container components = null;
		public bool IsVisible=false;


		public panFormatting()
		{
			// This call is required by the Windows Form Designer.
			InitializeComponent();
		}
		protected override void Dispose(bool disposing)
		{
			if(disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose (disposing);
		}


		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.Name = "panFormatting";
			this.Size = new System.Drawing.Size(324, 436);
			this.Load += new System.EventHandler(this.panFormatting_Load);

		}
		#endregion



		private void button1_Click(object sender, System.EventArgs e)
		{
		}

		private void nButton1_Click(object sender, System.EventArgs e)
		{
		}

		
		/// <summary>
		/// Builds the form once, then loads it from the current selection; Valid false only marks
		/// the form invalid and skips the selection scan.
		/// </summary>
		public void Display(bool Valid)
		{
			if (frmFormat1==null)
			{
				this.Controls.Remove(frmFormat1);
				frmFormat1 = new frmFormat();
				frmFormat1.Dock = DockStyle.Fill;
				this.Controls.Add(frmFormat1);
				frmFormat1.Apply += new frmFormat.ApplyDelegate (frmFormat1_Apply);
			}
			if (Application.ActiveViewPort!=null)
			{
				if (Valid==false && frmFormat1 !=null)
				{
					frmFormat1.Valid=false;
					return;
				}
				FormattableItemsEnum fie= FormattableItemsEnum.None;

				// f holds the default from the last formattable control visited, since each
				// WhatToFormat call overwrites it.
				Format f= new Format();
				ArrayList a = new ArrayList();
				// The list always holds one fresh Format, which Accept reads as element zero.
				a.Add (new Format());
				foreach (BaseControl bc in Application.ActiveViewPort.Content.ActiveSelection.Controls)
				{
					if (bc is IFormattableControl)
					{
						fie |= ((IFormattableControl)bc).WhatToFormat(out f);
					}
				}
				// With no formattable control selected the form keeps its previous formats and
				// validity.
				if (fie!= FormattableItemsEnum.None)
				{
					frmFormat1.Formats = a;
					frmFormat1.FormatDefault = f;
					frmFormat1.Fie=fie;
					frmFormat1.Valid=true;
				}
			}

		}
		/// <summary>
		/// Applies only the first format in the list to every formattable control in the selection,
		/// with the same item flags.
		/// </summary>
		public void Accept(ArrayList Formats,FormattableItemsEnum fie)
		{
			foreach (BaseControl bc in Application.ActiveViewPort.Content.ActiveSelection.Controls)
			{
				if (bc is IFormattableControl)
				{
					((IFormattableControl)bc).ApplyFormat((Format)Formats[0],fie);
				}
			}
		}

		private void panFormatting_Load(object sender, System.EventArgs e)
		{
			Display(true);
		}

		private void frmFormat1_Apply(ArrayList Formats, FormattableItemsEnum fie)
		{
			Accept (Formats, fie);
			// Display reloads the form, so the selected tab and apply-to choice are saved here and
			// restored after it. The choice is kept by its item: a new chart type can offer fewer items.
			int tabindex = frmFormat1.tabControl1.SelectedIndex;
			object itemcombo = frmFormat1.cmbApplyTo.SelectedItem;
			Display (true);
			frmFormat1.tabControl1.SelectedIndex = tabindex;
			frmFormat1.cmbApplyTo.SelectedItem = itemcombo;

		}
	}
}
