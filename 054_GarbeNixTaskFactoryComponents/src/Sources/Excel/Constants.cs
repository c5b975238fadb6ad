/*
 * Holds the fixed strings for an Excel source component: its display name and description, icon
 * resource path, connection name and UI type reference, plus the names of its custom properties.
 */
namespace GarbeNix.TaskFactory.Components.Sources.Excel
{
    public class Constants
    {
        public const string ComponentName = "TF Excel Source";
        public const string ComponentDescription = "Used to read data from an excel spreadsheet";
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.ExcelSource.ico";
        public const string ConnectionName = "EXCELCONNECTION";
        /// <summary>
        /// Assembly-qualified: it names the editor type together with the strong-named assembly
        /// that contains it.
        /// </summary>
        public const string UiTypeName = "GarbeNix.TaskFactory.Components.UI.Sources.Excel.ExcelSourceUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";

        /// <summary>
        /// The strings from here down are custom-property names, used as keys, so they must match
        /// exactly wherever the properties are created and looked up.
        /// </summary>
        public const string ColumnStart = "Column Start";
        public const string ColumnEnd = "Column End";
        public const string RowStart = "Row Start";
        public const string RowEnd = "Row End";
        public const string OutputFormat = "Output Format";
        public const string NamedRange = "Named Range";
        public const string WorksheetName = "Worksheet Name";
        public const string FirstRowContainsColumnName = "First Row Contains Column Name";
        public const string RegionMode = "Region Mode";
        public const string Index = "Index";
    }
}
