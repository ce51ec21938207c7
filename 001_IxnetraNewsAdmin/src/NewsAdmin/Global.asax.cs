/*
 * Application class for the admin site; every application and session event handler is empty, so
 * it adds no behavior beyond creating its component container.
 */
namespace NewsAdmin {
    using System;
    using System.ComponentModel;
    using System.Web;
    using System.Web.SessionState;
    
    
    public class Global : System.Web.HttpApplication {
        
        private System.ComponentModel.IContainer components = null;
        
        public Global() {
            // The constructor creates the components container before any event runs.
            this.InitializeComponent();
        }
        
        protected void Application_Start(object sender, EventArgs e) {
        }
        
        protected void Session_Start(object sender, EventArgs e) {
        }
        
        protected void Application_BeginRequest(object sender, EventArgs e) {
        }
        
        protected void Application_EndRequest(object sender, EventArgs e) {
        }
        
        protected void Application_AuthenticateRequest(object sender, EventArgs e) {
        }
        
        protected void Application_Error(object sender, EventArgs e) {
        }
        
        protected void Session_End(object sender, EventArgs e) {
        }
        
        protected void Application_End(object sender, EventArgs e) {
        }
        
        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
        }
    }
}
