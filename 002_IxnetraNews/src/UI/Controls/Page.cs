using System;
using System.Drawing;
using System.Windows;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace Ixnetra.News.UI.Controls
{
	/// <summary>
	/// Defines a page of a News document.
	/// </summary>
	[ Serializable() ]
	public class Page : BaseElement
	{
		/// <summary>
		/// Instance of the Report this page belong to.
		/// </summary>
		private Report _Report;
		/// <summary>
		/// Number of the page.
		/// </summary>
		private int _Number;
		/// <summary>
		/// Collection of controls of the page.
		/// </summary>
		[ DoNotSave() ]
		public ControlsCollection Controls;
		/// <summary>
		/// Margins of the page.
		/// </summary>
		private PageLayout.PageMargins _margins;

		/// <summary>
		/// Instance of the Report this page belongs to.
		/// </summary>
		[ DoNotSave() ]
		public Report Report
		{
			get { return this._Report; }
		}

		public override short Version
		{
			// Constant reported for this element type.
			get { return 100; }
		}

		/// <summary>
		/// Orientation of the paper of the page.
		/// </summary>
		public PageLayout.PageOrientationEnum PaperOrientation
		{
			get
			{
				return this._PaperOrientation;
			}

			set
			{
				this._PaperOrientation = value;
				// Orientation changes are broadcast as PAGE_RESIZE, which Control_Notify turns
				// into CONTROL_MOVE for every control.
				this.RaiseNotify( NotifyEnum.PAGE_RESIZE );
			}
		}

		/// <summary>
		/// Number of the page.
		/// </summary>
		[ DoNotSave() ]
		public int Number
		{
			get { return this._Number; }
		}

		/// <summary>
		/// Number used internally by the business logic.
		/// </summary>
		internal int internalNumber
		{
			// Number is read-only publicly; only this setter changes it and raises PAGE_CHANGED.
			get { return this._Number; }
			set
			{
				this._Number = value;
				this.RaiseNotify( NotifyEnum.PAGE_CHANGED );
			}
		}

		/// <summary>
		/// Class that defines the page's margins.
		/// </summary>
		public PageLayout.PageMargins Margins
		{
			get { return this._margins; }
		}

		private PageLayout.PageOrientationEnum _PaperOrientation = PageLayout.PageOrientationEnum.Portrait;

		internal Page( Report Report ) 
		{
			this._Report = Report;
			// Margins are not stored per page; PageMargins reads them from the owning report.
			this._margins = new PageLayout.PageMargins( this );
			// The handler is attached before Controls is created.
			this.Notify += new BaseElement.NotifyDelegate( Control_Notify );
			Controls = new ControlsCollection( this );
		}

		#region Notification
		internal void Control_Notify( NotifyEnum Notification )
		{
			// Notifications not listed in the switch are ignored; with no controls nothing is
			// forwarded.
			foreach ( BaseControl Control in this.Controls )
			{
				switch ( Notification )
				{ 
					case NotifyEnum.CONTROL_CREATE:
					case NotifyEnum.PAGE_VIEW_CHANGED:
						Control.internalRaiseNotify( Notification );
						break;
					case NotifyEnum.PAGE_RESIZE:
						Control.internalRaiseNotify( NotifyEnum.CONTROL_MOVE );
						break;
				}
			}
		}
		#endregion

		#region internalMove
		internal void NegotiateMove( BaseControl control, PageLayout.UnitX offsetX, PageLayout.UnitY offsetY ) 
		{ 
			// Offsets are relative to the control's current Left and Top, in units, not pixels.
			control.Location = new PageLayout.PointUnit( control.Left + offsetX, control.Top + offsetY);
		}
		internal void NegotiateSize( BaseControl control, PageLayout.UnitX width, PageLayout.UnitY height )
		{
			control.Size = new PageLayout.SizeUnit( width, height );
		}
		#endregion

	}
}
