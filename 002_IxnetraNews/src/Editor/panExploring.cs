/*
 * Fills the panel with a CubeTree and passes cube lookups and tree precalculation straight to it.
 * When the tree requests a view of a cube, the handler inserts a pivot view through the
 * application's pivot command. It also passes whether Shift was held at that moment.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;



namespace Ixnetra.News.Editor
{
    public class panExploring : Ixnetra.News.Editor.panBase
    {
        /// <summary>
        /// Built in the constructor, so FindCube and PreCalculateTree can use it any time after
        /// construction.
        /// </summary>
        internal Ixnetra.News.UI.CubeTree cubeTreeView;

        public Ixnetra.News.Entities.OlapCube FindCube(string servername, string catalog, string cube)
        {
            return this.cubeTreeView.FindCube(servername, catalog, cube);
        }

        private System.ComponentModel.Container components = null;

        public panExploring()
        {
            // Cet appel est requis par le Concepteur Windows.Forms.
            InitializeComponent();

            // Added after InitializeComponent and docked to fill the whole panel.
            cubeTreeView = new Ixnetra.News.UI.CubeTree();
            this.Controls.Add(cubeTreeView);
            this.cubeTreeView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.cubeTreeView.ViewRequested += new Ixnetra.News.UI.CubeTree.CubeHandler(cubeTreeView_ViewRequested);
        }

        public void PreCalculateTree()
        {
            this.cubeTreeView.PreCalculateTree();
        }

        /// <summary>
        /// Nettoyage des ressources utilisées.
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

        #region Code généré par le Concepteur de composants
        /// <summary>
        /// Méthode requise pour la prise en charge du concepteur - ne modifiez pas
        /// le contenu de cette méthode avec l'éditeur de code.
        /// </summary>
        private void InitializeComponent()
        {
            this.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
            this.Name = "panExploring";
            this.Size = new System.Drawing.Size(396, 320);

        }
        #endregion

        private void cubeTreeView_ViewRequested(Ixnetra.News.Entities.OlapCube cube)
        {
            // ModifierKeys is read when the event fires, and the comparison is true only when
            // Shift alone is held; Shift+Ctrl, for example, gives false.
            this.Application.cmdPivot.InsertView(cube, (System.Windows.Forms.Control.ModifierKeys == Keys.Shift));
        }
    }
}
