/*
 * Wraps a page-setup form that fills the whole panel, and forwards enable, disable and reload
 * calls to it unchanged. On load, the panel hands its Application to the form. This replaces the
 * null that InitializeComponent assigns, so the form has no application until the panel has
 * loaded.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Ixnetra.Remoter.Client;
using Ixnetra.News.Client;
using Ixnetra.UI.Controls;
using Ixnetra.News.Editor;
using Ixnetra.News.ExceptionsManager;
using Ixnetra.News.Resources;
using Ixnetra.News.Scripting;

namespace Ixnetra.News.Editor
{
    public class panPrinting : panBase
    {
        internal frmPageSetup frmPageSetup1;
        internal void Enable(RestrictionsEnum restriction)
        {
            frmPageSetup1.Enable(restriction);
        }

        internal void Disable(RestrictionsEnum restriction)
        {
            frmPageSetup1.Disable(restriction);
        }

        public void Reload()
        {
            frmPageSetup1.Reload();
        }

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        public panPrinting()
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }

            base.Dispose(disposing);
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            // frmPageSetup1 already exists here, because the constructor built it. Enable, Disable
            // and Reload can reach the form before this point, while its Application is still
            // null.
            frmPageSetup1.Application = this.Application;
        }

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.frmPageSetup1 = new global::Ixnetra.News.Editor.frmPageSetup();
            base.SuspendLayout();
            this.frmPageSetup1.Application = null;
            this.frmPageSetup1.BackColor = System.Drawing.Color.White;
            this.frmPageSetup1.Dock = global::System.Windows.Forms.DockStyle.Fill;
            this.frmPageSetup1.Font = new global::System.Drawing.Font("Tahoma", 8f);
            this.frmPageSetup1.Location = new global::System.Drawing.Point(0, 0);
            this.frmPageSetup1.Name = "frmPageSetup1";
            this.frmPageSetup1.Size = new global::System.Drawing.Size(408, 288);
            this.frmPageSetup1.TabIndex = 0;
            base.Controls.Add(this.frmPageSetup1);
            base.Name = "panPrinting";
            base.Size = new global::System.Drawing.Size(408, 288);
            base.ResumeLayout(false);
        }
        #endregion
    }
}
