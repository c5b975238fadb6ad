/*
 * Exposes one call that cleans up a temporary table.
 */
namespace GarbeNix.TaskFactory.Components.Destinations.FactTable.FactTableController
{
    public interface IDoesCleanupTempTable
    {
        void CleanupTempTable();
    }
}
