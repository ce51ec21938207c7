using System;
using System.Xml.Serialization;

namespace Ixnetra.News.PageLayout
{
	#region ReportMargins
	/// <summary>
	/// Class that implements the report's margins.
	/// </summary>
	[ Serializable() ]
	public class ReportMargins
	{
		private UnitY _top;
		private UnitX _left;
		private UnitY _bottom;
		private UnitX _right;
		/// <summary>
		/// Instance of the report which the margins belong to.
		/// </summary>
		private Ixnetra.News.UI.Controls.Report _report;


		/// <summary>
		/// Parameter order is left, top, right, bottom; the setters raise no notification.
		/// </summary>
		internal ReportMargins( Ixnetra.News.UI.Controls.Report report, UnitX LeftMargin, UnitY TopMargin, UnitX RightMargin, UnitY BottomMargin) 
		{
			this._left = LeftMargin;
			this._top = TopMargin;
			this._right = RightMargin;
			this._bottom = BottomMargin;
			this._report = report;
		}

		/// <summary>
		/// Every margin starts at 0 units.
		/// </summary>
		internal ReportMargins( Ixnetra.News.UI.Controls.Report report ) : this( report, new UnitX(0), new UnitY(0), new UnitX(0), new UnitY(0) ) {}

		/// <summary>
		/// Top margin value (in units).
		/// </summary>
		public UnitY Top 
		{
			get { return this._top; }
			set
			{ 
				this._top = value;
			}
		}
		/// <summary>
		/// Left margin value (in units).
		/// </summary>
		public UnitX Left 
		{
			get { return this._left; }
			set
			{
				this._left = value;
			}
		}
		/// <summary>
		/// Bottom margin value (in units).
		/// </summary>
		public UnitY Bottom 
		{
			get { return this._bottom; }
			set
			{
				this._bottom = value;
			}
		}
		/// <summary>
		/// Right margin value (in units).
		/// </summary>
		public UnitX Right 
		{
			get { return this._right; }
			set
			{
				this._right = value;
			}
		}

	}
	#endregion

	#region PageMargins
	/// <summary>
	/// Class that implements the page's margins.
	/// </summary>
	[ Serializable() ]
	public class PageMargins
	{
		private Ixnetra.News.UI.Controls.Page _page;
		/// <summary>
		/// Holds only the page; each getter reads Report.Margins live, so the page must already
		/// have a report set.
		/// </summary>
		internal PageMargins( Ixnetra.News.UI.Controls.Page page ) 
		{
			this._page = page;
		}
		/// <summary>
		/// Top margin value (in units).
		/// </summary>
		public UnitY Top 
		{
			get { return this._page.Report.Margins.Top; }
		}
		/// <summary>
		/// Left margin value (in units).
		/// </summary>
		public UnitX Left 
		{
			get { return this._page.Report.Margins.Left; }
		}
		/// <summary>
		/// Bottom margin value (in units).
		/// </summary>
		public UnitY Bottom 
		{
			get { return this._page.Report.Margins.Bottom; }
		}
		/// <summary>
		/// Right margin value (in units).
		/// </summary>
		public UnitX Right 
		{
			get { return this._page.Report.Margins.Right; }
		}
	}
	#endregion
}
