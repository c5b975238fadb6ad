using System;
using System.Linq;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.Components.Sources.Excel
{
    /// <summary>
    /// Constants for the excel source component
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// The components display name
        /// </summary>
        public const string ComponentName = "TF Excel Source";

        /// <summary>
        /// A description of the component
        /// </summary>
        public const string ComponentDescription = "Used to read data from an excel spreadsheet";

        /// <summary>
        /// Icon file location
        /// </summary>
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.ExcelSource.ico";

        /// <summary>
        /// The name of the connection manager used in the package
        /// </summary>
        public const string ConnectionName = "EXCELCONNECTION";

        /// <summary>
        /// The UI type name for the component
        /// </summary>
        public const string UiTypeName = "GarbeNix.TaskFactory.Components.UI.Sources.Excel.ExcelSourceUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";

        /// <summary>
        /// Define the start column attribute value
        /// </summary>
        public const string ColumnStart = "Column Start";

        /// <summary>
        /// Defines the end column attribute value
        /// </summary>
        public const string ColumnEnd = "Column End";

        /// <summary>
        /// Defines the start row attribute value
        /// </summary>
        public const string RowStart = "Row Start";

        /// <summary>
        /// Defines the end row attribute value
        /// </summary>
        public const string RowEnd = "Row End";

        /// <summary>
        /// Output format for the data being sent to excel
        /// </summary>
        public const string OutputFormat = "Output Format";

        /// <summary>
        /// The name of the range being read from
        /// </summary>
        public const string NamedRange = "Named Range";

        /// <summary>
        /// The name of the worksheet in the excel document
        /// </summary>
        public const string WorksheetName = "Worksheet Name";

        /// <summary>
        /// Excel column name row
        /// </summary>
        public const string FirstRowContainsColumnName = "First Row Contains Column Name";

        /// <summary>
        /// Selection mode in the excel source mode
        /// </summary>
        public const string RegionMode = "Region Mode";

        /// <summary>
        /// Index
        /// </summary>
        public const string Index = "Index";
    }
}
