namespace BatchRunner
{
    /// <summary>
    ///     Renders grid text in a particular output format.
    /// </summary>
    internal interface GridRenderer
    {
        /// <summary>
        ///     True if the renderer needs the column widths to align its output.
        /// </summary>
        bool RequiresAlignment { get; }

        /// <summary>
        ///     Renders the given rows into a single string.
        /// </summary>
        string Format(string[][] rows, string[] columnNames, int[] columnWidths, bool[] rightAligned, int rowCount);
    }
}
