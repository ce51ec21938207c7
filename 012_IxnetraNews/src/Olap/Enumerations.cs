using System;

namespace Ixnetra.News.Olap
{
	/// <summary>
	/// Node type tags
	/// </summary>
	[Serializable]
	public enum NodeType
	{
		/// <summary>
		/// Kind of a node inside a report tree.
		/// </summary>
		NodeTypeRoot = 0,
		NodeTypeBranch = 1,
		NodeTypeLeaf = 2
	}

	/// <summary>
	/// Enumerates cube shema object types
	/// </summary>
	public enum SchemaObjectType
	{
		/// <summary>
		/// Dimension type
		/// </summary>
		ObjectTypeDimension = 1,
		/// <summary>
		/// Hierarchy type
		/// </summary>
		ObjectTypeHierarchy = 2,
		/// <summary>
		/// Level type
		/// </summary>
		ObjectTypeLevel = 3,
		/// <summary>
		/// Member type.
		/// </summary>
		ObjectTypeMember = 4,
		/// <summary>
		/// Measure type.
		/// </summary>
		ObjectTypeMeasure = 6,
		/// <summary>
		/// KPI type.
		/// </summary>
		ObjectTypeKpi = 7,
		/// <summary>
		/// Large set type
		/// </summary>
		ObjectTypeNamedSet = 8
	}

	/// <summary>
	/// Value 5 is not used here and in SchemaObjectType.
	/// </summary>
	internal enum InternalObjectType
	{
		/// <summary>
		/// Dimension type.
		/// </summary>
		InternalTypeDimension = 1,
		/// <summary>
		/// Hierarchy type.
		/// </summary>
		InternalTypeHierarchy = 2,
		/// <summary>
		/// Level type.
		/// </summary>
		InternalTypeLevel = 3,
		/// <summary>
		/// Member type.
		/// </summary>
		InternalTypeMember = 4,
		/// <summary>
		/// Measure type.
		/// </summary>
		InternalTypeMeasure = 6,
		InternalTypeKpi = 7,
		InternalTypeNamedSet = 8,
		/// <summary>
		/// Level property type
		/// </summary>
		InternalTypeLevelProperty = 9,
		/// <summary>
		/// Member property type
		/// </summary>
		InternalTypeMemberProperty = 10,
		/// <summary>
		/// Cube object type
		/// </summary>
		InternalTypeCube = 11,
		/// <summary>
		/// InternalMaxType is 10, below InternalTypeCube (11).
		/// </summary>
		InternalMaxType = 10
	}
}
