namespace GarbeNix.LegiTest.DataComparison.Comparison
{
    /// <summary>
    /// Order of the keys of a left and a right row.
    /// </summary>
    public enum KeyComparisonResult
    {
        Equal,
        LeftIsGreater,
        RightIsGreater
    }
}
