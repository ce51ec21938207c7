#region Imports...

    using System;

#endregion

namespace Ixnetra.News.Server.Data
{
	/// <summary>
	/// Summary description for LargeEntityAttribute.
	/// </summary>
	/// <version name="1.0" date="27/11/2007">Inicial implementation.</version>
    [AttributeUsage( AttributeTargets.Class, Inherited=true, AllowMultiple=false)]
	public class LargeEntityAttribute : Attribute
	{
		/// <summary>
		/// Marker attribute with no data. It is inherited by subclasses and allowed at most once
		/// per class.
		/// </summary>
		public LargeEntityAttribute()
		{
		}
	}
}
