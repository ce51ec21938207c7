/*
 * Serves as the admin start page: each load first makes sure the back end has a default OLAP
 * provider and a root report folder, creating them from web.config settings when absent, then
 * shows license text in lblLicenseInfo. A provider is seeded only when the provider list is null
 * or empty, and a folder only when "/" has no folders. Three Populate methods fill the license,
 * servers-and-cubes and general blocks with localized titles, text and links.
 */
namespace Ixnetra.News.Admin {
    using System;
    using System.Configuration;
    using System.Security;
    using System.Web;
    using System.Web.Security;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;
    using System.Web.UI.WebControls.WebParts;
    using System.Resources;
    using System.Web.Configuration;
    using Ixnetra.News.Admin.Controls;
    using Ixnetra.News.Entities;
    using Ixnetra.News.Resources;
    using Ixnetra.News.Server.Complus;
    
    
    public class _Default : Ixnetra.News.Admin.BasePage {
        
        protected System.Web.UI.WebControls.Table Table2;
        
        protected Label Label1;
        
        protected Label lblLicenseInfo;
        
        protected System.Web.UI.WebControls.Table Table3;
        
        protected HyperLink HyperLink1;
        
        protected System.Web.UI.WebControls.Table Table1;
        
        protected Titles tltMain;
        
        protected Ixnetra.News.Admin.Controls.Block blkLicense = new Ixnetra.News.Admin.Controls.Block();
        
        protected Ixnetra.News.Admin.Controls.Block blkServersAndCubes = new Ixnetra.News.Admin.Controls.Block();
        
        protected Ixnetra.News.Admin.Controls.Block blkGeneral = new Ixnetra.News.Admin.Controls.Block();
        
        /// <summary>
        /// Set in Page_Load and read by PopulateLicensesBlock, so that method needs Page_Load to
        /// have run first.
        /// </summary>
        private License license;
        
        /// <summary>
        /// Initialize runs before the license text so the provider and root folder exist before
        /// anything else on the page is shown.
        /// </summary>
        private void Page_Load(object sender, System.EventArgs e) {
            Initialize();
            license = new License();
            // Trial text fills %1 with the license count and %2 with the expiry date; full text
            // fills only %1.
            if (license.IsTrial) {
                lblLicenseInfo.Text = Ixnetra.News.Resources.Tx.Get("LBL_LICENSES_INFO_TRIAL").Replace("%1", license.GetLicenseQuantity()).Replace("%2", license.GetExpirationDate());
            }
            else {
                lblLicenseInfo.Text = Ixnetra.News.Resources.Tx.Get("LBL_LICENSES_INFO_FULL").Replace("%1", license.GetLicenseQuantity());
            }
        }
        
        /// <summary>
        /// Seeds missing back-end data: a default provider from web.config, then a root folder
        /// under "/".
        /// </summary>
        private void Initialize() {
            OlapProvider[] providers = ((OlapProvider[])(Calls.Call("OlapProviders.GetProviders")));
            if (((providers == null) 
                        || (providers.Length == 0))) {
                OlapProvider defProvider = new OlapProvider();
                // Indices 0 to 4 match the order GetDefaultProviderFromConfig builds: name,
                // description, type, query generator type, connection template.
                string[] config = this.GetDefaultProviderFromConfig();
                defProvider.Name = config[0];
                defProvider.Description = config[1];
                defProvider.Type = config[2];
                defProvider.QueryGenType = config[3];
                defProvider.ConnectionTemplate = config[4];
                Calls.Call("OlapProviders.AddProvider", defProvider);
            }
            // Only a missing or empty folder list under "/" triggers creating the default folder.
            Folder[] folders = ((Folder[])(Calls.Call("SystemReportStorage.GetFolders", "/")));
            if (((folders == null) 
                        || (folders.Length == 0))) {
                Folder defFolder = new Folder();
                string rfName = "Root";
                // The folder name is "Root" unless the DefaultRootFolder setting is present.
                if ((ConfigurationSettings.AppSettings["DefaultRootFolder"] != null)) {
                    rfName = ConfigurationSettings.AppSettings["DefaultRootFolder"];
                }
                // The name is passed through Tx.Get as a resource key, so the saved folder name is
                // the translated text.
                rfName = Tx.Get(rfName);
                defFolder.Name = rfName;
                // The new folder's parent is the id of the folder at "/".
                defFolder.Parent = ((Folder)(Calls.Call("SystemReportStorage.GetFolder", "/"))).id;
                Calls.Call("SystemReportStorage.SaveFolder", defFolder);
            }
        }
        
        /// <summary>
        /// Reads the five default-provider settings and throws when any of them is null, so
        /// Initialize never builds a provider with a missing field.
        /// </summary>
        private string[] GetDefaultProviderFromConfig() {
            string[] config = new string[] {
                    ConfigurationSettings.AppSettings["DefaultProviderName"],
                    ConfigurationSettings.AppSettings["DefaultProviderDescription"],
                    ConfigurationSettings.AppSettings["DefaultProviderType"],
                    ConfigurationSettings.AppSettings["DefaultProviderQueryGenType"],
                    ConfigurationSettings.AppSettings["DefaultProviderConnectionTemplate"]};
            int i = 0;
            for (; (i < config.Length); i = (i + 1)) {
                if ((config[i] == null)) {
                    throw new Exception("NEWS: Default Provider information missing form web.config file");
                }
            }
            return config;
        }
        
        /// <summary>
        /// Fills blkLicense with a bold heading and the same trial or full license text as
        /// Page_Load; the license field must already be set.
        /// </summary>
        private void PopulateLicensesBlock() {
            blkLicense.Title = Ixnetra.News.Resources.Tx.Get("LBL_LICENSE_AND_CONNECTIONS");
            blkLicense.Subtitle = Ixnetra.News.Resources.Tx.Get("LBL_LICENSE_AND_CONNECTIONS_SUBTITLE");
            Label lblLicenses = new Label();
            lblLicenses.Text = Ixnetra.News.Resources.Tx.Get("LBL_LICENSES");
            lblLicenses.Style.Add("font-weight", "bold");
            blkLicense.ContentControls.Add(lblLicenses);
            bool tr = license.IsTrial;
            lblLicenses = new Label();
            if (tr) {
                lblLicenses.Text = Ixnetra.News.Resources.Tx.Get("LBL_LICENSES_INFO_TRIAL").Replace("%1", license.GetLicenseQuantity()).Replace("%2", license.GetExpirationDate());
            }
            else {
                lblLicenses.Text = Ixnetra.News.Resources.Tx.Get("LBL_LICENSES_INFO_FULL").Replace("%1", license.GetLicenseQuantity());
            }
            blkLicense.ContentControls.Add(lblLicenses);
        }
        
        /// <summary>
        /// Fills blkServersAndCubes with links to server management (Mode=S) and to
        /// Cubes_Edit.aspx.
        /// </summary>
        private void PopulateServersBlock() {
            blkServersAndCubes.Title = Ixnetra.News.Resources.Tx.Get("LBL_SERVERS_AND_CUBES");
            blkServersAndCubes.Subtitle = Ixnetra.News.Resources.Tx.Get("LBL_SERVERS_AND_CUBES_SUBTITLE");
            HyperLink lblServers = new HyperLink();
            lblServers.Text = Ixnetra.News.Resources.Tx.Get("LBL_MANAGE_SERVERS");
            lblServers.NavigateUrl = "Servers.aspx?Mode=S";
            blkServersAndCubes.ContentControls.Add(lblServers);
            lblServers = new HyperLink();
            lblServers.Text = Ixnetra.News.Resources.Tx.Get("LBL_MANAGE_CUBES");
            lblServers.NavigateUrl = "Cubes_Edit.aspx";
            blkServersAndCubes.ContentControls.Add(lblServers);
        }
        
        /// <summary>
        /// Shows the storage location returned by the remote server, substituted for %1 in the
        /// localized text.
        /// </summary>
        private void PopulateGeneralBlock() {
            blkGeneral.Title = Ixnetra.News.Resources.Tx.Get("LBL_GENERAL_INFORMATION");
            blkGeneral.Subtitle = Ixnetra.News.Resources.Tx.Get("LBL_GENERAL_INFORMATION_SUBTITLE");
            Label lblAdministration = new Label();
            lblAdministration.CssClass = "texto";
            lblAdministration.Text = Ixnetra.News.Resources.Tx.Get("LBL_STORAGE_LOCATION").Replace("%1", Ixnetra.News.RemoteServer.Common.GetStorageLocation());
            blkGeneral.ContentControls.Add(lblAdministration);
        }
        
        #region Web Form Designer generated code
        /// <summary>
        /// InitializeComponent registers Page_Load before base.OnInit runs.
        /// </summary>
        override protected void OnInit(System.EventArgs e) {
            
            this.InitializeComponent();
            base.OnInit(e);
        }
        
        private void InitializeComponent() {
            this.Load += new System.EventHandler(this.Page_Load);

        }
        #endregion
    }
}
