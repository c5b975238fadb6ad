/*
 * Holds one output column's Excel settings on top of the base ColumnInfo fields: its number-format
 * string, header text and column position.
 */
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using System;

namespace GarbeNix.TaskFactory.Components.Destinations.Excel
{
    [Serializable]
    public class ExcelColumnInfo : ColumnInfo
    {
        public ExcelColumnInfo(int id, string name, int bufferIndex, DataType dataType, int lineageId, string style, string excelColumnName, int columnIndex) : base(id, name, bufferIndex, dataType, lineageId)
        {
            // Only the header is checked; a null or empty style is allowed, and CustomStylesheet
            // gives such columns no custom format.
            if (excelColumnName == null)
            {
                throw new ArgumentNullException(nameof(excelColumnName));
            }
            Style = style;
            ExcelColumnHeader = excelColumnName;
            ColumnIndex = columnIndex;
        }

        public string Style { get; }
        public string ExcelColumnHeader { get; }
        public int ColumnIndex { get; set ; }
    }
}
