/*
 * Holds the string constants that the task's DtsTask attribute uses: the UI type name, the task
 * type and the icon resource path.
 */
namespace GarbeNix.TaskFactory.Tasks.ExcelPowerRefresh
{
    public class Constants
    {
        public const string PropertyFileUiDescription = "GarbeNix.TaskFactory.Tasks.UI.ExcelPowerRefresh.ExcelPowerRefreshTaskUI, GarbeNix.TaskFactory.Tasks100.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"; 
        public const string TaskType = "DTS100";
        public const string IconFile = "GarbeNix.TaskFactory.Tasks.Resources.PowerPivotRefresh.ico";
    }
}
