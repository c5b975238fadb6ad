using System.Data;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable
{
    /// <summary>
    /// Interface for table definitions
    /// </summary>
    public interface ITableDefintion
    {
       /// <summary>
        /// Get the table definition
       /// </summary>
       /// <param name="connection"></param>
       /// <param name="tableName"></param>
       /// <returns></returns>
        DataTable GetTableDefinition(IDbConnection connection, string tableName);
    }
}
