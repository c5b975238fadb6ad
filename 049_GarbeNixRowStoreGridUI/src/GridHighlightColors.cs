using System.Windows.Media;

namespace GarbeNix.RowStoreGrid.UI
{
    /// <summary>
    /// A simple table of colors.
    /// </summary>
    public class GridHighlightColors
    {
        /// <summary>
        /// Gets or sets the color of the null cell.
        /// </summary>
        /// <value>
        /// The color of the null cell.
        /// </value>
        public Color? NullCell { get; set; } = Color.FromArgb(0x20, 0xFF, 0xFF, 0x00);

        /// <summary>
        /// Gets or sets the color of the expected null row.
        /// </summary>
        /// <value>
        /// The color of the expected null row.
        /// </value>
        public Color? ExpectedRowNull { get; set; } = Color.FromArgb(0x40, 0x00, 0xFF, 0x00);

        /// <summary>
        /// Gets or sets the color of the actual null row.
        /// </summary>
        /// <value>
        /// The color of the actual null row.
        /// </value>
        public Color? ActualRowNull { get; set; } = Color.FromArgb(0x40, 0x00, 0x00, 0xFF);

        /// <summary>
        /// Gets or sets the highlight color for similar values
        /// </summary>
        /// <value>
        /// The highlight color for similar values.
        /// </value>
        public Color? WithinTolerance { get; set; } = Color.FromArgb(0x40, 0xFF, 0x80, 0x00);

        /// <summary>
        /// Gets or sets the highlight color for mismatched values
        /// </summary>
        /// <value>
        /// The color of the mismatched value.
        /// </value>
        public Color? NotEqual { get; set; } = Color.FromArgb(0x40, 0xFF, 0x00, 0x00);
    }
}
