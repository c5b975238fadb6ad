namespace GarbeNix.LegiTest.DataComparison.Comparison
{
    /// <summary>
    /// Result of comparing two values.
    /// </summary>
    public enum ValueComparisonResult
    {
        Equal,
        WithinTolerance,
        NotEqual
    }
}
