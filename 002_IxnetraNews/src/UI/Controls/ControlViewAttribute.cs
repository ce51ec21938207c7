namespace Ixnetra.News.UI.Controls
{
	using System;

	/// <summary>
	/// Links an element to the type of the view that displays it.
	/// </summary>
	[AttributeUsage(AttributeTargets.All, Inherited=true, AllowMultiple=true)]
	public class ControlViewAttribute : Attribute
	{
		System.Type _ControlType;
		/// <summary>
		/// AllowMultiple lets one element list several view types, one per attribute.
		/// </summary>
		public ControlViewAttribute( System.Type ControlViewType ) : base()
		{
			_ControlType = ControlViewType;
		}

		public System.Type ControlType
		{
			get {return _ControlType;}
		}
	}
}
