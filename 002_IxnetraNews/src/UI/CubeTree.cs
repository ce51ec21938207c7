/*
 * Lists the OLAP cubes reported by the server-side rule "OlapServers.GetServers" in a tree: a root
 * node, then one node per server, per catalog, per cube. Only cube nodes carry their OlapCube in
 * Tag. A mouse click or Enter/Space sets _clickFired, and the AfterSelect that follows raises
 * ViewRequested for the chosen cube. The selection is then cleared so the same cube can be
 * requested again. The tree fills on Load if it is empty, and Update refills it and also empties
 * the server and local cube caches.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Ixnetra.News.Windows.Forms;
using System.Resources;
using Ixnetra.News.Resources;
using Ixnetra.News.Server;
using Ixnetra.News.ExceptionsManager;

namespace Ixnetra.News.UI
{
	/// <summary>
	/// Summary description for CubeTree.
	/// </summary>
	public class CubeTree : System.Windows.Forms.UserControl
	{
		#region Form Code
		private System.Windows.Forms.TreeView treeView1;
		private System.Windows.Forms.ImageList imageList1;
		public System.Windows.Forms.PictureBox treeCover;
		private Ixnetra.News.Windows.Forms.nTabControl nTabControl1;
		private System.Windows.Forms.TabPage tabPage1;
		private Ixnetra.News.Windows.Forms.nPanelBordered panPanelInferior;
		private nButton btnApply;
		private nButton CMD_ACTUALIZAR;
		private System.ComponentModel.IContainer components;

		public delegate void CubeHandler(Entities.OlapCube cube);
		public event CubeHandler ViewRequested = null;

		/// <summary>
		/// Set by a tree click or by Enter/Space, and read and reset by treeView1_AfterSelect; no
		/// other selection opens a cube.
		/// </summary>
		private bool _clickFired = false;
		/// <summary>What made the selection, from BeforeSelect: Mono raises AfterSelect with Unknown whatever made it.</summary>
		private TreeViewAction _selectAction = TreeViewAction.Unknown;
		#endregion
		
		public CubeTree()
		{
			
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			
			treeView1.ExpandAll();
			Tx.ReplaceTags(CMD_ACTUALIZAR);
			
			tabPage1.Text = Tx.Get("LBL_CUBES");
			nTabControl1.RefreshTabPageHeaders();
			Load+= new EventHandler(CubeTree_Load);
			
		}

		#region Find Cube

		/// <summary>
		/// Returns null when the tree has no nodes; otherwise searches everything under the root
		/// node.
		/// </summary>
		public Entities.OlapCube FindCube(string servername, string catalog, string cube)
		{
			if(treeView1.Nodes.Count == 0 && treeView1.Nodes.Count == 0) 
			{
				return null;
			}
				
			return FindCubeInLeafs(treeView1.Nodes[0], servername, catalog, cube);
		}

		/// <summary>
		/// Depth-first search of the children of Node, comparing server name, catalog and cube name
		/// case-insensitively through ToLower. Node itself is not tested, and the first match in
		/// tree order wins.
		/// </summary>
		private Entities.OlapCube FindCubeInLeafs(TreeNode Node, string servername, string catalog, string cube)
		{
			foreach(TreeNode n in Node.Nodes) 
			{
				
				if (n.Tag != null && n.Tag is Entities.OlapCube) 
				{
					Entities.OlapCube c = (Entities.OlapCube) n.Tag;

					if(c.Server.Name.ToLower() == servername.ToLower() && c.Catalog.ToLower()== catalog.ToLower() && c.CubeName.ToLower() == cube.ToLower()) 
					{
						return c;
					}
				}

				// Each child's subtree is searched before moving on to the next sibling.
				Entities.OlapCube result = FindCubeInLeafs(n, servername, catalog, cube);
				
				if (result != null) 
				{
					return result;
				}
			}
			return null;
		}

		#endregion
		
		#region Especials
		public void PreCalculateTree() 
		{
			Reload();
		}
		#endregion
		
		#region Components
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#endregion
		
		#region Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(CubeTree));
			this.treeView1 = new System.Windows.Forms.TreeView();
			this.imageList1 = new System.Windows.Forms.ImageList(this.components);
			this.treeCover = new System.Windows.Forms.PictureBox();
			this.tabPage1 = new System.Windows.Forms.TabPage();
			this.nTabControl1 = new Ixnetra.News.Windows.Forms.nTabControl();
			this.panPanelInferior = new Ixnetra.News.Windows.Forms.nPanelBordered();
			this.CMD_ACTUALIZAR = new Ixnetra.News.Windows.Forms.nButton();
			this.btnApply = new Ixnetra.News.Windows.Forms.nButton();
			this.nTabControl1.SuspendLayout();
			this.tabPage1.SuspendLayout();
			this.panPanelInferior.SuspendLayout();
			this.SuspendLayout();
			// 
			// treeView1
			// 
			this.treeView1.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			this.treeView1.BackColor = System.Drawing.Color.White;
			this.treeView1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.treeView1.Cursor = System.Windows.Forms.Cursors.Hand;
			this.treeView1.HotTracking = true;
			this.treeView1.ImageList = this.imageList1;
			this.treeView1.Location = new System.Drawing.Point(4, 4);
			this.treeView1.Name = "treeView1";
			this.treeView1.ShowLines = false;
			this.treeView1.ShowPlusMinus = false;
			this.treeView1.Size = new System.Drawing.Size(344, 193);
			this.treeView1.TabIndex = 0;
			this.treeView1.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.treeView1_KeyPress);
			this.treeView1.MouseUp += new System.Windows.Forms.MouseEventHandler(this.treeView1_MouseUp);
			this.treeView1.BeforeSelect += new System.Windows.Forms.TreeViewCancelEventHandler(this.treeView1_BeforeSelect);
			this.treeView1.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeView1_AfterSelect);
			this.treeView1.Click += new System.EventHandler(this.treeView1_Click);
			// 
			// imageList1
			// 
			this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
			this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
			this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// treeCover
			// 
			this.treeCover.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			this.treeCover.Location = new System.Drawing.Point(4, 4);
			this.treeCover.Name = "treeCover";
			this.treeCover.Size = new System.Drawing.Size(344, 196);
			this.treeCover.TabIndex = 1;
			this.treeCover.TabStop = false;
			this.treeCover.Visible = false;
			// 
			// tabPage1
			// 
			this.tabPage1.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.tabPage1.Controls.Add(this.treeCover);
			this.tabPage1.Controls.Add(this.treeView1);
			this.tabPage1.DockPadding.All = 4;
			this.tabPage1.Location = new System.Drawing.Point(4, 25);
			this.tabPage1.Name = "tabPage1";
			this.tabPage1.Size = new System.Drawing.Size(352, 201);
			this.tabPage1.TabIndex = 0;
			this.tabPage1.Text = "LBL_CUBOS";
			// 
			// nTabControl1
			// 
			this.nTabControl1.Appearance = System.Windows.Forms.TabAppearance.FlatButtons;
			this.nTabControl1.Controls.Add(this.tabPage1);
			this.nTabControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.nTabControl1.Location = new System.Drawing.Point(0, 0);
			this.nTabControl1.Name = "nTabControl1";
			this.nTabControl1.SelectedIndex = 0;
			this.nTabControl1.Size = new System.Drawing.Size(360, 230);
			this.nTabControl1.TabIndex = 2;
			// 
			// panPanelInferior
			// 
			this.panPanelInferior.BackColor = System.Drawing.Color.White;
			this.panPanelInferior.BottomBorder = false;
			this.panPanelInferior.BottomBorderColor = System.Drawing.Color.Empty;
			this.panPanelInferior.Controls.Add(this.CMD_ACTUALIZAR);
			this.panPanelInferior.Controls.Add(this.btnApply);
			this.panPanelInferior.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.panPanelInferior.DockPadding.Top = 3;
			this.panPanelInferior.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.panPanelInferior.LeftBorder = true;
			this.panPanelInferior.LeftBorderColor = System.Drawing.Color.Silver;
			this.panPanelInferior.Location = new System.Drawing.Point(0, 230);
			this.panPanelInferior.Name = "panPanelInferior";
			this.panPanelInferior.RightBorder = false;
			this.panPanelInferior.RightBorderColor = System.Drawing.Color.Empty;
			this.panPanelInferior.Size = new System.Drawing.Size(360, 34);
			this.panPanelInferior.TabIndex = 8;
			this.panPanelInferior.TopBorder = false;
			this.panPanelInferior.TopBorderColor = System.Drawing.Color.Empty;
			// 
			// CMD_ACTUALIZAR
			// 
			this.CMD_ACTUALIZAR.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.CMD_ACTUALIZAR.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.CMD_ACTUALIZAR.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.CMD_ACTUALIZAR.Location = new System.Drawing.Point(280, 7);
			this.CMD_ACTUALIZAR.Name = "CMD_ACTUALIZAR";
			this.CMD_ACTUALIZAR.Size = new System.Drawing.Size(72, 21);
			this.CMD_ACTUALIZAR.TabIndex = 12;
			this.CMD_ACTUALIZAR.Text = "CMD_ACTUALIZAR";
			this.CMD_ACTUALIZAR.Click += new System.EventHandler(this.button1_Click);
			// 
			// btnApply
			// 
			this.btnApply.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.btnApply.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(246)), ((System.Byte)(246)), ((System.Byte)(246)));
			this.btnApply.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.btnApply.Location = new System.Drawing.Point(412, 6);
			this.btnApply.Name = "btnApply";
			this.btnApply.Size = new System.Drawing.Size(72, 21);
			this.btnApply.TabIndex = 11;
			this.btnApply.Text = "CMD_APPLY";
			// 
			// CubeTree
			// 
			this.BackColor = System.Drawing.Color.White;
			this.Controls.Add(this.nTabControl1);
			this.Controls.Add(this.panPanelInferior);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.Name = "CubeTree";
			this.Size = new System.Drawing.Size(360, 264);
			this.nTabControl1.ResumeLayout(false);
			this.tabPage1.ResumeLayout(false);
			this.panPanelInferior.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		#region Reload

		private void button2_Click(object sender, System.EventArgs e)
		{
			Reload();
		}
		#endregion
		#region Actions
		/// <summary>
		/// Does nothing in the designer, where there is no server to call. Errors are shown through
		/// ErrorBox rather than thrown.
		/// </summary>
		private void Reload()
		{
			if(DesignMode) 
			{
				return;
			}

			try 
			{

				GenerateCubeTree(ref treeView1);
				// Selecting the root goes through BeforeSelect/AfterSelect as a non-keyboard
				// action, so unless a click is pending AfterSelect clears the selection again.
				treeView1.SelectedNode = treeView1.Nodes[0];
			} 
			catch (Exception ex) 
			{
				ErrorBox.Show(ex); 
			}

		}
		#endregion
		#region Cube Tree needed functions
		/// <summary>
		/// Collects every cube under the root in tree order. It needs the tree to have been filled,
		/// because it reads Nodes[0] directly.
		/// </summary>
		public ArrayList GetCubeList() 
		{
			ArrayList l = new ArrayList();

			RecurseNodes(treeView1.Nodes[0], l);
			return l;
		}

		private void RecurseNodes(TreeNode node, ArrayList ret) 
		{
			if(node.Tag != null && node.Tag is Entities.OlapCube) 
			{
				ret.Add(node.Tag);
			}

			if(node.Nodes.Count != 0) 
			{
				for(int i =0; i < node.Nodes.Count; i++) 
				{
					RecurseNodes(node.Nodes[i], ret);
				}
			}
		}

		/// <summary>
		/// Rebuilds the tree from scratch. Server nodes use image 0, catalog nodes image 1, and
		/// cubes image 2, which is also the selected image for catalogs and cubes.
		/// </summary>
		public static void GenerateCubeTree(ref TreeView tree) 
		{
			try 
			{

				tree.Nodes.Clear();
                tree.Nodes.Add(Tx.Get("LBL_CUBES_ROOT"));
				#region old		
									
				Entities.OlapServer[] servers = (Entities.OlapServer[]) Remoter.Rules.Call("OlapServers.GetServers");
				
				foreach(Entities.OlapServer s in servers) 
				{
					TreeNode ServerNode = new TreeNode(s.Name);
					ServerNode.ImageIndex = 0;
					tree.Nodes[0].Nodes.Add(ServerNode);

					string lastCatalog = "";

					TreeNode CatalogNode = null;

					foreach(Entities.OlapCube c in s.Cubes) 
					{
						// A new catalog node is started only when a cube's catalog differs from
						// the previous cube's, so cubes must arrive grouped by catalog. For
						// example, catalogs A, B, A give three catalog nodes, with two separate
						// nodes named A.
						if(lastCatalog != c.Catalog) 
						{
							CatalogNode  = new TreeNode(c.Catalog);
							CatalogNode.ImageIndex = 1;
							CatalogNode.SelectedImageIndex = 2;
							ServerNode.Nodes.Add(CatalogNode);
						}

						TreeNode cubeNode = new TreeNode(c.CubeName);
						cubeNode.ImageIndex = 2;
						cubeNode.SelectedImageIndex = 2;
						cubeNode.Tag = c;
						CatalogNode.Nodes.Add(cubeNode);
						cubeNode.EnsureVisible();
						lastCatalog = c.Catalog;
					}					
			
				}				
				#endregion 
			} 
			catch(Exception) 
			{
				throw;
			}
		}
		

		#endregion
		
		/// <summary>
		/// Tree filling is deferred to Load and skipped if the tree already has nodes. The
		/// constructor's ExpandAll runs before any nodes exist, so the tree is expanded here once
		/// it is filled.
		/// </summary>
		private void CubeTree_Load(object sender, System.EventArgs e)
		{
			if(treeView1.Nodes.Count == 0) 
			{
				Reload();
			}
			treeView1.ExpandAll();
		}

		private void treeView1_DoubleClick(object sender, System.EventArgs e)
		{
			
		}

		private void treeView1_BeforeSelect(object sender, TreeViewCancelEventArgs e)
		{
			_selectAction = e.Action;
		}

		/// <summary>
		/// A selection without a pending click or key opens nothing; it is dropped unless it was made
		/// with the arrow keys, so Enter or Space can still open it. The finally block always clears
		/// both the flag and the selection, so picking the same cube again still changes the
		/// selection.
		/// </summary>
		private void treeView1_AfterSelect(object sender, TreeViewEventArgs e)
		{
			//Using to avoid keyboard triggering

			if(!_clickFired) 
			{
				if(_selectAction != TreeViewAction.ByKeyboard) 
				{
					treeView1.SelectedNode = null;
				}
				return;
			}

			try 
			{
				// Root, server and catalog nodes have no Tag, so selecting them raises nothing.
				if(ViewRequested != null && treeView1.SelectedNode != null && treeView1.SelectedNode.Tag != null) 
				{
					ViewRequested(((Entities.OlapCube )treeView1.SelectedNode.Tag));
				}
			} 
			catch (Exception) 
			{
				throw; 
			}
			finally 
			{
				_clickFired = false;
				treeView1.SelectedNode = null;
			}
		}

		
		/// <summary>
		/// Rebuilds the tree first, then clears the cube cache on the server and the local
		/// CubeCache.
		/// </summary>
		public void Update() 
		{
			Reload();
			Remoter.Rules.Call("OlapCubes.ClearCubeCache");
			CubeCache.Clear();
		}

		private void button1_Click(object sender, System.EventArgs e)
		{
			Update();
		}

		private void treeView1_Click(object sender, System.EventArgs e)
		{
			
			// Clearing the selection first makes the coming selection of the clicked node a real
			// change, so AfterSelect fires even for the node already selected.
			treeView1.SelectedNode = null;
			_clickFired = true;
		}

		private void treeView1_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			
		}

		private void treeView1_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			// Space or Enter (character 13) re-opens the selected node. The node is deselected and
			// then selected again with the flag set, so AfterSelect runs and raises ViewRequested.
			if(e.KeyChar == ' ' || e.KeyChar == 13) 
			{
				if(treeView1.SelectedNode != null) 
				{
					TreeNode t= treeView1.SelectedNode;
					treeView1.SelectedNode = null;
					_clickFired = true;
					treeView1.SelectedNode = t;
				}
			}
		}
	}
}
