namespace GarbeNix.LegiTest.DataComparison.Comparison
{
    /// <summary>
    /// How two values are compared (ValueComparerFactory holds one comparer per value type and comparison type).
    /// </summary>
    public enum ValueComparisonType
    {
        ExactValue,
        WithinPercentageTolerance,
        WithinFixedTolerance,
        StringMatch,
        NotEqual,
        LessThan,
        LessThanOrEqualTo,
        GreaterThan,
        GreaterThanOrEqualTo
    }
}
