/*
 * A marker attribute with no data, allowed once per class and inherited by subclasses.
 */
using System;

namespace Ixnetra.News.Server.Persistance
{
	[ AttributeUsage(AttributeTargets.Class, Inherited=true, AllowMultiple= false)]
	public class LargeEntityAttribute : Attribute
	{
		public LargeEntityAttribute() : base()
		{

		}


	}
}
