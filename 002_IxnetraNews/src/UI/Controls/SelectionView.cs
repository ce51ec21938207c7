using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;

namespace Ixnetra.News.UI.Controls
{
	/// <summary>
	/// Defines the visual grip when some controls are selected
	/// Every editable control can has only one SelectionView
	/// The SelectionView contains 4 internal components , Top, Left , Bottom and Right
	/// They are not really user controls therefore must be manually removed on Destroy.
	/// </summary>
	internal class SelectionView : Control
	{
		#region private
		// inner components
		private SelectionRectangle TopInner;
		private SelectionRectangle LeftInner;
		private SelectionRectangle BottomInner;
		private SelectionRectangle RightInner;
		private SelectionRectangle[] SelectionRectangles;
		private bool _Visibility;
		/// <summary>
		/// The minimum size scales with zoom: 15 at 100%, 30 at 200%.
		/// </summary>
		private int MIN_SIZE { get { return (int)(_ContentView.internalZoom * 15); } }
		private System.ComponentModel.Container components = null;
		#endregion

		#region internal
		// selection children
		internal SelectionMovingRectangle MovingInner = null;
		internal BaseControlView _ContentView;
		internal BaseControlView ContentView { get { return _ContentView; } }
		internal bool MarkedForDeletion = false;
		#endregion

		#region constructor & dispose
		// constructor
		public SelectionView(BaseControlView ControlView)
		{
			// create inner components
			TopInner = new SelectionRectangle(this , RectangleOrientationEnum.LANDSCAPE_TOP);
			BottomInner = new SelectionRectangle(this , RectangleOrientationEnum.LANDSCAPE_BOTTOM);
			LeftInner = new SelectionRectangle(this , RectangleOrientationEnum.PORTRAIT);
			RightInner = new SelectionRectangle(this , RectangleOrientationEnum.PORTRAIT);
			SelectionRectangles = new SelectionRectangle[] { TopInner , BottomInner , LeftInner , RightInner };

			// save control view
			_ContentView = ControlView;

			// visibility
			_Visibility = ControlView.ReportView._Active;
			// Runs before ContentView.SelectionCanva is set, so it depends on _ContentView already
			// being assigned just above.
			Updatevisiblity();

			// event
			ControlView.VisibleChanged += new EventHandler(ControlView_VisibleChanged);

			// save members
			_ContentView.SelectionCanva = this;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// clean up
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		#endregion

		#region mouse & move events
		/// <summary>
		/// Build a visual preivew of the grip inside the MovingInner (moving rectangle)
		/// </summary>
		public void Changing()
		{
			// change position
			Rectangle TargetRect = new Rectangle(_ContentView.Left , _ContentView.Top , _ContentView.Width , _ContentView.Height);
			MouseAction Action = _ContentView.ReportView.ActiveMouseAction;
			switch (Action.Type)
			{
				case MouseActionTypeEnum.Create :
				case MouseActionTypeEnum.Move :
				case MouseActionTypeEnum.Resize :
				case MouseActionTypeEnum.ResizeH :
				case MouseActionTypeEnum.ResizeV :
				case MouseActionTypeEnum.Clone :
					TargetRect = SelectionResizeCalc.CalculateTargetRect(TargetRect , Action);
					break;

				case MouseActionTypeEnum.None :
					break;

				default :
					// Any new MouseActionTypeEnum value must be added here, or the first drag
					// preview throws.
					throw new Exception("Unsupported action.");
			}

			// delete moveing
			if (Action.Type == MouseActionTypeEnum.None)
			{
				if (MovingInner != null)
				{
					// The preview is removed from whichever parent it ended on, which may be
					// another page after a cross-page drag.
					MovingInner.Parent.Controls.Remove(MovingInner);
					MovingInner = null;
				}
			}
			else
			{
				// create moving
				if (MovingInner == null)
				{
					MovingInner = new SelectionMovingRectangle();
					TopInner.Parent.Controls.Add(MovingInner);
					// CreatingNewControl is set once when the preview is created and is not
					// updated if the action type changes during the drag.
					MovingInner.CreatingNewControl = (_ContentView.ReportView.ActiveMouseAction.Type == MouseActionTypeEnum.Create);
				}

				// this could be edited
				if (_ContentView.ReportView.ViewStyle == ViewStyleEnum.PageLayout)
				{
					// get new parent
					PageView NewPage = SelectionResizeCalc.ValidPageForTarget(_ContentView , TargetRect);

					// calculate
					MovingInner.Parent = NewPage._PageContent;
					// TargetRect is in the current page's coordinates; it is converted through
					// screen space into the destination page's coordinates.
					TargetRect = NewPage.PageContent.RectangleToClient(_ContentView.PageView.PageContent.RectangleToScreen(TargetRect));
				}
				
				// assign
				MovingInner.Size = new Size(TargetRect.Width , TargetRect.Height);
				MovingInner.Location = new Point(TargetRect.Left , TargetRect.Top);
				MovingInner.BringToFront();
			}
		}

		/// <summary>
		/// Move all the inner components around to the control's borders
		/// </summary>
		public void Rearrange()
		{
			// set
			Rectangle TargetRect = new Rectangle(_ContentView.Left , _ContentView.Top , _ContentView.Width , _ContentView.Height);
			
			// move components in
			TopInner.SmartMove(new Point(TargetRect.Left - LeftInner.CanvasWidth , TargetRect.Top - TopInner.CanvasWidth ));
			BottomInner.SmartMove(new Point(TargetRect.Left - LeftInner.CanvasWidth , TargetRect.Top + TargetRect.Height ));
			LeftInner.SmartMove(new Point(TargetRect.Left - LeftInner.CanvasWidth , TargetRect.Top));
			RightInner.SmartMove(new Point(TargetRect.Left + TargetRect.Width , TargetRect.Top));

			// resize canvases
			foreach (SelectionRectangle rect in SelectionRectangles)
			{
				if (rect.Orientation != RectangleOrientationEnum.PORTRAIT)
					rect.CanvasSize = TargetRect.Width;
				else
					rect.CanvasSize = TargetRect.Height;
				// parent change
				if (rect.Parent != _ContentView.Parent)
					rect.Parent = _ContentView.Parent;
			}
			Updatevisiblity();
		}

		/// <summary>
		/// destroy the whole grip, used when closing the editor
		/// </summary>
		public void Destroy()
		{
			// destroy canva link
			_ContentView.SelectionCanva = null;

			// events
			_ContentView.VisibleChanged -= new EventHandler(ControlView_VisibleChanged);

			// remove from parent
			foreach (SelectionRectangle rect in SelectionRectangles)
				if (rect.Parent != null)
					rect.Parent.Controls.Remove(rect);
			// clean
			TopInner = null;
			LeftInner = null;
			BottomInner = null;
			RightInner = null;
			SelectionRectangles = null;
			if (MovingInner != null)
			{
				MovingInner.Parent.Controls.Remove(MovingInner);
				MovingInner = null;
			}
			_ContentView = null;
		}

		/// <summary>
		/// make the canvases visible top
		/// </summary>
		public void BringSelectionToFront()
		{
			foreach (SelectionRectangle rect in SelectionRectangles)
				rect.BringToFront();
		}
		#endregion

		#region events
		private void ControlView_VisibleChanged(object sender, EventArgs e)
		{
			Updatevisiblity();
		}
		#endregion

		#region visibility
		public bool Visibility
		{
			get
			{ return _Visibility; }
			set
			{
				_Visibility = value;
				Updatevisiblity();
			}
		}
		
		// visibility changed
		public void Updatevisiblity()
		{
			// visible
			bool show = _Visibility;
			if (show && !_ContentView.Visible)
				show = false;
			// The grip stays hidden in ControlLayout view even when the element is visible and
			// selected.
			if (_ContentView.ReportView != null && _ContentView.ReportView.ViewStyle == ViewStyleEnum.ControlLayout)
				show = false;

			// update children
			foreach (SelectionRectangle rect in SelectionRectangles)
				rect.Visible = show;
		}
		#endregion
	}
}
