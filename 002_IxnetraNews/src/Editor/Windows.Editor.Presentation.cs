using System.Drawing;
using System.Windows.Forms;
using Ixnetra.News.Entities;
using Ixnetra.Remoter.Client;
using Ixnetra.News.Client;
using Ixnetra.News.UI.Controls;
using Ixnetra.UI.Controls;
using Ixnetra.News.ExceptionsManager;
using Ixnetra.News.Editor;
using Ixnetra.News.Resources;

namespace Ixnetra.News.Editor
{
    /// <summary>
    /// Hosts a single frmPresentacion that fills the whole panel.
    /// </summary>
    public class panPresentacion : panBase
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;
        private frmPresentacion frmPresentacion1;

        /// <summary>
        /// The child form is built and docked in InitializeComponent, so the panel needs no further
        /// setup.
        /// </summary>
        public panPresentacion()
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
                // components stays null unless a designer-managed component is added, so the check
                // is required.
                if (components != null)
                {
                    components.Dispose();
                }
            }

            // Runs last so that the child controls are disposed after this panel's own resources.
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.frmPresentacion1 = new global::Ixnetra.News.Editor.frmPresentacion();
            this.SuspendLayout();
            // 
            // frmPresentacion1
            // 
            this.frmPresentacion1.BackColor = System.Drawing.Color.White;
            this.frmPresentacion1.Dock = global::System.Windows.Forms.DockStyle.Fill;
            this.frmPresentacion1.Font = new global::System.Drawing.Font("Tahoma", 8F);
            this.frmPresentacion1.Location = new global::System.Drawing.Point(0, 0);
            this.frmPresentacion1.Name = "frmPresentacion1";
            this.frmPresentacion1.Size = new global::System.Drawing.Size(408, 348);
            this.frmPresentacion1.TabIndex = 0;
            // 
            // panPresentacion
            // 
            this.Controls.Add(this.frmPresentacion1);
            this.Name = "panPresentacion";
            this.Size = new global::System.Drawing.Size(408, 348);
            this.ResumeLayout(false);

        }
    }

}
