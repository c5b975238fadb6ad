/*
 * Contract for turning a filter's text into a SQL query string.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.QueryConverters
{
    public interface IQueryConverter
    {
        string ConvertToSqlQuery(string data);
    }
}
