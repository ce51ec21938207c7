namespace Ixnetra.News.Olap
{
	///<Summary>Dimension type values</Summary>
	public sealed class DimensionType
	{
		///<Summary>DimensionType Unknown</Summary>
		public static readonly int Unknown = 0;
		///<Summary>DimensionType Time</Summary>
		public static readonly int Time = 1;
		///<Summary>DimensionType Measures</Summary>
		public static readonly int Measures = 2;
		///<Summary>DimensionType Other</Summary>
		public static readonly int Other = 3;
	}
}
