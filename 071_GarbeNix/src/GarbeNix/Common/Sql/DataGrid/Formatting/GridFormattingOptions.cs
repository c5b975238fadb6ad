/*
 * Carries the layout settings that GridFormatter reads: the renderer style, whether headings are
 * printed, the column width cap and numeric right alignment.
 */
namespace GarbeNix.Common.Sql.DataGrid.Formatting
{
    public class GridFormattingOptions
    {
        private GridFormattingStyle _style;
        private bool _includeHeadings = true;
        /// <summary>
        /// By default headings are on, widths are capped at 256 characters, right alignment is off
        /// and Style holds its enum default. No setter checks its value, so a zero or negative cap
        /// passes straight through.
        /// </summary>
        private int _maxColumnWidth = 256;

        public GridFormattingOptions()
        {
        }

        public bool IncludeHeadings
        {
            get
            {
                return _includeHeadings;
            }

            set
            {
                _includeHeadings = value;
            }
        }

        public int MaxColumnWidth
        {
            get
            {
                return _maxColumnWidth;
            }

            set
            {
                _maxColumnWidth = value;
            }
        }

        public bool RightAlignNumerics { get; set; }

        public GridFormattingStyle Style
        {
            get
            {
                return _style;
            }

            set
            {
                _style = value;
            }
        }
    }
}
