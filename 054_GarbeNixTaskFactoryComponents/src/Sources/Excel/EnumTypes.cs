namespace GarbeNix.TaskFactory.Components.Sources.Excel
{
    /// <summary>
    /// Selects whether a spreadsheet area is addressed by a region or by a named range.
    /// </summary>
    public enum RegionMode
    {
        Region,
        NamedRange
    }

    /// <summary>
    /// Possible formats to save the data in the spreadsheet
    /// </summary>
    public enum OutputFormatStyle
    {
        /// <summary>
        /// Values from the source will be formatted to the excel cell
        /// </summary>
        Formatted = 0x00,

        /// <summary>
        /// Values from the source will be saved as raw values in the cell
        /// </summary>
        RawValue = 0x01,

        /// <summary>
        /// Values from the source will be saved as formulas in the cell
        /// </summary>
        Formula = 0x02
    }
}
