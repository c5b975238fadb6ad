namespace GarbeNix.TaskFactory.Components.Destinations.Excel
{
    /// <summary>
    /// Constants
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// The column start
        /// </summary>
        public const string ColumnStart = "Column Start";

        /// <summary>
        /// The row start
        /// </summary>
        public const string RowStart = "Row Start";

        /// <summary>
        /// The output format
        /// </summary>
        public const string OutputFormat = "Output Format";

        /// <summary>
        /// The worksheet name
        /// </summary>
        public const string WorksheetName = "Worksheet Name";

        /// <summary>
        /// The first row contains column name
        /// </summary>
        public const string FirstRowContainsColumnName = "First Row Contains Column Name";

        /// <summary>
        /// The index
        /// </summary>
        public const string Index = "Index";

        /// <summary>
        /// The excel column header
        /// </summary>
        public const string ExcelColumnHeader = "Excel Column Header";

        /// <summary>
        /// The excel column mapping
        /// </summary>
        public const string ExcelColumnMapping = "Excel Column Mapping";

        /// <summary>
        /// The style
        /// </summary>
        public const string Style = "Style";

        /// <summary>
        /// The existing data option
        /// </summary>
        public const string ExistingDataOption = "Existing Data Option";

        /// <summary>
        /// The create table
        /// </summary>
        public const string CreateTable = "Create Table";

        /// <summary>
        /// The table name
        /// </summary>
        public const string TableName = "Table Name";

        /// <summary>
        /// The create table auto filters
        /// </summary>
        public const string CreateTableAutoFilters = "Create Table Auto Filters";

        /// <summary>
        /// The connection name
        /// </summary>
        public const string ConnectionName = "EXCELCONNECTION";

        /// <summary>
        /// The component name
        /// </summary>
        public const string ComponentName = "TF Excel Destination";

        /// <summary>
        /// The component description
        /// </summary>
        public const string ComponentDescription = "Sends data to an excel spreadsheet.";

        /// <summary>
        /// The icon file
        /// </summary>
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.ExcelDestination.ico";

        /// <summary>
        /// The UI type name
        /// </summary>
        public const string UiTypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.Excel.ExcelDestinationUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
