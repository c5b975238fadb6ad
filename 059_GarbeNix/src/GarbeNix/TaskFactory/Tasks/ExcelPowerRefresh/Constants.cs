/*
 * Holds the UI type name, task type and icon resource name shared by the Excel Power Refresh
 * task's registration attributes.
 */
#region using

#endregion

namespace GarbeNix.TaskFactory.Tasks.ExcelPowerRefresh
{
	public class Constants
	{
		public const string PropertyFileUiDescription = "GarbeNix.TaskFactory.Tasks.UI.ExcelPowerRefresh.ExcelPowerRefreshTaskUI, GarbeNix.TaskFactory.Tasks140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
		public const string TaskType = "DTS100";
		public const string IconFile = "GarbeNix.TaskFactory.Tasks.Resources.PowerPivotRefresh.ico";
	}
}
