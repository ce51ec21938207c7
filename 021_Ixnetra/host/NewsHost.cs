using System;
using System.Windows.Forms;

namespace News
{
	/// <summary>
	/// Does what the browser page does: holds the control, sets Server and calls CheckDownloadAndInstall.
	/// Usage: NewsHost.exe http://127.0.0.1:8080
	/// </summary>
	public class NewsHost
	{
		[STAThread]
		static void Main(string[] args)
		{
			Form page = new Form();
			page.Text = "NEWS";
			page.Size = new System.Drawing.Size(1024, 720);
			NewsControl control = new NewsControl();
			control.Dock = DockStyle.Fill;
			page.Controls.Add(control);
			control.Server = args[0];
			page.Shown += delegate
			{
				// as a page's script error: the browser shows the message of what the control throws
				try { control.CheckDownloadAndInstall(); }
				catch (Exception e) { MessageBox.Show(page, e.Message, page.Text, MessageBoxButtons.OK, MessageBoxIcon.Error); }
			};
			Application.Run(page);
		}
	}
}
