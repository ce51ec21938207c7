/*
 * A diagnostic panel for network connectivity. It shows the detected proxy settings and fetches a
 * typed URL through that proxy, showing the start of the response. It asks the news service for
 * its version and opens a blank window. The first three handlers catch any exception, show a
 * parsed message and log it.
 */
namespace Ixnetra.News.Client
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	using Ixnetra.Remoter;
	using Ixnetra.Remoter.Interception;
	using System.Net;
	using System.Text;

	/// <summary>
	/// Summary description for ProxyTest.
	/// </summary>
	public class ProxyTest : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.Button button1;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label lblProxy;
		private System.Windows.Forms.Label lblProxyType;
		private System.Windows.Forms.TextBox txtURL;
		private System.Windows.Forms.Button button2;
		private System.Windows.Forms.Label lblBrowseContent;
		private System.Windows.Forms.Button button3;
		private System.Windows.Forms.Label lblNewsServer;
		private System.Windows.Forms.Button button4;
		private System.Windows.Forms.Label label2;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public ProxyTest()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// disposing is true only on an explicit Dispose, so the designer container is released
			// then and not from the finalizer.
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
			this.button1 = new System.Windows.Forms.Button();
			this.label1 = new System.Windows.Forms.Label();
			this.lblProxy = new System.Windows.Forms.Label();
			this.lblProxyType = new System.Windows.Forms.Label();
			this.txtURL = new System.Windows.Forms.TextBox();
			this.button2 = new System.Windows.Forms.Button();
			this.lblBrowseContent = new System.Windows.Forms.Label();
			this.button3 = new System.Windows.Forms.Button();
			this.lblNewsServer = new System.Windows.Forms.Label();
			this.button4 = new System.Windows.Forms.Button();
			this.label2 = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// button1
			// 
			this.button1.Location = new System.Drawing.Point(16, 16);
			this.button1.Name = "button1";
			this.button1.Size = new System.Drawing.Size(136, 23);
			this.button1.TabIndex = 0;
			this.button1.Text = "Detect Proxy";
			this.button1.Click += new System.EventHandler(this.button1_Click);
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(160, 16);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(88, 23);
			this.label1.TabIndex = 1;
			this.label1.Text = "Value Detected:";
			// 
			// lblProxy
			// 
			this.lblProxy.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) 
				| AnchorStyles.Right)));
			this.lblProxy.Location = new System.Drawing.Point(256, 40);
			this.lblProxy.Name = "lblProxy";
			this.lblProxy.Size = new System.Drawing.Size(464, 23);
			this.lblProxy.TabIndex = 2;
			this.lblProxy.Text = "N/A";
			// 
			// lblProxyType
			// 
			this.lblProxyType.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) 
				| AnchorStyles.Right)));
			this.lblProxyType.Location = new System.Drawing.Point(256, 16);
			this.lblProxyType.Name = "lblProxyType";
			this.lblProxyType.Size = new System.Drawing.Size(464, 24);
			this.lblProxyType.TabIndex = 3;
			this.lblProxyType.Text = "N/A";
			// 
			// txtURL
			// 
			this.txtURL.Location = new System.Drawing.Point(160, 96);
			this.txtURL.Name = "txtURL";
			this.txtURL.Size = new System.Drawing.Size(128, 20);
			this.txtURL.TabIndex = 4;
			this.txtURL.Text = "http://www.yahoo.com";
			// 
			// button2
			// 
			this.button2.Location = new System.Drawing.Point(16, 96);
			this.button2.Name = "button2";
			this.button2.Size = new System.Drawing.Size(136, 23);
			this.button2.TabIndex = 5;
			this.button2.Text = "Try to browse";
			this.button2.Click += new System.EventHandler(this.button2_Click);
			// 
			// lblBrowseContent
			// 
			this.lblBrowseContent.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) 
				| AnchorStyles.Right)));
			this.lblBrowseContent.Location = new System.Drawing.Point(304, 96);
			this.lblBrowseContent.Name = "lblBrowseContent";
			this.lblBrowseContent.Size = new System.Drawing.Size(416, 280);
			this.lblBrowseContent.TabIndex = 6;
			// 
			// button3
			// 
			this.button3.Location = new System.Drawing.Point(16, 136);
			this.button3.Name = "button3";
			this.button3.Size = new System.Drawing.Size(176, 23);
			this.button3.TabIndex = 7;
			this.button3.Text = "Ping NEWS Server";
			this.button3.Click += new System.EventHandler(this.button3_Click);
			// 
			// lblNewsServer
			// 
			this.lblNewsServer.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) 
				| AnchorStyles.Right)));
			this.lblNewsServer.Location = new System.Drawing.Point(16, 176);
			this.lblNewsServer.Name = "lblNewsServer";
			this.lblNewsServer.Size = new System.Drawing.Size(224, 200);
			this.lblNewsServer.TabIndex = 8;
			// 
			// button4
			// 
			this.button4.Location = new System.Drawing.Point(16, 400);
			this.button4.Name = "button4";
			this.button4.Size = new System.Drawing.Size(160, 23);
			this.button4.TabIndex = 9;
			this.button4.Text = "Open Progress";
			this.button4.Click += new System.EventHandler(this.button4_Click);
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(184, 400);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(240, 48);
			this.label2.TabIndex = 10;
			this.label2.Text = "If the progress doesn\'t open, you may have popup blockers";
			// 
			// ProxyTest
			// 
			this.Controls.Add(this.label2);
			this.Controls.Add(this.button4);
			this.Controls.Add(this.lblNewsServer);
			this.Controls.Add(this.button3);
			this.Controls.Add(this.lblBrowseContent);
			this.Controls.Add(this.button2);
			this.Controls.Add(this.txtURL);
			this.Controls.Add(this.lblProxyType);
			this.Controls.Add(this.lblProxy);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.button1);
			this.Name = "ProxyTest";
			this.Size = new System.Drawing.Size(736, 512);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// The type label is set first, so if reading the name or port throws, the type stays shown
		/// while the proxy label keeps its old text.
		/// </summary>
		private void button1_Click(object sender, System.EventArgs e)
		{
			try
			{
				this.lblProxyType.Text	= Proxy.SettingType.ToString();
				this.lblProxy.Text		= Proxy.Name + ":" + Proxy.Port;
			}
			catch ( Exception ex )
			{
                // MessageBox.Show is modal, so logging happens only after the user dismisses the
                // message.
                System.Windows.Forms.MessageBox.Show(Ixnetra.News.ExceptionsManager.Parser.ParseException(ex));
                Ixnetra.News.ExceptionsManager.Manager.LogException(ex);
			}
		}

		private void button2_Click(object sender, System.EventArgs e)
		{
			try
			{
				WebRequest req		= WebRequest.Create(this.txtURL.Text);
				// Routing the request through the detected proxy makes the result show whether
				// that proxy lets traffic through.
				req.Proxy			= Proxy.WebProxy;
				WebResponse resp	= req.GetResponse();
				// A single Read into this buffer puts at most the first 2048 bytes of the body on
				// the label, and any bytes it does not fill stay zero.
				byte[] b			= new Byte[2048];
				
				resp.GetResponseStream().Read(b, 0, 2048);
				// ASCII decoding turns each byte above 127 into '?', so non-ASCII page text shows
				// as question marks.
				System.Text.ASCIIEncoding enc				= new System.Text.ASCIIEncoding();
				this.lblBrowseContent.Text					= enc.GetString(b);

				resp.Close();
			}
			catch ( Exception ex )
			{
                System.Windows.Forms.MessageBox.Show(Ixnetra.News.ExceptionsManager.Parser.ParseException(ex));
                Ixnetra.News.ExceptionsManager.Manager.LogException(ex);
			}

		}

		private void button3_Click(object sender, System.EventArgs e)
		{
			try
			{
				// The test service address is set before the remote call, and the returned version
				// is cast to string, so a non-string result throws into the catch below.
				AppSettings.SetHttpServer("http://newsserver.example/testing/4.3/Service");
				this.lblNewsServer.Text	= (string) Rules.Call("Deployment.GetVersion", new object[0]);
			}
			catch ( Exception ex )
			{
                System.Windows.Forms.MessageBox.Show(Ixnetra.News.ExceptionsManager.Parser.ParseException(ex));
                Ixnetra.News.ExceptionsManager.Manager.LogException(ex);
			}
		}

		/// <summary>
		/// Refresh and DoEvents make the empty form paint and handle pending messages at once, so
		/// the user can see whether a new window appears.
		/// </summary>
		private void button4_Click(object sender, System.EventArgs e)
		{
			Form frm	= new Form();
			frm.Show();
			frm.Refresh();
			Application.DoEvents();
		}
	}
}
