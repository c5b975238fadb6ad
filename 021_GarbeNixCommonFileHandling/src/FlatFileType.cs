namespace GarbeNix.Common.FileHandling {
    /// <summary>
    /// The layout of a flat file.
    /// </summary>
    public enum FlatFileType {
        /// <summary>Fields are separated by a delimiter.</summary>
        Delimited,
        /// <summary>Fixed-width fields, except the last, which runs to the end of the line.</summary>
        RaggedRight,
        /// <summary>Fixed-width fields, one row per line.</summary>
        FixedWidthWithLineBreaks,
        /// <summary>Fixed-width fields, rows follow each other without line breaks.</summary>
        FixedWidthWithoutLineBreaks,
        /// <summary>The SSIS "FixedWidth" format: rows are read by their widths alone.</summary>
        FixedWidth = FixedWidthWithoutLineBreaks
    }
}
