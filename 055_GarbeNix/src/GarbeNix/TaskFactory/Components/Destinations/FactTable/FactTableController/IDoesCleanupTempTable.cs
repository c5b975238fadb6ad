namespace GarbeNix.TaskFactory.Components.Destinations.FactTable.FactTableController
{
    /// <summary>
    /// Class that will run the cleanup code
    /// </summary>
    public interface IDoesCleanupTempTable
    {
        /// <summary>
        /// Cleans up the temp table
        /// </summary>
        void CleanupTempTable();
    }
}
