namespace GarbeNix.Common.Sql.DataGrid.Formatting.DataFormats
{
    /// <summary>
    ///     Enumerates the types of binary formatting available.
    /// </summary>
    public enum DataFormatBinary
    {
        /// <summary>
        ///     Binary display without prefix. Classic.
        /// </summary>
        Classic = 0,

        /// <summary>
        ///     Binary display with 0x prefix.
        /// </summary>
        Hexadecimal
    }

    /// <summary>
    ///     Enumerates the types of bit formatting available.
    /// </summary>
    public enum DataFormatBit
    {
        /// <summary>
        ///     Bit display format using 'True' and 'False' text.
        /// </summary>
        TrueFalse = 0,

        /// <summary>
        ///     Bit display formtat using 1 or 0.
        /// </summary>
        OneZero
    }

    /// <summary>
    ///     Enumeration of all the possible DateTime data formats.
    /// </summary>
    public enum DataFormatDateTime
    {
        /// <summary>
        ///     Full date and time format.
        /// </summary>
        Full = 0,

        /// <summary>
        ///     Abbreviated date and time format.
        /// </summary>
        Abbreviated,

        /// <summary>
        ///     Short date with long time format.
        /// </summary>
        ShortDateLongTime,

        /// <summary>
        ///     Short date with short time format.
        /// </summary>
        ShortDateShortTime,

        /// <summary>
        ///     ISO date and time format.
        /// </summary>
        Iso,

        /// <summary>
        ///     ISO date and time format with separators.
        /// </summary>
        IsoSeparated
    }

    /// <summary>
    ///     Enumerates the types of formatting available for decimal values.
    /// </summary>
    public enum DataFormatDecimal
    {
        /// <summary>
        ///     Classic formatting displays as a non-separated decimal value.
        /// </summary>
        Default = 0,        //Classic

        /// <summary>
        ///     Normal formatting of a decimal value.
        /// </summary>
        Normal,

        /// <summary>
        ///     Standard formatting displays as a separated numeric decimal value.
        /// </summary>
        Separated
    }

    /// <summary>
    ///     Enumerates the types of data formatting available for float values.
    /// </summary>
    public enum DataFormatFloat
    {
        /// <summary>
        ///     Classic formatting displays as a non-separated float value.
        /// </summary>
        Default = 0,        //Classic

        /// <summary>
        ///     Normal formatting of a float value.
        /// </summary>
        Normal,

        /// <summary>
        ///     Standard formatting displays as a separated numberical float value.
        /// </summary>
        Separated,

        /// <summary>
        ///     Scientific notation is used in display the float value.
        /// </summary>
        Scientific
    }

    /// <summary>
    ///     Enumerates the types of data formatting available for int values.
    /// </summary>
    public enum DataFormatInt
    {
        /// <summary>
        ///     The 'normal' format tells the formatter to ignore any formatting options and any separators.
        /// </summary>
        Normal = 0,

        /// <summary>
        ///     The 'separated' format tells the formatter to honor separator which the formatter is to use to separate the numbers.
        /// </summary>
        Separated
    }

    /// <summary>
    ///     Enumerates the types of data formatting of NULL values in the grid.
    /// </summary>
    public enum DataFormatNull
    {
        /// <summary>
        ///     The classic or default way to display a NULL value.
        /// </summary>
        Classic,

        /// <summary>
        ///     An alternative means of display a NULL value, typically using an empty string, but in keeping with the grid presentation.
        /// </summary>
        Blank
    }
}
