using Ixnetra.News.Entities;

namespace Ixnetra.News.Olap.Helper
{
    public enum MemberType
    {
        /// <summary>
        /// Usual member corresponding to a storage dimension
        /// </summary>
        Standard = 0,
        /// <summary>
        /// Used to create a new root for the pivots
        /// </summary>
        MemoryRoot = 1,
        /// <summary>
        /// Label only
        /// </summary>
        LabelOnly = 2,
        /// <summary>
        /// Member with a formula
        /// </summary>
        Calculated = 3,
        /// <summary>
        /// An alias to another member
        /// </summary>
        Shadow = 4,
        CalculatedMember = Calculated,
        ShadowMember = Shadow,
        GenericMember = MemoryRoot,
        TotalCalculated = 5,
        All,
        Cross,
        BaseMember,
        DerivedMember,
        Measure
    }

    /// <summary>
    /// Number to represent the types understood dimension (Time, Standard, Measures, etc)
    /// </summary>
    public enum DimensionTypeEnum
    {
        /// <summary>
        /// CUBE is 100, apart from the dimension kinds.
        /// </summary>
        ATTRIBUTE = 0,
        TIME = 1,
        MEASURE = 2,
        STANDARD = 3,
        CUBE = 100,
        TimeDimension,
        StandardDimension,
        GeographicDimension,
        MeasureDimension,
        NoCubeMembers,
        News_CubesDimension,
        Accounts,
        Time
    }
}
