/*
 * A vertical ruler made of three stacked ruler controls inside a movable panel. The top and bottom
 * rulers mark the margins and the filled center marks the printable area. Page position, scroll
 * and page size move and resize the panel, while the margin setters resize the end rulers.
 * Dragging either splitter converts the new margin to unzoomed units, stores it and raises
 * MarginChanged. Units and zoom are pushed to all three rulers, and the getters read a single
 * ruler back.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Ixnetra.UI.Controls;


namespace Ixnetra.News.UI.Controls
{
	public class RulerLeft : System.Windows.Forms.UserControl
	{private System.Windows.Forms.Splitter splitter1;
		private System.Windows.Forms.Splitter splitter3;
		private Ixnetra.UI.Controls.RulerControl rulerTop;
		private Ixnetra.UI.Controls.RulerControl rulerBottom;
		private Ixnetra.UI.Controls.RulerControl rulerCenter;
		private System.Windows.Forms.Panel rlsContainer;
		/// <summary>
		/// Kept so that Scroll can add it to the page start each time it is set.
		/// </summary>
		private int _scroll=0;
		private int _startpagepos =0;
		private int _size = 200;
		private int _margintop=20;
		private int _marginbottom=20;
		private System.ComponentModel.Container components = null;

		public RulerLeft()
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
			this.rulerTop = new Ixnetra.UI.Controls.RulerControl();
			this.rlsContainer = new System.Windows.Forms.Panel();
			this.splitter3 = new System.Windows.Forms.Splitter();
			this.rulerBottom = new Ixnetra.UI.Controls.RulerControl();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.rulerCenter = new Ixnetra.UI.Controls.RulerControl();
			this.rlsContainer.SuspendLayout();
			this.SuspendLayout();
			// 
			// rulerTop
			// 
			this.rulerTop.BackColor = System.Drawing.SystemColors.AppWorkspace;
			this.rulerTop.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
			this.rulerTop.DivisionMarkFactor = 9;
			this.rulerTop.Divisions = 8;
			this.rulerTop.Dock = System.Windows.Forms.DockStyle.Top;
			this.rulerTop.Font = new System.Drawing.Font("Tahoma", 6.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.rulerTop.ForeColor = System.Drawing.Color.Black;
			this.rulerTop.Location = new System.Drawing.Point(0, 0);
			this.rulerTop.MajorInterval = 1;
			this.rulerTop.MiddleMarkFactor = 3.5F;
			this.rulerTop.Name = "rulerTop";
			this.rulerTop.NumbersOrientation = Ixnetra.UI.Controls.Ruler.enumNumbersOrientation.HorizontalAndVerticalFromTopLeft;
			this.rulerTop.Orientation = Ixnetra.UI.Controls.Ruler.enumOrientation.Vertical;
			this.rulerTop.RulerAlignment = Ixnetra.UI.Controls.Ruler.enumRulerAlignment.Leading;
			this.rulerTop.ScaleMode = Ixnetra.UI.Controls.Ruler.enumScaleMode.Inches;
			this.rulerTop.Size = new System.Drawing.Size(15, 52);
			this.rulerTop.StartValue = 0;
			this.rulerTop.TabIndex = 5;
			this.rulerTop.Text = "rulerControl2";
			this.rulerTop.ZoomFactor = 1;
			// 
			// rlsContainer
			// 
			this.rlsContainer.Controls.Add(this.splitter3);
			this.rlsContainer.Controls.Add(this.rulerBottom);
			this.rlsContainer.Controls.Add(this.splitter1);
			this.rlsContainer.Controls.Add(this.rulerCenter);
			this.rlsContainer.Controls.Add(this.rulerTop);
			this.rlsContainer.Location = new System.Drawing.Point(5, 0);
			this.rlsContainer.Name = "rlsContainer";
			this.rlsContainer.Size = new System.Drawing.Size(15, 240);
			this.rlsContainer.TabIndex = 6;
			// 
			// splitter3
			// 
			this.splitter3.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.splitter3.Location = new System.Drawing.Point(0, 185);
			this.splitter3.Name = "splitter3";
			this.splitter3.Size = new System.Drawing.Size(15, 3);
			this.splitter3.TabIndex = 9;
			this.splitter3.TabStop = false;
			this.splitter3.SplitterMoved += new System.Windows.Forms.SplitterEventHandler(this.splitter3_SplitterMoved);
			// 
			// rulerBottom
			// 
			this.rulerBottom.BackColor = System.Drawing.SystemColors.AppWorkspace;
			this.rulerBottom.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
			this.rulerBottom.DivisionMarkFactor = 9;
			this.rulerBottom.Divisions = 8;
			this.rulerBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.rulerBottom.Font = new System.Drawing.Font("Tahoma", 6.5F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.rulerBottom.ForeColor = System.Drawing.Color.Black;
			this.rulerBottom.Location = new System.Drawing.Point(0, 188);
			this.rulerBottom.MajorInterval = 1;
			this.rulerBottom.MiddleMarkFactor = 3.5F;
			this.rulerBottom.Name = "rulerBottom";
			this.rulerBottom.NumbersOrientation = Ixnetra.UI.Controls.Ruler.enumNumbersOrientation.HorizontalAndVerticalFromTopLeft;
			this.rulerBottom.Orientation = Ixnetra.UI.Controls.Ruler.enumOrientation.Vertical;
			this.rulerBottom.RulerAlignment = Ixnetra.UI.Controls.Ruler.enumRulerAlignment.Leading;
			this.rulerBottom.ScaleMode = Ixnetra.UI.Controls.Ruler.enumScaleMode.Inches;
			this.rulerBottom.Size = new System.Drawing.Size(15, 52);
			this.rulerBottom.StartValue = 0;
			this.rulerBottom.TabIndex = 8;
			this.rulerBottom.Text = "rulerControl3";
			this.rulerBottom.ZoomFactor = 1;
			// 
			// splitter1
			// 
			this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
			this.splitter1.Location = new System.Drawing.Point(0, 52);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(15, 3);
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
			this.rulerCenter.Location = new System.Drawing.Point(0, 52);
			this.rulerCenter.MajorInterval = 1;
			this.rulerCenter.MiddleMarkFactor = 3.5F;
			this.rulerCenter.Name = "rulerCenter";
			this.rulerCenter.NumbersOrientation = Ixnetra.UI.Controls.Ruler.enumNumbersOrientation.HorizontalAndVerticalFromTopLeft;
			this.rulerCenter.Orientation = Ixnetra.UI.Controls.Ruler.enumOrientation.Vertical;
			this.rulerCenter.RulerAlignment = Ixnetra.UI.Controls.Ruler.enumRulerAlignment.Leading;
			this.rulerCenter.ScaleMode = Ixnetra.UI.Controls.Ruler.enumScaleMode.Inches;
			this.rulerCenter.Size = new System.Drawing.Size(15, 188);
			this.rulerCenter.StartValue = 0;
			this.rulerCenter.TabIndex = 6;
			this.rulerCenter.Text = "rulerControl1";
			this.rulerCenter.ZoomFactor = 1;
			// 
			// RulerLeft
			// 
			this.BackColor = System.Drawing.SystemColors.Control;
			this.Controls.Add(this.rlsContainer);
			this.Name = "RulerLeft";
			this.Size = new System.Drawing.Size(150, 284);
			this.Load += new System.EventHandler(this.RulerLeft_Load);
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
				rulerTop.ScaleMode=scaleMode;
				rulerCenter.ScaleMode=scaleMode;
				rulerBottom.ScaleMode=scaleMode;
			}
			get
			{
				// Reads only rulerTop, relying on the setter having kept all three rulers in step.
				if (rulerTop.ScaleMode==Ruler.enumScaleMode.Inches)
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
				// Offsets the rulers from the page start by the scroll value.
				rlsContainer.Top = _startpagepos + _scroll;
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
				rulerBottom.ZoomFactor=value;
				rulerCenter.ZoomFactor=value;
				rulerTop.ZoomFactor=value;
			}
			get
			{
				return rulerBottom.ZoomFactor;
			}
		}

		public int StartPagePos
		{
			set
			{
				_startpagepos = value;
				// Places the panel without the current scroll offset, so Scroll must be set again
				// afterwards to restore it.
				rlsContainer.Top = _startpagepos;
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
				rlsContainer.Height = _size;
			}
			get
			{
				return _size;
			}
		}

		public int MarginTop
		{
			set
			{
				_margintop = value;
				// Applied as a pixel height without multiplying by ZoomFactor.
				rulerTop.Height = value;
			}
			get
			{
				return _margintop;
			}
		}

		public int MarginBottom
		{
			set
			{
				_marginbottom = value;
				rulerBottom.Height = value;
			}
			get
			{
				return _marginbottom;
			}
		}

		#endregion

		protected override void OnResize(EventArgs e)
		{
			base.OnResize (e);
			// Width is forced back to 25 on every resize, whatever size a parent gives the
			// control.
			Width = 25;
		}

		/// <summary>
		/// Margin change delegate
		/// </summary>
		private ReportView.MarginChangedDelegate _MarginChanged;
		public event ReportView.MarginChangedDelegate MarginChanged
		{
			// Synchronized locks on this instance while a handler is added or removed.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add { _MarginChanged += value; }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove { _MarginChanged -= value; }
		}	

		private void splitter1_SplitterMoved(object sender, System.Windows.Forms.SplitterEventArgs e)
		{
			// Because rulerTop is docked at the top, e.Y equals the top ruler's height in zoomed
			// pixels. Dividing by ZoomFactor gives the unzoomed margin, for example 40 / 2.0 = 20.
			// The event fires before _margintop is updated, so a handler that reads MarginTop
			// still sees the old value.
			OnMarginChanged(MarginsEnum.Top, (int)(e.Y / this.ZoomFactor));
			_margintop =  (int)(e.Y / this.ZoomFactor);
		}

		private void splitter3_SplitterMoved(object sender, System.Windows.Forms.SplitterEventArgs e)
		{
			// Uses the bottom ruler's height, because e.Y for a bottom-docked splitter is measured
			// from the top of the panel.
			OnMarginChanged(MarginsEnum.Bottom, (int)(this.rulerBottom.Height / this.ZoomFactor));
			_marginbottom = (int)(this.rulerBottom.Height / this.ZoomFactor);
		}

		private void OnMarginChanged(MarginsEnum Margin, int Value)
		{
			// With no subscribers, nothing happens.
			if (_MarginChanged != null)
				_MarginChanged(this, Margin, Value);
		}

		private void RulerLeft_Load(object sender, System.EventArgs e)
		{
		}
	}
}
