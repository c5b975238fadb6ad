namespace GarbeNix.UI.Helper
{
    using System.Diagnostics.CodeAnalysis;

    /// <summary>
    /// Provides a mechanism to recieve margin information from the user interface.
    /// </summary>
    [SuppressMessage("Microsoft.Performance", "CA1815:OverrideEqualsAndOperatorEqualsOnValueTypes", Justification = "This type is used for interop only.")]
    public struct Margins
    {
        /// <summary>
        /// Gets or sets the width in pixels of the bottom border of a window.
        /// </summary>
        /// <value>
        /// The width in pixels of the bottom border of a window.
        /// </value>
        public int Bottom { get; set; }

        /// <summary>
        /// Gets or sets the width in pixels of the left border of a window.
        /// </summary>
        /// <value>
        /// The width in pixels of the left border of a window.
        /// </value>
        public int Left { get; set; }

        /// <summary>
        /// Gets or sets the width in pixels of the right border of a window.
        /// </summary>
        /// <value>
        /// The width in pixels of the right border of a window.
        /// </value>
        public int Right { get; set; }

        /// <summary>
        /// Gets or sets the height in pixels of the top border of a window.
        /// </summary>
        /// <value>
        /// The height in pixels of the top border of a window.
        /// </value>
        public int Top { get; set; }
    }
}
