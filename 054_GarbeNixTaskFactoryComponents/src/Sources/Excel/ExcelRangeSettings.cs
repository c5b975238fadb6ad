/*
 * Holds the row and column bounds of a range. The end values default to -1, which WriteHeaders
 * treats as no upper limit.
 */
using System;

namespace GarbeNix.TaskFactory.Components.Sources.Excel
{
    [Serializable]
    public class ExcelRangeSettings
    {
        #region Constructor
        public ExcelRangeSettings()
        {
            ColumnEnd = -1;
            RowEnd = -1;
        }
        #endregion

        public int RowStart { get; set; }
        public int RowEnd { get; set; }
        public int ColumnStart { get; set; }
        public int ColumnEnd { get; set; }
    }
}
