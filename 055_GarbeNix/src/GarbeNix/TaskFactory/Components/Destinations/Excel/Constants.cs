namespace GarbeNix.TaskFactory.Components.Destinations.Excel
{
    /// <summary>
    /// Component constants for excel destination
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// Define the start column attribute value
        /// </summary>
        public const string ColumnStart = "Column Start";

        /// <summary>
        /// Defines the start row attribute value
        /// </summary>
        public const string RowStart = "Row Start";

        /// <summary>
        /// Output format for the data being sent to excel
        /// </summary>
        public const string OutputFormat = "Output Format";

        /// <summary>
        /// The name of the worksheet in the excel document
        /// </summary>
        public const string WorksheetName = "Worksheet Name";

        /// <summary>
        /// Excel column name row
        /// </summary>
        public const string FirstRowContainsColumnName = "First Row Contains Column Name";

        /// <summary>
        /// Index in the Excel Properties
        /// </summary>
        public const string Index = "Index";

        /// <summary>
        /// Header for the excel column
        /// </summary>
        public const string ExcelColumnHeader = "Excel Column Header";

        /// <summary>
        /// Excel column mapping property
        /// </summary>
        public const string ExcelColumnMapping = "Excel Column Mapping";

        /// <summary>
        /// The style of the column
        /// </summary>
        public const string Style = "Style";

        /// <summary>
        /// Existing data option
        /// </summary>
        public const string ExistingDataOption = "Existing Data Option";

        /// <summary>
        /// Create Table for the desination
        /// </summary>
        public const string CreateTable = "Create Table";

        /// <summary>
        /// The name of the table
        /// </summary>
        public const string TableName = "Table Name";

        /// <summary>
        /// Create Table for the desination
        /// </summary>
        public const string CreateTableAutoFilters = "Create Table Auto Filters";

        /// <summary>
        /// The name of the connection manager used in the package
        /// </summary>
        public const string ConnectionName = "EXCELCONNECTION";

        /// <summary>
        /// The components display name
        /// </summary>
        public const string ComponentName = "TF Excel Destination";

        /// <summary>
        /// A description of the component
        /// </summary>
        public const string ComponentDescription = "Sends data to an excel spreadsheet.";

        /// <summary>
        /// Icon file location
        /// </summary>
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.ExcelDestination.ico";

        /// <summary>
        /// The UI type name for the component
        /// </summary>
        public const string UiTypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.Excel.ExcelDestinationUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
