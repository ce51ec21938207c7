/*
 * Runs the license generation page: Page_Load localizes the image, the two labels and the title
 * bar and wires the Generate button. On click the serial number is sent to the back end, which
 * returns an activation number; the page shows it and reveals a row with a link built from that
 * number. Any error is passed to ErrorHandler.
 */
namespace Ixnetra.News.Admin {
    using System;
    using System.Collections.Specialized;
    using System.Web;
    using System.Web.Security;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;
    using System.Web.UI.WebControls.WebParts;
    using Ixnetra.News.Admin.Controls;
    using Ixnetra.News.Entities;
    using Ixnetra.News.Resources;
    
    
    public class License_Generate : Ixnetra.News.Admin.BasePage {
        
        protected System.Web.UI.WebControls.Table Table2;
        
        protected TableRow rowlink;
        
        protected Label Label2;
        
        protected System.Web.UI.WebControls.Table Table3;
        
        protected HyperLink HyperLink1;
        
        protected System.Web.UI.WebControls.Table Table1;
        
        protected Titles tltMain;
        
        protected Label lblInstructions;
        
        protected TextBox txtSerialNumber;
        
        protected Button cmdGenerate;
        
        protected TextBox txtActivationNumber;
        
        protected Image Image1;
        
        protected Label lblSerialNumber;
        
        protected Label lblActivationNumber;
        
        protected HyperLink HyperLink2;
        
        protected HyperLink hActivate;
        
        protected Ixnetra.News.Admin.Controls.Block blkLicense = new Ixnetra.News.Admin.Controls.Block();
        
        protected Ixnetra.News.Admin.Controls.Block blkServersAndCubes = new Ixnetra.News.Admin.Controls.Block();
        
        private void Page_Load(object sender, System.EventArgs e) {
            this.Image1.ImageUrl = ("images/" 
                        + Tx.Get("LBL_IMAGE_GENERATE"));
            // Attached on each load, before postback events run, so the Generate click is raised.
            this.cmdGenerate.Click += new System.EventHandler(this.cmdGenerate_Click);
            // Both labels hold resource keys in markup. Spaces become &nbsp; so they stay on one
            // line.
            this.lblSerialNumber.Text = Tx.Get(this.lblSerialNumber.Text).Replace(" ", "&nbsp;");
            this.lblActivationNumber.Text = Tx.Get(this.lblActivationNumber.Text).Replace(" ", "&nbsp;");
            // Title bar from resource keys to links; the empty link marks this page.
            ListDictionary titleList = new ListDictionary();
            titleList.Add("LBL_HOME", "../Default.aspx");
            titleList.Add("LBL_LICENSE_GENERATE_PAGE_TITLE", "");
            this.tltMain.TitleBar = titleList;
        }
        
        #region Web Form Designer generated code
        override protected void OnInit(System.EventArgs e) {
            
            this.InitializeComponent();
            base.OnInit(e);
        }
        
        /// <summary>
        ///		Required method for Designer support - do not modify
        ///		the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            this.Load += new System.EventHandler(this.Page_Load);
        }
        #endregion
        
        /// <summary>
        /// Asks for an activation number for the entered serial, shows it, builds the activation
        /// link and reveals its row.
        /// </summary>
        private void cmdGenerate_Click(object sender, System.EventArgs e) {
            try {
                // The serial is trimmed and newlines removed, so a serial pasted over several
                // lines is sent as one string.
                this.txtActivationNumber.Text = Calls.Call("SystemOptions.GetActivationNumber", this.txtSerialNumber.Text.Trim().Replace("\n", "")).ToString();
                // The link's markup URL is a resource key whose translation has %1 replaced by the
                // new activation number.
                this.hActivate.NavigateUrl = Tx.Get(this.hActivate.NavigateUrl).Replace("%1", this.txtActivationNumber.Text);
                // The row with the activation link shows only after a number has been produced.
                this.rowlink.Visible = true;
                return;
            }
            catch (System.Exception ex) {
                ErrorHandler.Show(ex, this.Response);
            }
        }
    }
}
