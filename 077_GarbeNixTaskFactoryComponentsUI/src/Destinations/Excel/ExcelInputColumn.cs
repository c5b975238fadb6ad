using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.Excel
{
    /// <summary>
    /// One upstream column as the Excel destination editor lists it: whether it goes to the sheet, and its header,
    /// column mapping and style.
    /// </summary>
    public class ExcelInputColumn
    {
        public string Name { get; set; }
        public DataType DataType { get; set; }
        public int Length { get; set; }
        public int LineageId { get; set; }
        public bool IncludeInSpreadsheet { get; set; }
        public string ExcelColumnHeader { get; set; }
        public string ExcelColumnMapping { get; set; }
        public string Style { get; set; }
    }
}
