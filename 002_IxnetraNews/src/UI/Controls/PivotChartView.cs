using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Ixnetra.News.PageLayout;
using Ixnetra.News.Charting;

namespace Ixnetra.News.UI.Controls
{
	public class PivotChartView : PivotTableView {
		private Ixnetra.News.Charting.ChartView chartView1;
		private System.Windows.Forms.Splitter splitter1;
		private System.Windows.Forms.Splitter splitter2;
		private System.Windows.Forms.Panel panContenedorGrafico;
		private PictureBox pictureBox1 = new PictureBox();

		private Ixnetra.UI.Controls.LayoutPosition workingTablePosition;
		private Ixnetra.UI.Controls.LayoutPosition workingGraphPosition;
		private Ixnetra.UI.Controls.LayoutPosition workingDrillPosition;

		private bool bUpdating = false;
		Size _previousSize = Size.Empty;
		private System.ComponentModel.Container components = null;

		public PivotChartView() {
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}
		public PivotChartView(BaseControl Control) : base(Control) {
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			// Add any initialization after the InitializeComponent() call
			if (!this.DesignMode) {
				// Set while the constructor builds the first layout, so ReorderControls keeps the
				// stored sizes instead of overwriting them.
				bUpdating = true;
				this.Content.ControlTypeChanged += new PivotChart.ControlTypeChangedDelegate(Content_ControlTypeChanged);
				this.Content.DrillStateChanged += new PivotChart.DrillStateChangedDelegate(Content_DrillStateChanged);
			
				// MouseDown does not bubble to parent controls in Windows Forms, so every nested
				// child gets the handler that marks its panel active.
				foreach (Control c in chartView1.Controls) {
					SetMouseDown(c, ControlType.Chart);
				}
				foreach (Control c in panContenedorTabla.Controls) {
					SetMouseDown(c, ControlType.Table);
				}

				Content_ControlTypeChanged(Content.ShowMethod);
				// Starting point for proportional resizing; without it the first CONTROL_RESIZE is
				// ignored.
				_previousSize = this.Size;
				bUpdating = false;
			}
		}

		#region Propiedades
		public new PivotChart Content {
			get {
				return (PivotChart)this._Content;
			}
		}
		#endregion

		#region Código generado por el Diseaðador de Windows Forms
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing ) {
			if( disposing ) {
				if(components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}
		#endregion
		#region Designer-Generated Code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
			this.chartView1 = new Ixnetra.News.Charting.ChartView();
			this.panContenedorGrafico = new System.Windows.Forms.Panel();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.splitter2 = new System.Windows.Forms.Splitter();
			this.panContenedorGrafico.SuspendLayout();
			this.SuspendLayout();
			// 
			// panContenedorTabla
			// 
			this.panContenedorTabla.Location = new System.Drawing.Point(16, 48);
			this.panContenedorTabla.Name = "panContenedorTabla";
			this.panContenedorTabla.Size = new System.Drawing.Size(208, 200);
			this.panContenedorTabla.MouseDown += new System.Windows.Forms.MouseEventHandler(this.panContenedorTabla_MouseDown);
			// 
			// panFiltros
			// 
			this.panFiltros.Name = "panFiltros";
			this.panFiltros.Size = new System.Drawing.Size(600, 5);
			// 
			// panLinea
			// 
			this.panLinea.Name = "panLinea";
			this.panLinea.Size = new System.Drawing.Size(208, 12);
			// 
			// panContenedorDrill
			// 
			this.panContenedorDrill.Location = new System.Drawing.Point(152, 288);
			this.panContenedorDrill.Name = "panContenedorDrill";
			// 
			// chartView1
			// 
			this.chartView1.Content = null;
			this.chartView1.ContentEvents = null;
			this.chartView1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.chartView1.Location = new System.Drawing.Point(0, 0);
			this.chartView1.Name = "chartView1";
			this.chartView1.Size = new System.Drawing.Size(216, 128);
			this.chartView1.TabIndex = 58;
			this.chartView1.Zoom = 1F;
			this.chartView1.MouseDown += new System.Windows.Forms.MouseEventHandler(this.chartView1_MouseDown);
			// 
			// panContenedorGrafico
			// 
			this.panContenedorGrafico.Controls.Add(this.chartView1);
			this.panContenedorGrafico.Location = new System.Drawing.Point(344, 64);
			this.panContenedorGrafico.Name = "panContenedorGrafico";
			this.panContenedorGrafico.Size = new System.Drawing.Size(216, 128);
			this.panContenedorGrafico.TabIndex = 60;
			// 
			// splitter1
			// 
			this.splitter1.BackColor = System.Drawing.Color.Gray;
			this.splitter1.Location = new System.Drawing.Point(0, 5);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(2, 483);
			this.splitter1.TabIndex = 55;
			this.splitter1.TabStop = false;
			this.splitter1.Visible = false;
			this.splitter1.SplitterMoved += new System.Windows.Forms.SplitterEventHandler(this.splitter1_SplitterMoved);
			// 
			// splitter2
			// 
			this.splitter2.BackColor = System.Drawing.Color.Gray;
			this.splitter2.Location = new System.Drawing.Point(2, 5);
			this.splitter2.Name = "splitter2";
			this.splitter2.Size = new System.Drawing.Size(2, 483);
			this.splitter2.TabIndex = 54;
			this.splitter2.TabStop = false;
			this.splitter2.Visible = false;
			this.splitter2.SplitterMoved += new System.Windows.Forms.SplitterEventHandler(this.splitter1_SplitterMoved);
			// 
			// PivotChartView
			// 
			this.BackColor = System.Drawing.SystemColors.Window;
			this.Controls.Add(this.splitter2);
			this.Controls.Add(this.splitter1);
			this.Controls.Add(this.panContenedorGrafico);
			this.Name = "PivotChartView";
			this.Size = new System.Drawing.Size(600, 488);
			this.Controls.SetChildIndex(this.panFiltros, 0);
			this.Controls.SetChildIndex(this.panContenedorGrafico, 0);
			this.Controls.SetChildIndex(this.splitter1, 0);
			this.Controls.SetChildIndex(this.splitter2, 0);
			this.Controls.SetChildIndex(this.panContenedorDrill, 0);
			this.Controls.SetChildIndex(this.panContenedorTabla, 0);
			this.panContenedorGrafico.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		#region SetMouseDown
		/// <summary>
		/// Attaches the handler for the given panel type to the control and, recursively, to all of
		/// its descendants.
		/// </summary>
		private void SetMouseDown(Control c, ControlType ct) {
			if (ct == ControlType.Chart) {
				c.MouseDown += new System.Windows.Forms.MouseEventHandler(this.chartView1_MouseDown);
			} else if (ct == ControlType.Table) {
				c.MouseDown += new System.Windows.Forms.MouseEventHandler(this.panContenedorTabla_MouseDown);
			}
			if (c.Controls.Count != 0) {
				foreach(Control newC in c.Controls) {
					SetMouseDown(newC, ct);
				}
			}
		}
		#endregion

		#region ShowAppropiate
		/// <summary>
		/// Sets the table width from its stored size and zoom, but never wider than the whole
		/// control.
		/// </summary>
		private void ShowAppropiate() {
			this.panContenedorTabla.Width = (int)(Converter.UnitToPixelX(this.Content.TableWidth) * this.Zoom);
			if (this.panContenedorTabla.Width > Width)
				this.panContenedorTabla.Width = Width;
		}
		#endregion

		#region Eventos
		protected override void PivotTableView_Resize(object sender, System.EventArgs e) {
			// Runs before the base resize handling so that handling sees the clamped table width.
			ShowAppropiate();
			base.PivotTableView_Resize (sender, e);
		}
		protected override void Control_Notify(NotifyEnum Notification) {
			base.Control_Notify (Notification);
			switch (Notification) {
				case NotifyEnum.PAGE_VIEW_CHANGED:
					// Keeps the chart's zoom in step with the page before the panels are resized
					// in pixels.
					this.chartView1.Zoom = this.Zoom;
					this.ResizeAll();
					break;
				case NotifyEnum.CONTROL_RESIZE:
					// The sizes are rescaled before OnResize, so the resize handling works with
					// the proportional sizes.
					MantainContentsAspectRatio();
					this.OnResize(new EventArgs());
					break;
			}
		}
		/// <summary>
		/// Scales every stored size by the ratio of new to previous control size. For example, a
		/// width going from 600 to 900 px turns a TableWidth of 200 into 300. Nothing happens
		/// before a previous size is known, which keeps the first resize from dividing by an empty
		/// size.
		/// </summary>
		private void MantainContentsAspectRatio() {
			if (this.Size != this._previousSize && this._previousSize != Size.Empty) {
				UnitX TableWidth = this.Content.TableWidth * Width / this._previousSize.Width;
				UnitY TableHeight = this.Content.TableHeight* Height / this._previousSize.Height;
				UnitX GraphWidth = this.Content.GraphWidth * Width / this._previousSize.Width;
				UnitY GraphHeight = this.Content.GraphHeight * Height / this._previousSize.Height;
				UnitX DrillWidth = this.Content.DrillWidth * Width / this._previousSize.Width;
				UnitY DrillHeight = this.Content.DrillHeight * Height / this._previousSize.Height;
				SetContentSizes(TableWidth, TableHeight, GraphWidth, GraphHeight, DrillWidth, DrillHeight);
				ResizeAll();

				// Updated only after a real change, so later scalings are measured from the last
				// size applied.
				this._previousSize = this.Size;
			}
		}

		private void LayoutChanged() {
			Content.RefreshDataInChart();
		}
		/// <summary>
		/// Copies the saved positions into the working fields and then moves the visible panels so
		/// none shares a slot with the drill panel or with each other. The saved positions
		/// themselves are not changed here.
		/// </summary>
		private void Content_ControlTypeChanged(ControlType ct) {
			// Chart content is attached on first use only, so an existing assignment is never
			// replaced.
			if (this.chartView1.Content == null)
				this.chartView1.Content = this.Content.chartContent;
			if (this.chartView1.ContentEvents == null)
				this.chartView1.ContentEvents = this.Content.chartContentEvents;
			this.workingDrillPosition			= this.Content.DrillPosition;
			this.workingTablePosition			= this.Content.TablePosition;
			this.workingGraphPosition			= this.Content.GraphPosition;

			switch(ct) {
				case ControlType.Chart:
					// Only the chart is shown, so the table gives up its slot. The graph takes the
					// slot paired with the drill's slot: LeftDown with Center and RightUp with
					// RightDown.
					this.workingTablePosition	= Ixnetra.UI.Controls.LayoutPosition.None;
					if (this.Content.ShowDrill) {
						if (this.workingDrillPosition == Ixnetra.UI.Controls.LayoutPosition.LeftDown && (this.workingGraphPosition == Ixnetra.UI.Controls.LayoutPosition.None || this.workingGraphPosition == Ixnetra.UI.Controls.LayoutPosition.LeftDown))
							this.workingGraphPosition = Ixnetra.UI.Controls.LayoutPosition.Center;
						else if (this.workingDrillPosition == Ixnetra.UI.Controls.LayoutPosition.Center && (this.workingGraphPosition == Ixnetra.UI.Controls.LayoutPosition.None || this.workingGraphPosition == Ixnetra.UI.Controls.LayoutPosition.Center))
							this.workingGraphPosition = Ixnetra.UI.Controls.LayoutPosition.LeftDown;
						else if (this.workingDrillPosition == Ixnetra.UI.Controls.LayoutPosition.RightUp && (this.workingGraphPosition == Ixnetra.UI.Controls.LayoutPosition.None || this.workingGraphPosition == Ixnetra.UI.Controls.LayoutPosition.RightUp))
							this.workingGraphPosition = Ixnetra.UI.Controls.LayoutPosition.RightDown;
						else if ((this.workingDrillPosition == Ixnetra.UI.Controls.LayoutPosition.RightDown) && (this.workingGraphPosition == Ixnetra.UI.Controls.LayoutPosition.None || this.workingGraphPosition == Ixnetra.UI.Controls.LayoutPosition.RightDown))
							this.workingGraphPosition = Ixnetra.UI.Controls.LayoutPosition.RightUp;
					} else {
						this.workingGraphPosition = Ixnetra.UI.Controls.LayoutPosition.Center;
					}
					Content.ActiveControl = ControlType.Chart;
					break;
				case ControlType.Table:
					// Same pairing as the chart case, with the table in place of the graph.
					this.workingGraphPosition	= Ixnetra.UI.Controls.LayoutPosition.None;
					if (this.Content.ShowDrill) {
						if (this.workingDrillPosition == Ixnetra.UI.Controls.LayoutPosition.LeftDown && (this.workingTablePosition == Ixnetra.UI.Controls.LayoutPosition.None || this.workingTablePosition == Ixnetra.UI.Controls.LayoutPosition.LeftDown))
							this.workingTablePosition = Ixnetra.UI.Controls.LayoutPosition.Center;
						else if (this.workingDrillPosition == Ixnetra.UI.Controls.LayoutPosition.Center && (this.workingTablePosition == Ixnetra.UI.Controls.LayoutPosition.None || this.workingTablePosition == Ixnetra.UI.Controls.LayoutPosition.Center))
							this.workingTablePosition = Ixnetra.UI.Controls.LayoutPosition.LeftDown;
						else if (this.workingDrillPosition == Ixnetra.UI.Controls.LayoutPosition.RightUp && (this.workingTablePosition == Ixnetra.UI.Controls.LayoutPosition.None || this.workingTablePosition == Ixnetra.UI.Controls.LayoutPosition.RightUp))
							this.workingTablePosition = Ixnetra.UI.Controls.LayoutPosition.RightDown;
						else if ((this.workingDrillPosition == Ixnetra.UI.Controls.LayoutPosition.RightDown) && (this.workingTablePosition == Ixnetra.UI.Controls.LayoutPosition.None || this.workingTablePosition == Ixnetra.UI.Controls.LayoutPosition.RightDown))
							this.workingTablePosition = Ixnetra.UI.Controls.LayoutPosition.RightUp;
					} else {
						this.workingTablePosition = Ixnetra.UI.Controls.LayoutPosition.Center;
					}
					Content.ActiveControl = ControlType.Table;
					break;
				case ControlType.Both:
					if (this.Content.ShowDrill) {
						if (this.workingDrillPosition == Ixnetra.UI.Controls.LayoutPosition.LeftDown) {
							// Both panels are shown: the table is placed first, then the graph
							// moves if it has no slot, clashes with the table or clashes with the
							// drill.
							if (this.workingTablePosition == Ixnetra.UI.Controls.LayoutPosition.None || this.workingTablePosition == Ixnetra.UI.Controls.LayoutPosition.LeftDown)
								this.workingTablePosition = Ixnetra.UI.Controls.LayoutPosition.RightUp;
							if ((this.workingGraphPosition == Ixnetra.UI.Controls.LayoutPosition.None) || 
								(this.workingTablePosition == this.workingGraphPosition) ||
								(this.workingGraphPosition == Ixnetra.UI.Controls.LayoutPosition.LeftDown))
								this.workingGraphPosition = Ixnetra.UI.Controls.LayoutPosition.RightDown;
						} else if (this.workingDrillPosition == Ixnetra.UI.Controls.LayoutPosition.Center) {
							if (this.workingTablePosition == Ixnetra.UI.Controls.LayoutPosition.None || this.workingTablePosition == Ixnetra.UI.Controls.LayoutPosition.Center)
								this.workingTablePosition = Ixnetra.UI.Controls.LayoutPosition.RightUp;
							if ((this.workingGraphPosition == Ixnetra.UI.Controls.LayoutPosition.None) || 
								(this.workingTablePosition == this.workingGraphPosition) ||
								(this.workingGraphPosition == Ixnetra.UI.Controls.LayoutPosition.Center))
								this.workingGraphPosition = Ixnetra.UI.Controls.LayoutPosition.RightDown;
						} else if (this.workingDrillPosition == Ixnetra.UI.Controls.LayoutPosition.RightUp) {
							if (this.workingTablePosition == Ixnetra.UI.Controls.LayoutPosition.None || this.workingTablePosition == Ixnetra.UI.Controls.LayoutPosition.RightUp)
								this.workingTablePosition = Ixnetra.UI.Controls.LayoutPosition.Center;
							if ((this.workingGraphPosition == Ixnetra.UI.Controls.LayoutPosition.None) || 
								(this.workingTablePosition == this.workingGraphPosition) ||
								(this.workingGraphPosition == Ixnetra.UI.Controls.LayoutPosition.RightUp))
								this.workingGraphPosition = Ixnetra.UI.Controls.LayoutPosition.LeftDown;
						} else if (this.workingDrillPosition == Ixnetra.UI.Controls.LayoutPosition.RightDown) {
							if (this.workingTablePosition == Ixnetra.UI.Controls.LayoutPosition.None || this.workingTablePosition == Ixnetra.UI.Controls.LayoutPosition.RightDown) {
								this.workingTablePosition = Ixnetra.UI.Controls.LayoutPosition.Center;
							}
							if ((this.workingGraphPosition == Ixnetra.UI.Controls.LayoutPosition.None) || 
								(this.workingTablePosition == this.workingGraphPosition) ||
								(this.workingGraphPosition == Ixnetra.UI.Controls.LayoutPosition.RightDown))
								this.workingGraphPosition = Ixnetra.UI.Controls.LayoutPosition.LeftDown;
						}
					} else {
						// With no drill panel, a missing position is filled with the partner of
						// the other one, and RightUp/RightDown is used when neither is set.
						if (this.workingTablePosition == Ixnetra.UI.Controls.LayoutPosition.None && this.workingGraphPosition == Ixnetra.UI.Controls.LayoutPosition.None) {
							this.workingTablePosition = Ixnetra.UI.Controls.LayoutPosition.RightUp;
							this.workingGraphPosition = Ixnetra.UI.Controls.LayoutPosition.RightDown;
						} else if (this.workingTablePosition != Ixnetra.UI.Controls.LayoutPosition.None && this.workingGraphPosition == Ixnetra.UI.Controls.LayoutPosition.None) {
							if (this.workingTablePosition == Ixnetra.UI.Controls.LayoutPosition.RightDown)
								this.workingGraphPosition = Ixnetra.UI.Controls.LayoutPosition.RightUp;
							else if (this.workingTablePosition == Ixnetra.UI.Controls.LayoutPosition.RightUp)
								this.workingGraphPosition = Ixnetra.UI.Controls.LayoutPosition.RightDown;
							else  if (this.workingTablePosition == Ixnetra.UI.Controls.LayoutPosition.LeftDown)
								this.workingGraphPosition = Ixnetra.UI.Controls.LayoutPosition.Center;
							else if (this.workingTablePosition == Ixnetra.UI.Controls.LayoutPosition.Center)
								this.workingGraphPosition = Ixnetra.UI.Controls.LayoutPosition.LeftDown;
						} else if (this.workingTablePosition == Ixnetra.UI.Controls.LayoutPosition.None && this.workingGraphPosition != Ixnetra.UI.Controls.LayoutPosition.None) {
							if (this.workingGraphPosition == Ixnetra.UI.Controls.LayoutPosition.RightDown)
								this.workingTablePosition = Ixnetra.UI.Controls.LayoutPosition.RightUp;
							else if (this.workingGraphPosition == Ixnetra.UI.Controls.LayoutPosition.RightUp)
								this.workingTablePosition = Ixnetra.UI.Controls.LayoutPosition.RightDown;
							else  if (this.workingGraphPosition == Ixnetra.UI.Controls.LayoutPosition.Center)
								this.workingTablePosition = Ixnetra.UI.Controls.LayoutPosition.LeftDown;
							else if (this.workingGraphPosition == Ixnetra.UI.Controls.LayoutPosition.LeftDown)
								this.workingTablePosition = Ixnetra.UI.Controls.LayoutPosition.Center;
						}
					}
					Content.ActiveControl = ControlType.Both;
					break;
				case ControlType.None:
					break;
			}

			// ShowMethod must be stored before ReorderControls, which reads Content to decide what
			// is shown.
			this.Content.ShowMethod = ct;
			// During construction bUpdating is true, so the stored sizes from the later fallback
			// orderings are kept.
			ReorderControls(bUpdating);
			DoResize();
		}
		protected override void AdjustChartToTable() {
			base.AdjustChartToTable ();
			// The chart is only built when it is visible.
			if (Content.ShowMethod == ControlType.Both || Content.ShowMethod == ControlType.Chart) {
				Content.ForceChartCreation();
			}
		}
		#endregion

		#region ReorderControls
		private bool ReorderControls() {
			return ReorderControls(false);
		}
		/// <summary>
		/// Tries each ordering of the three panels until SetPositions accepts one, so a layout that
		/// fails in table-graph-drill order can still be placed. SetPositions returns sizes in
		/// panOrder order, so each SetContentSizes call below maps indices back to table, graph and
		/// drill. The first attempt always stores its sizes; the later ones skip storing them when
		/// RespectSizes is true.
		/// </summary>
		private bool ReorderControls(bool RespectSizes) {
			bool ret = false;
			Panel[] panOrder = new Panel[3];
			
			panOrder[0] = this.panContenedorTabla;
			panOrder[1] = this.panContenedorGrafico;
			panOrder[2] = panContenedorDrill;
			// A hidden drill panel is passed as None, so its slot is free for the other panels.
			Ixnetra.UI.Controls.LayoutPosition drillPosition = Content.ShowDrill ? this.workingDrillPosition : Ixnetra.UI.Controls.LayoutPosition.None;

			UnitX[] tempWidth;
			UnitY[] tempHeight;

			ret = this.SetPositions(this.workingTablePosition, this.workingGraphPosition, drillPosition, panOrder, out tempWidth, out tempHeight);
			// Here the indices already match table, graph, drill, so no remapping is needed.
			if (ret)
				SetContentSizes(tempWidth[0], tempHeight[0], tempWidth[1], tempHeight[1], tempWidth[2], tempHeight[2]);
			
			if (!ret) {
				// Drill and graph swap places in the order; widths and heights at index 1 belong
				// to the drill and those at index 2 to the graph.
				panOrder[0] = this.panContenedorTabla;
				panOrder[2] = this.panContenedorGrafico;
				panOrder[1] = this.panContenedorDrill;
				ret = this.SetPositions(this.workingTablePosition, drillPosition, this.workingGraphPosition, panOrder, out tempWidth, out tempHeight);		
				if (ret && !RespectSizes)
					SetContentSizes(tempWidth[0], tempHeight[0], tempWidth[2], tempHeight[2], tempWidth[1], tempHeight[1]);
			}
			if (!ret) {
				panOrder[1] = this.panContenedorTabla;
				panOrder[0] = this.panContenedorGrafico;
				panOrder[2] = panContenedorDrill;
				ret = this.SetPositions(this.workingGraphPosition, this.workingTablePosition, drillPosition, panOrder, out tempWidth, out tempHeight);
				if (ret && !RespectSizes)
					SetContentSizes(tempWidth[1], tempHeight[1], tempWidth[0], tempHeight[0], tempWidth[2], tempHeight[2]);
			}
			if (!ret) {
				panOrder[2] = this.panContenedorTabla;
				panOrder[0] = this.panContenedorGrafico;
				panOrder[1] = panContenedorDrill;
				ret = this.SetPositions(this.workingGraphPosition, drillPosition, this.workingTablePosition, panOrder, out tempWidth, out tempHeight);
				if (ret && !RespectSizes)
					SetContentSizes(tempWidth[2], tempHeight[2], tempWidth[0], tempHeight[0], tempWidth[1], tempHeight[1]);
			}
			if (!ret) {
				panOrder[1] = this.panContenedorTabla;
				panOrder[2] = this.panContenedorGrafico;
				panOrder[0] = panContenedorDrill;
				ret = this.SetPositions(drillPosition, this.workingTablePosition, this.workingGraphPosition, panOrder, out tempWidth, out tempHeight);
				if (ret && !RespectSizes)
					SetContentSizes(tempWidth[1], tempHeight[1], tempWidth[2], tempHeight[2], tempWidth[0], tempHeight[0]);
			}
			if (!ret) {
				panOrder[2] = this.panContenedorTabla;
				panOrder[1] = this.panContenedorGrafico;
				panOrder[0] = panContenedorDrill;
				ret = this.SetPositions(drillPosition, this.workingGraphPosition, this.workingTablePosition, panOrder, out tempWidth, out tempHeight);
				if (ret && !RespectSizes)
					SetContentSizes(tempWidth[2], tempHeight[2], tempWidth[1], tempHeight[1], tempWidth[0], tempHeight[0]);
			}
			// Panels are resized and the chart data refreshed only when some ordering fit; on
			// failure the panels keep their old sizes.
			if (ret) {
				ResizeAll();
				LayoutChanged();
			}

			return ret;
		}
		#endregion

		#region SetPositions
		/// <summary>
		/// The side a panel at this position docks to (Center and the corners name the same sides).
		/// </summary>
		private static DockStyle PositionSide(Ixnetra.UI.Controls.LayoutPosition position) {
			switch (position) {
				case Ixnetra.UI.Controls.LayoutPosition.Top:		return DockStyle.Top;
				case Ixnetra.UI.Controls.LayoutPosition.Bottom:	return DockStyle.Bottom;
				case Ixnetra.UI.Controls.LayoutPosition.Left:		return DockStyle.Left;
				case Ixnetra.UI.Controls.LayoutPosition.Right:		return DockStyle.Right;
				default:											return DockStyle.None;
			}
		}

		private static bool Opposite(DockStyle a, DockStyle b) {
			return (a == DockStyle.Left && b == DockStyle.Right) || (a == DockStyle.Right && b == DockStyle.Left)
				|| (a == DockStyle.Top && b == DockStyle.Bottom) || (a == DockStyle.Bottom && b == DockStyle.Top);
		}

		/// <summary>
		/// Docks the panels in panOrder order, each at the position of the same index: every shown
		/// panel but the last docks to the side of its position with a splitter beside it, and the
		/// last fills what is left; a panel at None is hidden. As in the preview, the first of three
		/// shown panels takes its whole side, so the order does not fit (false, nothing changed) when
		/// a later panel sits on the opposite side, or when two panels share a position. The sizes
		/// returned, in panOrder order, keep a docked panel's current size while it leaves room for
		/// the rest, and otherwise give it half the room left.
		/// </summary>
		private bool SetPositions(Ixnetra.UI.Controls.LayoutPosition Position0, Ixnetra.UI.Controls.LayoutPosition Position1, Ixnetra.UI.Controls.LayoutPosition Position2, Panel[] panOrder, out UnitX[] Widths, out UnitY[] Heights) {
			Ixnetra.UI.Controls.LayoutPosition[] positions = { Position0, Position1, Position2 };
			Widths = new UnitX[panOrder.Length];
			Heights = new UnitY[panOrder.Length];

			System.Collections.ArrayList shown = new System.Collections.ArrayList();
			for (int i = 0; i < panOrder.Length; i++) {
				if (positions[i] == Ixnetra.UI.Controls.LayoutPosition.None) continue;
				if (PositionSide(positions[i]) == DockStyle.None) return false;
				foreach (int j in shown)
					if (positions[i] == positions[j])
						return false;
				shown.Add(i);
			}
			if (shown.Count == 3 && (Opposite(PositionSide(positions[(int)shown[0]]), PositionSide(positions[(int)shown[1]]))
				|| Opposite(PositionSide(positions[(int)shown[0]]), PositionSide(positions[(int)shown[2]]))))
				return false;

			DockStyle[] docks = new DockStyle[panOrder.Length];
			for (int k = 0; k < shown.Count; k++)
				docks[(int)shown[k]] = k == shown.Count - 1 ? DockStyle.Fill : PositionSide(positions[(int)shown[k]]);

			Splitter[] splitters = { this.splitter1, this.splitter2 };
			int width = this.ClientSize.Width;
			int height = this.ClientSize.Height - (this.panFiltros.Visible ? this.panFiltros.Height : 0);
			int nSplitter = 0;
			for (int i = 0; i < panOrder.Length; i++) {
				Panel pan = panOrder[i];
				if (positions[i] == Ixnetra.UI.Controls.LayoutPosition.None) {
					pan.Visible = false;
					Widths[i] = Converter.PixelToUnitX(pan.Width / Zoom);
					Heights[i] = Converter.PixelToUnitY(pan.Height / Zoom);
				}
			}
			for (int k = 0; k < shown.Count; k++) {
				int i = (int)shown[k];
				Panel pan = panOrder[i];
				int w = width, h = height;
				if (docks[i] == DockStyle.Left || docks[i] == DockStyle.Right) {
					w = (pan.Width > 0 && pan.Width < width - 20) ? pan.Width : width / 2;
					width -= w + this.splitter1.Width;
				}
				else if (docks[i] == DockStyle.Top || docks[i] == DockStyle.Bottom) {
					h = (pan.Height > 0 && pan.Height < height - 20) ? pan.Height : height / 2;
					height -= h + this.splitter1.Width;
				}
				pan.Dock = docks[i];
				pan.Visible = true;
				pan.BringToFront();
				Widths[i] = Converter.PixelToUnitX(w / Zoom);
				Heights[i] = Converter.PixelToUnitY(h / Zoom);
				if (docks[i] != DockStyle.Fill && nSplitter < splitters.Length) {
					Splitter splitter = splitters[nSplitter++];
					splitter.Dock = docks[i];
					// Mono's splitter keeps its old size when docked to another side (one docked
					// at the bottom stays as tall as it was at the left): its thickness is set.
					if (docks[i] == DockStyle.Top || docks[i] == DockStyle.Bottom) splitter.Height = 2; else splitter.Width = 2;
					splitter.Visible = true;
					splitter.BringToFront();
				}
			}
			for (; nSplitter < splitters.Length; nSplitter++)
				splitters[nSplitter].Visible = false;
			return true;
		}
		#endregion

		#region ResizeAll
		/// <summary>
		/// Converts the stored sizes in units to pixels at the current zoom; RegisterNewSizes is
		/// the inverse.
		/// </summary>
		private void ResizeAll() {
			this.panContenedorTabla.Width	= (int)(Converter.UnitToPixelX(this.Content.TableWidth) * this.Zoom);
			this.panContenedorTabla.Height	= (int)(Converter.UnitToPixelY(this.Content.TableHeight) * this.Zoom);
			this.panContenedorGrafico.Width	= (int)(Converter.UnitToPixelX(this.Content.GraphWidth) * this.Zoom);
			this.panContenedorGrafico.Height= (int)(Converter.UnitToPixelY(this.Content.GraphHeight) * this.Zoom);
			this.panContenedorDrill.Width	= (int)(Converter.UnitToPixelX(this.Content.DrillWidth) * this.Zoom);
			this.panContenedorDrill.Height	= (int)(Converter.UnitToPixelY(this.Content.DrillHeight) * this.Zoom);
		}
		#endregion

		#region Eventos click
		private void panContenedorTabla_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e) {
			Content.ActiveControl = ControlType.Table;
		}
		private void chartView1_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e) {
			Content.ActiveControl = ControlType.Chart;
		}
		#endregion

		#region Get/SetOptions
		protected override void GetExtraOptions(ref Ixnetra.News.UI.Controls.PivotTableOptionsForm f) {
			f.chkShowGraph.Checked = this.Content.ShowMethod == ControlType.Both || this.Content.ShowMethod == ControlType.Chart;
			f.chkShowTable.Checked = this.Content.ShowMethod == ControlType.Both || this.Content.ShowMethod == ControlType.Table;
			f.chkShowDrill.Checked = this.Content.ShowDrill;

			base.GetExtraOptions (ref f);
		}
		protected override void SetExtraOptions(ref Ixnetra.News.UI.Controls.PivotTableOptionsForm f) {
			// If neither box is checked, ShowMethod is left unchanged, so at least one of table or
			// chart stays shown.
			if (f.chkShowGraph.Checked && f.chkShowTable.Checked) {
				Content.ShowMethod = ControlType.Both;
			} else if (f.chkShowGraph.Checked) {
				Content.ShowMethod = ControlType.Chart;
			} else if (f.chkShowTable.Checked) {
				Content.ShowMethod = ControlType.Table;
			}
			if (f.chkShowDrill.Checked) {
				Content.ShowDrill = true;
			} else {
				Content.ShowDrill = false;
			}
			// Rebuilds the layout for the new choices before the base class applies its options.
			Content_ControlTypeChanged(Content.ShowMethod);
			base.SetExtraOptions (ref f);
		}
		#endregion

		#region Content_DrillStateChanged
		private void Content_DrillStateChanged(bool state) {
			this.Content.ShowDrill = state;
			// A drill panel turned on without a position defaults to LeftDown so it gets a slot.
			if (state && this.Content.DrillPosition == Ixnetra.UI.Controls.LayoutPosition.None)
				this.Content.DrillPosition = Ixnetra.UI.Controls.LayoutPosition.LeftDown;
			Content_ControlTypeChanged(Content.ShowMethod);
		}
		#endregion

		#region Eventos Splitter
		/// <summary>
		/// Both splitters use this handler: the dragged pixel sizes are saved first so DoResize
		/// works from them.
		/// </summary>
		private void splitter1_SplitterMoved(object sender, System.Windows.Forms.SplitterEventArgs e) {
			RegisterNewSizes();
			DoResize();
		}
		#endregion

		#region SetContent/RegisterNewSizes
		private void SetContentSizes(UnitX TableWidth, UnitY TableHeight, UnitX GraphWidth, UnitY GraphHeight, UnitX DrillWidth, UnitY DrillHeight) {
			this.Content.TableWidth = TableWidth;
			this.Content.TableHeight = TableHeight;
			this.Content.GraphWidth = GraphWidth;
			this.Content.GraphHeight = GraphHeight;
			this.Content.DrillWidth = DrillWidth;
			this.Content.DrillHeight = DrillHeight;
		}
		private void RegisterNewSizes() {
			// Divides by zoom so the stored sizes do not depend on zoom. For example, 400 px at
			// zoom 2 is stored as 200 px worth of units.
			this.Content.TableWidth = Converter.PixelToUnitX(this.panContenedorTabla.Width / Zoom);
			this.Content.TableHeight = Converter.PixelToUnitY(this.panContenedorTabla.Height / Zoom);
			this.Content.GraphWidth = Converter.PixelToUnitX(this.panContenedorGrafico.Width / Zoom);
			this.Content.GraphHeight = Converter.PixelToUnitY(this.panContenedorGrafico.Height / Zoom);
			this.Content.DrillWidth = Converter.PixelToUnitX(this.panContenedorDrill.Width / Zoom);
			this.Content.DrillHeight = Converter.PixelToUnitY(this.panContenedorDrill.Height / Zoom);
		}
		#endregion
	}
}
