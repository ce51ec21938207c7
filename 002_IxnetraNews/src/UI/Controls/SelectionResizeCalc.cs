using System;
using System.Drawing;

namespace Ixnetra.News.UI.Controls
{
	/// <summary>
	/// Used when creating , moving or resizing a control
	/// When the the user is playing with the visual selection grip , calculations are done here
	/// </summary>
	internal class SelectionResizeCalc
	{
		/// <summary>
		/// The target rect is the fake control formed by the grip while it's moving around
		/// Called by the SelectionView when it's moving the canvas
		/// </summary>
		public static Rectangle CalculateTargetRect(Rectangle TargetRect , MouseAction Action)
		{
			// move
			if (Action.Type == MouseActionTypeEnum.Move || Action.Type == MouseActionTypeEnum.Clone)
			{
				Rectangle rect = TargetRect;
				// Move and Clone only translate by the mouse delta; the size is kept.
				rect.Offset(Action.EndPoint.X - Action.StartPoint.X , Action.EndPoint.Y - Action.StartPoint.Y );
				return rect;
			}

            // draw
			int OffsetLeft = 0;
			int OffsetTop = 0;

			int offsetWidth , offsetHeight;
			// The mouse delta is scaled by the target-to-control size ratio, so a 20-pixel drag on
			// a 100-wide control with a 200-wide target changes the width by 40.
			float ratioHor = (float)(Action.EndPoint.X - Action.StartPoint.X) / Action.Control.Width;
            float ratioVer = (float)(Action.EndPoint.Y - Action.StartPoint.Y) / Action.Control.Height;
			offsetWidth = (int)((float)ratioHor * TargetRect.Width);
            offsetHeight = (int)((float)ratioVer * TargetRect.Height);

			// horizontal
		    if (Action.Corner == MouseActionCornerEnum.Undefined || Action.Corner == MouseActionCornerEnum.TopLeft || Action.Corner == MouseActionCornerEnum.BottomLeft )
			{
				// left
				if (-TargetRect.Width + offsetWidth > 0)
				{
					OffsetLeft = TargetRect.Width;
					offsetWidth = -TargetRect.Width * 2 + offsetWidth;
				}
				else
				{
					OffsetLeft = offsetWidth;
					offsetWidth = -offsetWidth;
				}
			}
			else
			{
				// right
				if (TargetRect.Width + offsetWidth < 0)
				{
					OffsetLeft = TargetRect.Width + offsetWidth;
					offsetWidth = -(2 * TargetRect.Width + offsetWidth);
				}
			}

			// vertical
			if (Action.Corner == MouseActionCornerEnum.TopLeft || Action.Corner == MouseActionCornerEnum.TopRight )
			{
				// top
				if (-TargetRect.Height + offsetHeight > 0)
				{
					OffsetTop = TargetRect.Height;
					offsetHeight = -TargetRect.Height * 2 + offsetHeight;
				}
				else
				{
					OffsetTop = offsetHeight;
					offsetHeight = -offsetHeight;
				}
			}
			else
			{
				// bottom
				if (TargetRect.Height + offsetHeight < 0)
				{
					OffsetTop = TargetRect.Height + offsetHeight;
					offsetHeight = -(2 * TargetRect.Height + offsetHeight);
				}
			}

			// create
			if (Action.Type == MouseActionTypeEnum.Create || Action.Type == MouseActionTypeEnum.Resize || Action.Type == MouseActionTypeEnum.ResizeH)
			{
				if (OffsetLeft != 0)
					TargetRect.Location = new Point(TargetRect.Left + OffsetLeft, TargetRect.Top);
				TargetRect.Size = new Size(TargetRect.Width + offsetWidth, TargetRect.Height);
			}

			// height
			if (Action.Type == MouseActionTypeEnum.Create || Action.Type == MouseActionTypeEnum.Resize || Action.Type == MouseActionTypeEnum.ResizeV)
			{
				if (OffsetTop != 0)
					TargetRect.Location = new Point(TargetRect.Left, TargetRect.Top + OffsetTop);
				TargetRect.Size = new Size(TargetRect.Width , TargetRect.Height + offsetHeight);
			}
			return TargetRect;
		}

		/// <summary>
		/// Calculate if a rect is in a specific pageView
		/// </summary>
		public static int PointsInPage(PageView PageView , Rectangle rectScreen)
		{
			// The score counts only the top-left, top-middle and top-right points, so it ranges
			// from 0 to 3.
			Rectangle targetRect = PageView.PageContent.RectangleToScreen(new Rectangle(PageView.PageContentLocation , PageView.PageContentSize));
			int points = 0;
			if (targetRect.Contains(rectScreen.Location))
				points ++;
			if (targetRect.Contains(rectScreen.Left + rectScreen.Width / 2, rectScreen.Top))
				points ++;
			if ( targetRect.Contains(rectScreen.Left + rectScreen.Width , rectScreen.Top))
				points ++;
			return points;
		}

		/// <summary>
		/// Called when the user drops a valid control To Move in the page, to find the nearest one.
		/// return a valid pageView where the move should land
		/// </summary>
		public static PageView ValidPageForTarget(BaseControlView _ContentView , Rectangle TargetRect)
		{
			// calculate targetArray Screen
			Rectangle TargetScreenRect = _ContentView.PageView.PageContent.RectangleToScreen(TargetRect);
			PageView CurrentPageView = _ContentView.PageView;
			PageView ValidPageView = CurrentPageView;
			// calculate which pageView the control overlaps the most
			int greatestSection = 0;
			if (_ContentView.ReportView.PageViews.Contains(CurrentPageView))
				greatestSection = PointsInPage(CurrentPageView, TargetScreenRect);
			// Other pages are searched only when fewer than two of those top points fall on the
			// current page.
			if (greatestSection < 2)
				foreach (PageView PageView in _ContentView.ReportView.PageViews)
				{
					int pointsInPage = PointsInPage(PageView , TargetScreenRect);
					if (pointsInPage > greatestSection)
					{
						greatestSection = pointsInPage;
						ValidPageView = PageView;
						// The score never exceeds 3, so this early break is never reached; the
						// loop always runs over every page.
						if (greatestSection >= 5)
							break;
					}
				}
			// return the most valid page
			return ValidPageView;
		}
	}
}
