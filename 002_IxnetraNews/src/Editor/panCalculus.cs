/*
 * Hosts a frmCalculus form that fills the panel. The form is created on the first Show and then
 * linked to the application and to the active viewport's content selection. Before the form
 * exists, ClearCalculated and RebindEvents do nothing and CurrentMode reports PickMember.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;


namespace Ixnetra.News.Editor
{
	public class panCalculus : Ixnetra.News.Editor.panBase
	{
		private Ixnetra.News.Editor.frmCalculus frmCalculus1;
		private System.ComponentModel.Container components = null;
		public bool IsVisible = false;

		public panCalculus()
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
		public void ClearCalculated()
		{
			if (frmCalculus1 != null)
				frmCalculus1.ClearCalculated();
		}
		public void RebindEvents()
		{
			// Only the content that is active at call time gets the handler; content that becomes
			// active later is not subscribed until this runs again.
			if (this.Application.ActiveViewPort.Content != null && frmCalculus1 != null)
				this.Application.ActiveViewPort.Content.SelectionChanged += new System.EventHandler(this.frmCalculus1.Content_SelectionChanged);
		}
		private void CreatePanel()
		{
			this.Controls.Remove(frmCalculus1);
			frmCalculus1 = new frmCalculus();
			// The form gets Application, docking and a place in Controls before
			// InitializeFirstRun, which runs last.
			frmCalculus1.Application = Application;
			frmCalculus1.Dock = DockStyle.Fill;
			this.Controls.Add(frmCalculus1);
			frmCalculus1.InitializeFirstRun();
		}
		public void Show()
		{
			if (frmCalculus1 == null)
				CreatePanel();
			// The form is created even without an active viewport, but it is shown only when one
			// exists.
			if (this.Application.ActiveViewPort != null)
				frmCalculus1.Show();
		}
		public Ixnetra.News.Editor.CalcSelectionMode CurrentMode
		{
			get
			{
				if (frmCalculus1 != null)
					return frmCalculus1.CurrentMode;
				else
					return Editor.CalcSelectionMode.PickMember;
			}
		}
		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.Name = "panCalculus";
			this.Size = new System.Drawing.Size(288, 328);

		}
		#endregion
	}

}
