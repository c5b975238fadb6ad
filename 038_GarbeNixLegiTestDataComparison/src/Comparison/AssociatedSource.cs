namespace GarbeNix.LegiTest.DataComparison.Comparison
{
    /// <summary>
    /// The side of a comparison a row or grid belongs to. The left grid holds the expected rows,
    /// the right grid the actual rows.
    /// </summary>
    public enum AssociatedSource
    {
        Left,
        Right,
        Both,

        Expected = Left,
        Actual = Right,
        LeftGrid = Left,
        RightGrid = Right
    }
}
