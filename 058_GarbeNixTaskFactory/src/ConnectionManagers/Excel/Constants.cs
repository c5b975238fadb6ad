namespace GarbeNix.TaskFactory.ConnectionManagers.Excel
{
    /// <summary>
    /// A helper class for the constants
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// Excel Connection Properties
        /// </summary>
        public const string ConnectionType = "ExcelConnectionTF";

        /// <summary>
        /// The UI for the Excel Connection
        /// </summary>
        public const string PropertyFileUiDescription = "GarbeNix.TaskFactory.ConnectionManagers.UI.Excel.ExcelConnectionUI, GarbeNix.TaskFactory.ConnectionManagers140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
