using System;

namespace Ixnetra.News.Server
{
	/// <summary>
	/// OLE DB for OLAP schema rowset GUIDs (DBSCHEMA_CATALOGS, MDSCHEMA_*) as Guid values, the form
	/// IDbConnection.GetOleDbSchemaTable takes; the values are the strings of Olap.SchemaGuid.
	/// </summary>
	public sealed class SchemaGuid
	{
		public static readonly Guid Catalogs			= new Guid(Olap.SchemaGuid.Catalogs);
		public static readonly Guid Cubes				= new Guid(Olap.SchemaGuid.Cubes);
		public static readonly Guid Dimensions			= new Guid(Olap.SchemaGuid.Dimensions);
		public static readonly Guid Hierarchies			= new Guid(Olap.SchemaGuid.Hierarchies);
		public static readonly Guid Levels				= new Guid(Olap.SchemaGuid.Levels);
		public static readonly Guid Measures			= new Guid(Olap.SchemaGuid.Measures);
		public static readonly Guid MemberProperties	= new Guid(Olap.SchemaGuid.MemberProperties);
		public static readonly Guid Members				= new Guid(Olap.SchemaGuid.Members);
		public static readonly Guid Sets				= new Guid(Olap.SchemaGuid.Sets);
	}
}
