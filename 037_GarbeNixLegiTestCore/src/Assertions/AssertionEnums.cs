/*
 * Enumerations for assertion settings: where a compared file or value comes from, and which
 * comparison or tolerance mode and scalar type apply.
 */
namespace GarbeNix.LegiTest.Core.Assertions
{
    public enum ComparableFileSource
    {
        TestAsset = 0,
        File = 1,
    }

    public enum ComparableValueSource
    {
        StaticValue = 0,
        Resource = 1,
    }

    /// <summary>
    /// Unlike ScalarEqualityType, this set adds the ordering modes LessThan and GreaterThan.
    /// </summary>
    public enum IntegerComparisonMode
    {
        Equal = 0,
        NotEqual = 1,
        LessThan = 2,
        GreaterThan = 3,
        WithinPercentageTolerance = 4,
        WithinFixedTolerance = 5,
    }

    public enum ScalarComparisonType
    {
        Boolean = 0,
        DateTime = 1,
        Decimal = 2,
        FloatingPoint = 3,
        Guid = 4,
        Integer = 5,
        Text = 6,
    }

    /// <summary>
    /// The explicit numbers fix each member's integer value, so reordering the members does not
    /// change it.
    /// </summary>
    public enum ScalarEqualityType
    {
        Equal = 0,
        NotEqual = 1,
        WithinPercentageTolerance = 2,
        WithinFixedTolerance = 3,
    }
}
