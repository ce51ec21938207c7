using System;

namespace Ixnetra.News.Server
{
	/// <summary>
	/// Custom method attribute
	/// </summary>
	[AttributeUsage(AttributeTargets.Method, 
		Inherited = true, AllowMultiple = false)]
	public class DoNotCompress : Attribute
	{

		// Constructor.
		public DoNotCompress()
		{
		}
	}
}
