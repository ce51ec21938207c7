/*
 * Declares a class with no members beyond an empty constructor.
 */
using System.Xml.Serialization;

using Ixnetra.News.Entities;
using Ixnetra.News.Server.Persistance;


namespace Ixnetra.News.Server
{
	public class Export
	{
		public Export()
		{
		}
	}
}
