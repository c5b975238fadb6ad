namespace GarbeNix.LegiTest.DataComparison.Comparison
{
    /// <summary>
    /// A left column paired with a right column (key, comparison and aggregate mappings).
    /// </summary>
    public interface IPairedColumnEntry
    {
        int LeftColumnIndex { get; }

        int RightColumnIndex { get; }

        string LeftColumnName { get; }

        string RightColumnName { get; }

        bool IsInvalid { get; set; }
    }
}
