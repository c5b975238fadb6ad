using System;
using System.Data;

namespace GarbeNix.TaskFactory.Components
{
    /// <summary>
    /// Returns the engine edition of the server to which the user is connected.
    /// The return value depends on the underlying source system. The return value
    /// for SQL Server may be one of the following:
    /// 
    /// 1 = Personal or Desktop Engine 
    /// 2 = Standard
    /// 3 = Enterprise
    /// 4 = Express
    /// 5 = Azure SQL Database
    /// </summary>
    /// <remarks>
    /// http://technet.microsoft.com/en-us/library/ms174396(v=SQL.105).aspx
    /// </remarks>
    public static class SqlEditionChecker
    {
        /// <summary>
        /// Runs SERVERPROPERTY('EngineEdition') on the given connection and converts the scalar to
        /// int; see the summary for the values.
        /// </summary>
        public static int GetSqlEdition(IDbConnection connection)
        {
            // Convert.ToInt32 gives 0 for a null or DBNull result, and throws for text that is not
            // a number.
            return Convert.ToInt32(
                DbFunctions.GetCommand(connection, "select SERVERPROPERTY('EngineEdition') as Edition", 
                0,
                System.Data.CommandType.Text).ExecuteScalar());
        }
    }
}
