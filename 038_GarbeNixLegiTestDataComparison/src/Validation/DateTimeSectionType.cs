namespace GarbeNix.LegiTest.DataComparison.Validation
{
    /// <summary>
    /// Unit of a date/time tolerance entered in the validation manifest editor.
    /// </summary>
    public enum DateTimeSectionType
    {
        Millisecond,
        Second,
        Minute,
        Hour,
        Day
    }
}
