/*
 * String constants for the GUIDs that identify schema rowsets, one per kind of metadata or server
 * information. All are hyphenated GUID text without braces. The class is sealed and holds only
 * const members, so callers use SchemaGuid.Cubes and similar names directly. Const values are
 * compiled into every assembly that uses them, so a changed value only takes effect after those
 * assemblies are rebuilt.
 */
namespace Ixnetra.News.Olap
{
	//
	// Schema Guids from OLE-DB for OLAP specifcation
	//
	public sealed class SchemaGuid
	{
		/// <summary>
		/// Rowsets for catalogs, cubes, tables, columns and provider types.
		/// </summary>
		public const string Catalogs						= "C8B52211-5CF3-11CE-ADE5-00AA0044773D";
		public const string Columns							= "C8B52214-5CF3-11CE-ADE5-00AA0044773D";
		public const string Cubes							= "C8B522D8-5CF3-11CE-ADE5-00AA0044773D";
		public const string ProviderTypes					= "C8B5222C-5CF3-11CE-ADE5-00AA0044773D";
		public const string Tables							= "C8B52229-5CF3-11CE-ADE5-00AA0044773D";

		// MetaData Guids
		// Adomd.NET Reference:
		// http://msdn2.microsoft.com/en-us/library/ms123461.aspx

		public const string Dimensions						= "C8B522D9-5CF3-11CE-ADE5-00AA0044773D";
		/// <summary>
		/// Together with Dimensions these describe the cube structure: hierarchies, levels,
		/// measures, member properties and members.
		/// </summary>
		public const string Hierarchies						= "C8B522DA-5CF3-11CE-ADE5-00AA0044773D";
		public const string Levels							= "C8B522DB-5CF3-11CE-ADE5-00AA0044773D";
		public const string Measures						= "C8B522DC-5CF3-11CE-ADE5-00AA0044773D";
		public const string MemberProperties				= "C8B522DD-5CF3-11CE-ADE5-00AA0044773D";
		public const string Members							= "C8B522DE-5CF3-11CE-ADE5-00AA0044773D";

		// in .NET 3.0, for MetaData defnitions
		public const string Functions						= "A07CCD07-8148-11D0-87BB-00C04FC33942";
		/// <summary>
		/// Actions and Sets share one prefix with Functions, and only the first block differs.
		/// </summary>
		public const string Actions							= "A07CCD08-8148-11D0-87BB-00C04FC33942";
		public const string Sets							= "A07CCD0B-8148-11D0-87BB-00C04FC33942"; // OLE/DB for OLAP 1.1

		// in .NET 3.5, for SessionID
		public const string Instances						= "20518699-2474-4c15-9885-0E947EC7A7E3";
		public const string Kpis							= "2AE44109-ED3D-4842-B16F-B694D1CB0E3F";
		/// <summary>
		/// Some values here and further down contain lowercase hex letters, so comparing them as
		/// plain strings depends on case. Parsing them with Guid avoids that.
		/// </summary>
		public const string MeasureGroups					= "E1625EBF-FA96-42fd-BEA6-DB90ADAFD96B";

		// MDX Command text (see http://msdn2.microsoft.com/en-us/library/ms126079.aspx)
		public const string Commands						= "A07CCD09-8148-11D0-87BB-00C04FC33942";

		//
		// Data Mining
		// http://sqlcat.com/sqlcat/b/technicalnotes/archive/2008/05/15/ssas-2008-dmsource-vs-discoverdmsource.aspx
		// 

		public const string MiningServices					= "3ADD8A95-D8B9-11D2-8D2A-00E029154FDE";
		/// <summary>
		/// The mining constants describe data mining services, models, structures and their
		/// columns.
		/// </summary>
		public const string MiningServiceParameters			= "3ADD8A75-D8B9-11D2-8D2A-00E029154FDE";
		public const string MiningFunctions					= "3ADD8A79-D8B9-11D2-8D2A-00E029154FDE";
		public const string MiningModelContent				= "3ADD8A76-D8B9-11D2-8D2A-00E029154FDE"; // deprecated
		public const string MiningModelXml					= "4290B2D5-0E9C-4AA7-9369-98C95CFD9D13";
		/// <summary>
		/// This has the same value as MiningModelXml, so mapping a GUID back to a name cannot tell
		/// the two apart.
		/// </summary>
		public const string MiningModelContentPMML			= "4290B2D5-0E9C-4AA7-9369-98C95CFD9D13"; // deprecated
		public const string MiningModels					= "3ADD8A77-D8B9-11D2-8D2A-00E029154FDE";
		public const string MiningColumns					= "3ADD8A78-D8B9-11D2-8D2A-00E029154FDE";
		public const string MiningStructures				= "883269F3-0CAD-462f-B6F5-E88A72418C4B";
		public const string MiningStructureColumns			= "9952E836-BFBF-4D1F-8535-9B67DBD9DDFE";

		// OLEDB:
		public const string DataSources						= "06C03D41-F66D-49F3-B1B8-987F7AF4CF18";
		/// <summary>
		/// Rowsets for data sources and for XMLA properties.
		/// </summary>
		public const string XmlaProperties					= "4B40ADFB-8B09-4758-97BB-636E8AE97BCF";

		// 
		// Syntax of this Guid is incompatible with other schemas and rowsets. Don't use with Discover.
		// http://tiny.ms/3md
		public const string SchemaRowsets					= "EEA0302B-7922-4992-8991-0E605D0E5593";

		/// <summary>
		/// Enumerators, Keywords and Literals are further provider-information rowsets.
		/// </summary>
		public const string Enumerators						= "55A9E78B-ACCB-45B4-95A6-94C5065617A7";
		public const string Keywords						= "1426C443-4CDD-4A40-8F45-572FAB9BBAA1";
		public const string Literals						= "C3EF5ECB-0A07-4665-A140-B075722DBDC2";

		public const string XmlMetadata						= "3444B255-171E-4cb9-AD98-19E57888A75F";
	
		// XMLAD Guids

		public const string Traces							= "A07CCD1A-8148-11D0-87BB-00C04FC33942";
		/// <summary>
		/// The remaining constants cover traces and live server state, such as memory, jobs, locks,
		/// connections, sessions, transactions and performance counters.
		/// </summary>
		public const string TraceDefinitionProviderInfo		= "A07CCD1B-8148-11D0-87BB-00C04FC33942";
		public const string TraceColumns					= "A07CCD18-8148-11D0-87BB-00C04FC33942";
		public const string TraceEventCategories			= "A07CCD19-8148-11D0-87BB-00C04FC33942";
		public const string MemoryUsage						= "A07CCD21-8148-11D0-87BB-00C04FC33942";
		public const string JobProgress						= "A07CCD22-8148-11D0-87BB-00C04FC33942";
		public const string MemoryGrant						= "A07CCD23-8148-11D0-87BB-00C04FC33942";
		public const string Locks							= "A07CCD24-8148-11D0-87BB-00C04FC33942";
		public const string Connections						= "A07CCD25-8148-11D0-87BB-00C04FC33942";
		public const string Sessions						= "A07CCD26-8148-11D0-87BB-00C04FC33942";
		public const string Jobs							= "A07CCD27-8148-11D0-87BB-00C04FC33942";
		public const string Transactions					= "A07CCD28-8148-11D0-87BB-00C04FC33942";
		public const string PerformanceCounters				= "A07CCD2E-8148-11D0-87BB-00C04FC33942";
	}
}
