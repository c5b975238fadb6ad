namespace GarbeNix.Common.Sql.DataGrid.Formatting
{
    /// <summary>
    ///     Enumeration of all possible grid output formats.
    /// </summary>
    public enum GridFormattingStyle
    {
        /// <summary>
        ///     Columns are aligned to their widest measured width.
        /// </summary>
        ColumnAligned = 0,

        /// <summary>
        ///     Grid is surrounded by a border.
        /// </summary>
        Boxed,

        /// <summary>
        ///     Columns are separated by a delimiting comma and double-quotes if needed.
        /// </summary>
        CommaSeparated,

        /// <summary>
        ///     Columns are separated by a tab character.
        /// </summary>
        TabSeparated,

        /// <summary>
        ///     Columns are separated by a space character.
        /// </summary>
        SpaceSeparated,

        /// <summary>
        ///     Columns are separated by a pipe character ('|').
        /// </summary>
        PipeSeparated
    }
}
