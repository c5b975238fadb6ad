namespace GarbeNix.LegiTest.DataComparison.Aggregation
{
    /// <summary>
    /// The aggregate taken over a column.
    /// </summary>
    public enum AggregationType
    {
        Min,
        Max,
        Sum,
        Average,
        Count,
        CountDistinct
    }
}
