namespace GarbeNix.TaskFactory
{
    using System;
    using System.Data;
    using System.Data.Common;
    using System.Data.Odbc;
    using System.Data.OleDb;
    using System.Data.SqlClient;
    using System.Linq;
    using System.Text.RegularExpressions;

    public static class DbFunctions
    {
        /// <summary>
        /// When this is set, both GetDataAdapter overloads return its result and never build a
        /// provider adapter. The overload without a table name passes string.Empty.
        /// </summary>
        internal static Func<IDbCommand, string, IDbDataAdapter> TestDataAdapter { get; set; }

        /// <summary>
        /// Gets DbCommand
        /// </summary>
        /// <param name="connection">DbConnection</param>
        /// <param name="sql">Sql query</param>
        /// <param name="commandTimeout">Command timeout</param>
        /// <param name="commandType">Command type</param>
        /// <returns>DbCommand</returns>
        public static IDbCommand GetCommand(IDbConnection connection, string sql, int commandTimeout = 0, CommandType commandType = CommandType.Text)
        {
            var cmd = connection.CreateCommand();
            cmd.CommandText = sql;
            cmd.CommandTimeout = commandTimeout;
            cmd.CommandType = commandType;

            return cmd;
        }

        /// <summary>
        /// Gets Command Parameter
        /// </summary>
        /// <param name="cmd">IDbCommand</param>
        /// <param name="parameterName">Parameter name</param>
        /// <param name="sqlType">DbType</param>
        /// <param name="size">Int32</param>
        /// <returns>IDbDataParameter</returns>
        public static IDbDataParameter GetCommandParameter(IDbCommand cmd, string parameterName, DbType sqlType, int size)
        {
            var parameter = cmd.CreateParameter();
            parameter.ParameterName = parameterName;
            parameter.DbType = sqlType;
            parameter.Size = size;

            return parameter;
        }

        /// <summary>
        /// Gets Command Parameter
        /// </summary>
        /// <param name="cmd">IDbCommand</param>
        /// <param name="parameterName">Parameter name</param>
        /// <param name="value">Paramater value</param>
        /// <returns>IDbDataParameter</returns>
        public static IDbDataParameter GetCommandParameter(IDbCommand cmd, string parameterName, object value)
        {
            var parameter = cmd.CreateParameter();
            parameter.ParameterName = parameterName;
            parameter.Value = value;

            return parameter;
        }

        /// <summary>
        /// Gets the data adapter.
        /// </summary>
        /// <param name="cmd">IDbCommand</param>
        /// <returns>IDbDataAdapter</returns>
        public static IDbDataAdapter GetDataAdapter(IDbCommand cmd)
        {
            if (DbFunctions.TestDataAdapter != null)
            {
                return DbFunctions.TestDataAdapter(cmd, string.Empty);
            }

            DbDataAdapter adapter;
            // The provider is chosen by the connection's runtime type. The command must belong to
            // the same provider, or the cast throws. A null Connection throws
            // NullReferenceException here.
            if (cmd.Connection is SqlConnection)
            {
                adapter = new SqlDataAdapter((SqlCommand)cmd);
            }
            else if (cmd.Connection is OleDbConnection)
            {
                adapter = new OleDbDataAdapter((OleDbCommand)cmd);
            }
            else if (cmd.Connection is OdbcConnection)
            {
                adapter = new OdbcDataAdapter((OdbcCommand)cmd);
            }
            else
            {
                throw new Exception("[CreateDataAdapter] Unknown DbConnection type: " + cmd.Connection.GetType().FullName);
            }

            return adapter;
        }

        /// <summary>
        /// Gets the data adapter.
        /// </summary>
        /// <param name="cmd">IDbCommand</param>
        /// <param name="tableName">string</param>
        /// <returns>IDbDataAdapter</returns>
        public static IDbDataAdapter GetDataAdapter(IDbCommand cmd, string tableName)
        {
            if (DbFunctions.TestDataAdapter != null)
            {
                return DbFunctions.TestDataAdapter(cmd, tableName);
            }

            DbDataAdapter adapter;
            // tableName is used only by TestDataAdapter. The real adapters are built exactly as in
            // the overload above.
            if (cmd.Connection is SqlConnection)
            {
                adapter = new SqlDataAdapter((SqlCommand)cmd);
            }
            else if (cmd.Connection is OleDbConnection)
            {
                adapter = new OleDbDataAdapter((OleDbCommand)cmd);
            }
            else if (cmd.Connection is OdbcConnection)
            {
                adapter = new OdbcDataAdapter((OdbcCommand)cmd);
            }
            else
            {
                throw new Exception("[CreateDataAdapter] Unknown DbConnection type: " + cmd.Connection.GetType().FullName);
            }

            return adapter;
        }

        /// <summary>
        /// Splits a table name into its parts.
        /// </summary>
        /// <param name="tableName">The table name.</param>
        /// <returns>The table name parts.</returns>
        private static string[] SplitTableName(string tableName)
        {
            // Each match is either an unbracketed run of text without dots or a whole bracketed
            // part, which may contain dots. For example, "[a.b].c" splits into "[a.b]" and "c".
            // Brackets are kept.
            return Regex.Matches(tableName, @"[^\.\[]+|\[([^\]]*)\]").Cast<Match>().Select(x => x.Value).ToList().ToArray();
        }

        /// <summary>
        /// Gets table name without schema.
        /// </summary>
        /// <param name="tableName">The table name.</param>
        /// <returns>The table without table schema.</returns>
        public static string GetTableWithoutSchema(string tableName)
        {
            var tableParts = SplitTableName(tableName);

            // With more than three parts, none of these branches applies, and the whole input is
            // returned with its brackets removed.
            if (tableParts.Length == 3)
            {
                tableName = tableParts[2];
            }

            if (tableParts.Length == 2)
            {
                tableName = tableParts[1];
            }

            if (tableParts.Length == 1)
            {
                tableName = tableParts[0];
            }

            return tableName.Replace("[", string.Empty).Replace("]", string.Empty);
        }

        /// <summary>
        /// Get table schema.
        /// </summary>
        /// <param name="tableName">The table name.</param>
        /// <returns>The table shema.</returns>
        public static string GetTableSchema(string tableName)
        {
            var tableParts = SplitTableName(tableName);

            if (tableParts.Length == 3)
            {
                tableName = tableParts[1];
            }

            if (tableParts.Length == 2)
            {
                tableName = tableParts[0];
            }

            if (tableParts.Length == 1)
            {
                // A name without a schema part is assumed to be in "dbo".
                tableName = "dbo";
            }

            return tableName.Replace("[", string.Empty).Replace("]", string.Empty);
        }

        /// <summary>
        /// Fixes the name of the table by applying square parenthesis if the given table name does not have them.
        /// </summary>
        /// <param name="tableName">Name of the table.</param>
        /// <returns>The fixed table name.</returns>
        public static string FixTableName(string tableName)
        {
            // Every part is re-bracketed. For example, "db.[my.schema].t" becomes
            // "[db].[my.schema].[t]". An empty input returns an empty string.
            var splitted = Regex.Matches(tableName, @"([^\.\[]+)|\[([^\]]*)\]").Cast<Match>().Select(x => x.Value).ToList();

            string temp = string.Empty;
            foreach (var val in splitted)
            {
                if (temp.Length > 0)
                {
                    temp += ".";
                }

                temp += string.Format("[{0}]", val.Replace("[", string.Empty).Replace("]", string.Empty));
            }

            return temp;
        }
    }
}
