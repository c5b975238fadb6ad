/*
 * String constants, each equal to its own name, that name the task's settings: file path, timeout,
 * refresh-all, and which connections or sheets to refresh.
 */
namespace GarbeNix.TaskFactory.Tasks.UI.ExcelPowerRefresh
{
    class Constants
    {
        public const string ExcelFilePath = "ExcelFilePath";
        public const string ExecutionTimeout = "ExecutionTimeout";
        public const string RefreshAll = "RefreshAll";
        public const string PowerQueryConnectionsToRefresh = "PowerQueryConnectionsToRefresh";
        public const string PowerPivotSheetsToRefresh = "PowerPivotSheetsToRefresh";
    }
}
