using System;
using System.Drawing;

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
		
	}
}
