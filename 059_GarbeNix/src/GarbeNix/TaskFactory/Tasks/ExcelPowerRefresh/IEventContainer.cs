namespace GarbeNix.TaskFactory.Tasks.ExcelPowerRefresh
{
    /// <summary>
    /// Receives the progress messages of an Excel refresh.
    /// </summary>
    public interface IEventContainer
    {
        void FireInformation(string message);
    }
}
