using System.Data;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable
{
    /// <summary>
    ///  Gets a table's schema information.
    /// </summary>
    public interface ITableDefintion
    {
        /// <summary>
        /// Gets a table's schema from the database.
        /// </summary>
        /// <param name="connection">The connection.</param>
        /// <param name="tableName">Name of the table.</param>
        System.Data.DataTable GetTableDefinition(IDbConnection connection, string tableName);
    }
}
