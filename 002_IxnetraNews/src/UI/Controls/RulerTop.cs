/*
 * A horizontal ruler made of three side-by-side ruler controls in a panel, which sits inside a
 * clipping panel starting at x 25. The left and right rulers mark the margins and the center fills
 * the rest. StartPagePos and Scroll shift the inner panel sideways, and PageSize sets its width.
 * Dragging either splitter stores the margin in unzoomed units and raises MarginChanged. Units and
 * ZoomFactor are applied to all three rulers, and the getters read rulerLeft back.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Ixnetra.UI.Controls;

namespace Ixnetra.News.UI.Controls
{
	public class RulerTop : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.Panel rlsContainer;
		private System.Windows.Forms.Splitter splitter2;
		private System.Windows.Forms.Splitter splitter1;
		private Ixnetra.UI.Controls.RulerControl rulerRight;
		private Ixnetra.UI.Controls.RulerControl rulerCenter;
		private Ixnetra.UI.Controls.RulerControl rulerLeft;
		private int _scroll=0;
		private int _startpagepos =0;
		private int _size = 200;
		/// <summary>
		/// Margin fields hold the values set directly, or unzoomed values after a splitter drag.
		/// </summary>
		private int _marginleft=20;
		private int _marginright=20;
		private System.ComponentModel.Container components = null;

		public RulerTop()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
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
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.panel2 = new System.Windows.Forms.Panel();
			this.rlsContainer = new System.Windows.Forms.Panel();
			this.splitter2 = new System.Windows.Forms.Splitter();
			this.rulerRight = new Ixnetra.UI.Controls.RulerControl();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.rulerCenter = new Ixnetra.UI.Controls.RulerControl();
			this.rulerLeft = new Ixnetra.UI.Controls.RulerControl();
			this.panel2.SuspendLayout();
			this.rlsContainer.SuspendLayout();
			this.SuspendLayout();
			// 
			// groupBox1
			// 
			this.groupBox1.Location = new System.Drawing.Point(4, -2);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(18, 22);
			this.groupBox1.TabIndex = 8;
			this.groupBox1.TabStop = false;
			// 
			// panel2
			// 
			this.panel2.BackColor = System.Drawing.SystemColors.Control;
			this.panel2.Controls.Add(this.rlsContainer);
			this.panel2.Location = new System.Drawing.Point(25, 5);
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(235, 16);
			this.panel2.TabIndex = 9;
			// 
			// rlsContainer
			// 
			this.rlsContainer.Controls.Add(this.splitter2);
			this.rlsContainer.Controls.Add(this.rulerRight);
			this.rlsContainer.Controls.Add(this.splitter1);
			this.rlsContainer.Controls.Add(this.rulerCenter);
			this.rlsContainer.Controls.Add(this.rulerLeft);
			this.rlsContainer.Location = new System.Drawing.Point(0, 0);
			this.rlsContainer.Name = "rlsContainer";
			this.rlsContainer.Size = new System.Drawing.Size(215, 13);
			this.rlsContainer.TabIndex = 8;
			// 
			// splitter2
			// 
			this.splitter2.Dock = System.Windows.Forms.DockStyle.Right;
			this.splitter2.Location = new System.Drawing.Point(197, 0);
			this.splitter2.Name = "splitter2";
			this.splitter2.Size = new System.Drawing.Size(3, 13);
			this.splitter2.TabIndex = 9;
			this.splitter2.TabStop = false;
			this.splitter2.SplitterMoved += new System.Windows.Forms.SplitterEventHandler(this.splitter2_SplitterMoved);
			// 
			// rulerRight
			// 
			this.rulerRight.BackColor = System.Drawing.SystemColors.AppWorkspace;
			this.rulerRight.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
			this.rulerRight.DivisionMarkFactor = 9;
			this.rulerRight.Divisions = 8;
			this.rulerRight.Dock = System.Windows.Forms.DockStyle.Right;
			this.rulerRight.Font = new System.Drawing.Font("Tahoma", 6.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.rulerRight.ForeColor = System.Drawing.Color.Black;
			this.rulerRight.Location = new System.Drawing.Point(200, 0);
			this.rulerRight.MajorInterval = 1;
			this.rulerRight.MiddleMarkFactor = 3.5F;
			this.rulerRight.Name = "rulerRight";
			this.rulerRight.NumbersOrientation = Ixnetra.UI.Controls.Ruler.enumNumbersOrientation.HorizontalAndVerticalFromTopRight;
			this.rulerRight.Orientation = Ixnetra.UI.Controls.Ruler.enumOrientation.Horizontal;
			this.rulerRight.RulerAlignment = Ixnetra.UI.Controls.Ruler.enumRulerAlignment.Leading;
			this.rulerRight.ScaleMode = Ixnetra.UI.Controls.Ruler.enumScaleMode.Inches;
			this.rulerRight.Size = new System.Drawing.Size(15, 13);
			this.rulerRight.StartValue = 0;
			this.rulerRight.TabIndex = 8;
			this.rulerRight.Text = "rulerControl3";
			this.rulerRight.ZoomFactor = 1;
			// 
			// splitter1
			// 
			this.splitter1.Location = new System.Drawing.Point(15, 0);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(3, 13);
			this.splitter1.TabIndex = 7;
			this.splitter1.TabStop = false;
			this.splitter1.SplitterMoved += new System.Windows.Forms.SplitterEventHandler(this.splitter1_SplitterMoved);
			// 
			// rulerCenter
			// 
			this.rulerCenter.BackColor = System.Drawing.SystemColors.Window;
			this.rulerCenter.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
			this.rulerCenter.DivisionMarkFactor = 9;
			this.rulerCenter.Divisions = 8;
			this.rulerCenter.Dock = System.Windows.Forms.DockStyle.Fill;
			this.rulerCenter.Font = new System.Drawing.Font("Tahoma", 6.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.rulerCenter.ForeColor = System.Drawing.Color.Black;
			this.rulerCenter.Location = new System.Drawing.Point(15, 0);
			this.rulerCenter.MajorInterval = 1;
			this.rulerCenter.MiddleMarkFactor = 3.5F;
			this.rulerCenter.Name = "rulerCenter";
			this.rulerCenter.NumbersOrientation = Ixnetra.UI.Controls.Ruler.enumNumbersOrientation.HorizontalAndVerticalFromTopRight;
			this.rulerCenter.Orientation = Ixnetra.UI.Controls.Ruler.enumOrientation.Horizontal;
			this.rulerCenter.RulerAlignment = Ixnetra.UI.Controls.Ruler.enumRulerAlignment.Leading;
			this.rulerCenter.ScaleMode = Ixnetra.UI.Controls.Ruler.enumScaleMode.Inches;
			this.rulerCenter.Size = new System.Drawing.Size(200, 13);
			this.rulerCenter.StartValue = 0;
			this.rulerCenter.TabIndex = 6;
			this.rulerCenter.Text = "rulerControl1";
			this.rulerCenter.ZoomFactor = 1;
			// 
			// rulerLeft
			// 
			this.rulerLeft.BackColor = System.Drawing.SystemColors.AppWorkspace;
			this.rulerLeft.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
			this.rulerLeft.DivisionMarkFactor = 9;
			this.rulerLeft.Divisions = 8;
			this.rulerLeft.Dock = System.Windows.Forms.DockStyle.Left;
			this.rulerLeft.Font = new System.Drawing.Font("Tahoma", 6.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.rulerLeft.ForeColor = System.Drawing.Color.Black;
			this.rulerLeft.Location = new System.Drawing.Point(0, 0);
			this.rulerLeft.MajorInterval = 1;
			this.rulerLeft.MiddleMarkFactor = 3.5F;
			this.rulerLeft.Name = "rulerLeft";
			this.rulerLeft.NumbersOrientation = Ixnetra.UI.Controls.Ruler.enumNumbersOrientation.HorizontalAndVerticalFromTopRight;
			this.rulerLeft.Orientation = Ixnetra.UI.Controls.Ruler.enumOrientation.Horizontal;
			this.rulerLeft.RulerAlignment = Ixnetra.UI.Controls.Ruler.enumRulerAlignment.Leading;
			this.rulerLeft.ScaleMode = Ixnetra.UI.Controls.Ruler.enumScaleMode.Inches;
			this.rulerLeft.Size = new System.Drawing.Size(15, 13);
			this.rulerLeft.StartValue = 0;
			this.rulerLeft.TabIndex = 5;
			this.rulerLeft.Text = "rulerControl2";
			this.rulerLeft.ZoomFactor = 1;
			// 
			// RulerTop
			// 
			this.Controls.Add(this.panel2);
			this.Controls.Add(this.groupBox1);
			this.Name = "RulerTop";
			this.Size = new System.Drawing.Size(316, 24);
			this.Load += new System.EventHandler(this.RulerTop_Load);
			this.panel2.ResumeLayout(false);
			this.rlsContainer.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		#region Public Properties

		public Ixnetra.UI.Controls.Units Units
		{
			set
			{
				Ruler.enumScaleMode scaleMode;
			
				// Any value other than Inches maps to Centimeters.
				if (value==Ixnetra.UI.Controls.Units.Inches)
					scaleMode=Ruler.enumScaleMode.Inches;
				else
					scaleMode=Ruler.enumScaleMode.Centimeters;
				rulerLeft.ScaleMode=scaleMode;
				rulerCenter.ScaleMode=scaleMode;
				rulerRight.ScaleMode=scaleMode;
			}
			get
			{
				// Reads only rulerLeft, relying on the setter having kept all three rulers in
				// step.
				if (rulerLeft.ScaleMode==Ruler.enumScaleMode.Inches)
					return Ixnetra.UI.Controls.Units.Inches;
				else
					return Ixnetra.UI.Controls.Units.Centimeters;
			}
		}

		public int Scroll
		{
			set
			{
				_scroll = value;
				// The panel's left edge is the page start plus the scroll. It is clipped by
				// panel2, so any part moved left of 0 is hidden.
				rlsContainer.Left = (_startpagepos + _scroll);
			}
			get
			{
				return _scroll;
			}
		}

		public double ZoomFactor
		{
			set
			{
				rulerLeft.ZoomFactor=value;
				rulerCenter.ZoomFactor=value;
				rulerRight.ZoomFactor=value;
			}
			get
			{
				return rulerLeft.ZoomFactor;
			}
		}

		public int StartPagePos
		{
			set
			{
				_startpagepos = value;
				// Drops the current scroll offset, so Scroll must be set again to restore it.
				rlsContainer.Left = _startpagepos;
			}
			get
			{
				return _startpagepos;
			}
		}

		public int PageSize
		{
			set
			{
				_size = value;
				rlsContainer.Width = _size;
			}
			get
			{
				return _size;
			}
		}

		public int MarginLeft
		{
			set
			{
				_marginleft = value;
				// Applied as a pixel width without scaling by ZoomFactor.
				rulerLeft.Width = value;
			}
			get
			{
				return _marginleft;
			}
		}

		public int MarginRight
		{
			set
			{
				_marginright = value;
				rulerRight.Width = value;
			}
			get
			{
				return _marginright;
			}
		}
		#endregion

		protected override void OnResize(EventArgs e)
		{
			base.OnResize (e);
			// Height is fixed at 24, and the clipping panel is stretched to reach the right edge
			// of the control.
			Height = 24;
			panel2.Width = this.Width-panel2.Left;
		}

		/// <summary>
		/// Margin change delegate
		/// </summary>
		private ReportView.MarginChangedDelegate _MarginChanged;
		public event ReportView.MarginChangedDelegate MarginChanged
		{
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { _MarginChanged += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { _MarginChanged -= value; }
		}	

		private void splitter1_SplitterMoved(object sender, System.Windows.Forms.SplitterEventArgs e)
		{
			// splitter1 keeps a Splitter's default left docking, so e.X equals the left ruler's
			// width. For example, 30 / 1.5 gives 20. The event is raised before _marginleft
			// changes.
			OnMarginChanged(MarginsEnum.Left, (int)(e.X / this.ZoomFactor));
			_marginleft = (int)(e.X / this.ZoomFactor);
		}

		private void splitter2_SplitterMoved(object sender, System.Windows.Forms.SplitterEventArgs e)
		{
			// Here the field is updated before the event is raised, so handlers that read
			// MarginRight see the new value.
			_marginright = (int)(this.rulerRight.Width / this.ZoomFactor);
			OnMarginChanged(MarginsEnum.Right, (int)_marginright);
		}

		private void OnMarginChanged(MarginsEnum Margin, int Value)
		{
			// With no subscribers, nothing happens.
			if (_MarginChanged != null)
				_MarginChanged(this, Margin, Value);
		}
		private void RulerTop_Load(object sender, System.EventArgs e)
		{
		}
	}
}
