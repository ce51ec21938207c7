/*
 * Editor menu commands grouped by menu, each group holding the application editor it acts on. The
 * edit group's delete and reordering commands act on the active viewport's current selection and
 * do nothing when there is no viewport.
 */
using System.Drawing;
using Debug=System.Diagnostics.Debug;
using System.Diagnostics;
using System.Windows.Forms;
using Ixnetra.News.UI.Controls;

namespace Ixnetra.News.Editor.Commands
{
	public class MenuCommandGroup
	{
		protected ApplicationEditor Application;

		public MenuCommandGroup(ApplicationEditor app)
		{
			this.Application=app;
		}
	}

	public class cmdEdit:MenuCommandGroup
	{
		public cmdEdit(ApplicationEditor app):base(app) {}

		public void Delete()
		{
            if (Application.ActiveViewPort != null)
            {
                // Pending viewport actions are reset before the selection is deleted.
                Application.ActiveViewPort.ResetActions();
                if (Application.ActiveViewPort.Content != null && Application.ActiveViewPort.Content.ActiveSelection != null)
                    Application.ActiveViewPort.Content.ActiveSelection.Delete();
            }
		}

		public void SendToBack()
		{ 
			if (Application.ActiveViewPort==null || Application.ActiveViewPort.Content==null)
				return;		

			Selection sel = Application.ActiveViewPort.Content.ActiveSelection;
				
			if (sel!=null)
			{
				// Each control is moved within its own page's control collection, one at a time in
				// selection order.
				foreach (BaseControl c in sel.Controls)
					c.Page.Controls.SendToBack(c);			
			}	
		}
		
		public void BringToFront()
		{ 
			if (Application.ActiveViewPort==null || Application.ActiveViewPort.Content==null)
				return;		

			Selection sel = Application.ActiveViewPort.Content.ActiveSelection;
				
			if (sel!=null)
			{
				foreach (BaseControl c in sel.Controls)
					c.Page.Controls.BringToFront(c);			
			}	
		}

		public void CopyScreen()
		{
			Ixnetra.News.UI.Controls.PrintAndExport hProcessGraphToMetafile=new Ixnetra.News.UI.Controls.PrintAndExport();

			// The drawing surface on the export metafile is disposed before the metafile is
			// closed.
			Graphics gImageVisu = Graphics.FromImage(hProcessGraphToMetafile.OutputMetafile);

			System.Windows.Forms.Control frm = Application;
			Rectangle r = frm.ClientRectangle;

			for( int i=0; i < frm.Controls.Count; i++)
			{
				System.Windows.Forms.Control ctrl=frm.Controls[i];
			}

			gImageVisu.Dispose ();
			hProcessGraphToMetafile.CloseMetafile();
		}
	}
}
