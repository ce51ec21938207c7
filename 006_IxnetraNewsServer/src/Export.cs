using System.Xml.Serialization;

using Ixnetra.News.Exceptions;
using Ixnetra.News.Entities;
using Ixnetra.News.Entities.Reporting;
using Ixnetra.News.Entities.Reporting.Layout;
using Ixnetra.News.Server.Persistance;


namespace Ixnetra.News.Server
{
	/// <summary>
	/// Holds no state or behaviour; creating an instance has no effect.
	/// </summary>
	public class Export
	{
		public Export()
		{
		}
	}
}
