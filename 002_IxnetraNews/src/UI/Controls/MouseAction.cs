using System;
using System.Drawing;
using Ixnetra.News.UI;

namespace Ixnetra.News.UI.Controls
{
	/// <summary>
	/// Interaction between mouse actions and a control.
	/// </summary>
	public class MouseAction
	{
		/// <summary>
		/// Every field except Type is left at its default until the caller sets it.
		/// </summary>
		public MouseActionTypeEnum Type;

		public Point StartPoint;
		public Point EndPoint;

		public BaseControlView Control;
		
		public MouseActionCornerEnum Corner;

		public MouseAction(MouseActionTypeEnum type)
		{
			this.Type = type;
		}

		/// <summary>
		/// Runs the drag while the left button stays down (any other button does nothing): the
		/// action is the report view's active one, and each mouse move sets EndPoint and lets every
		/// selection frame preview its control's new rectangle. A create first adds a control of
		/// the report view's creating type, hidden and selected, to the page under StartPoint.
		/// Escape (the view's Cancelled flag) drops the drag; otherwise on release each selected
		/// control takes its previewed rectangle, on the page it mostly falls on in page layout,
		/// and a created control is shown.
		/// </summary>
		public void StartDrag(System.Windows.Forms.MouseButtons Button, ReportView View)
		{
			if (Button != System.Windows.Forms.MouseButtons.Left)
				return;

			float zoom = View.Zoom;
			BaseControl created = null;
			if (this.Type == MouseActionTypeEnum.Create)
			{
				PageView page = View.PageFromPoint(View.PointToClient(this.StartPoint));
				if (page == null || View.TypeCreating == null)
					return;
				created = (BaseControl)Activator.CreateInstance(View.TypeCreating);
				Point pt = page.PageContent.PointToClient(this.StartPoint);
				int minSize = (int)(15 * zoom);
				created.Location = new PageLayout.PointUnit(
					View.Converter.PixelToUnitX((pt.X - page.PageContentLocation.X) / zoom),
					View.Converter.PixelToUnitY((pt.Y - page.PageContentLocation.Y) / zoom));
				created.Size = new PageLayout.SizeUnit(View.Converter.PixelToUnitX(minSize / zoom), View.Converter.PixelToUnitY(minSize / zoom));
				page.Content.Controls.Add(created, true);
				View.Content.ActiveSelection.Controls.Add(created, false);
				foreach (BaseControlView view in page.ControlViews)
					if (view.Content == created)
						this.Control = view;
			}

			View.ActiveMouseAction = this;
			View.Cancelled = false;
			this.EndPoint = this.StartPoint;
			while ((System.Windows.Forms.Control.MouseButtons & Button) != 0 && !View.Cancelled)
			{
				System.Windows.Forms.Application.DoEvents();
				Point position = System.Windows.Forms.Control.MousePosition;
				if (position != this.EndPoint)
				{
					this.EndPoint = position;
					foreach (SelectionView sview in View.SelectionViews)
						sview.Changing();
				}
				System.Threading.Thread.Sleep(10);
			}

			if (!View.Cancelled)
			{
				foreach (SelectionView sview in (System.Collections.ArrayList)View.SelectionViews.Clone())
				{
					BaseControlView view = sview.ContentView;
					Rectangle target = SelectionResizeCalc.CalculateTargetRect(new Rectangle(view.Left, view.Top, view.Width, view.Height), this);
					int minSize = (int)(15 * zoom);
					if (target.Width < minSize) target.Width = minSize;
					if (target.Height < minSize) target.Height = minSize;
					PageView page = view.PageView;
					if (View.ViewStyle == ViewStyleEnum.PageLayout)
					{
						page = SelectionResizeCalc.ValidPageForTarget(view, target);
						target = page.PageContent.RectangleToClient(view.PageView.PageContent.RectangleToScreen(target));
					}
					PageLayout.PointUnit location = new PageLayout.PointUnit(
						View.Converter.PixelToUnitX((target.Left - page.PageContentLocation.X) / zoom),
						View.Converter.PixelToUnitY((target.Top - page.PageContentLocation.Y) / zoom));
					view.Content.Size = new PageLayout.SizeUnit(View.Converter.PixelToUnitX(target.Width / zoom), View.Converter.PixelToUnitY(target.Height / zoom));
					if (page != view.PageView)
						view.Content.MoveToPage(page.Content, location);
					else
						view.Content.Location = location;
				}
			}

			// the finished action stays the view's active one, as None: selection frames read it
			// whenever the view changes
			this.Type = MouseActionTypeEnum.None;
			foreach (SelectionView sview in View.SelectionViews)
				sview.Changing();

			if (created != null)
			{
				if (View.Cancelled)
					created.Page.Controls.Remove(created);
				else
					created.internalRaiseNotify(NotifyEnum.CONTROL_CREATE);
			}
		}
		
	}
}
