/*
 * Opens an entity type's table with the storage kind and connection string from GlobalSettings.
 */
using System;

namespace Ixnetra.News.Server.Persistance
{
	public class GlobalTable
	{
		public static ITable Table(Type tableType)
		{
			return Ixnetra.News.Server.Persistance.Table.Open(GlobalSettings.ConnectionType, GlobalSettings.ConnectionString, tableType);
		}
	}
}
