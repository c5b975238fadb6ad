namespace GarbeNix.SqlEditor.Options
{
    /// <summary>
    /// Holds the display toggles for the editor surface; a new instance starts with all four
    /// toggles on.
    /// </summary>
    public class EditorOptions
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="EditorOptions" /> class.
        /// </summary>
        public EditorOptions ()
        {
            // All four display features default to on, so a freshly created options object shows
            // highlighting, guides, modification marks and line numbers.
            IsCurrentLineHighlightingEnabled = true;
            AreIndentationGuidesVisible = true;
            AreLineModificationMarksVisible = true;
            AreLineNumbersVisible = true;
        }

        /// <summary>
        /// Gets or sets a value indicating whether the current line is highlighted.
        /// </summary>
        public bool IsCurrentLineHighlightingEnabled { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether indentation guides are visible.
        /// </summary>
        /// <value><c>true</c> if [indentation guides are visible]; otherwise, <c>false</c>.</value>
        public bool AreIndentationGuidesVisible { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [line numbers are visible].
        /// </summary>
        public bool AreLineNumbersVisible { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [line modification marks are visible].
        /// </summary>
        public bool AreLineModificationMarksVisible { get; set; }
    }
}
