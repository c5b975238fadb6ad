using System.Data;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable.TempTableStatementBuilders
{
    /// <summary>
    /// Creates statement builders for creation of temp tables.
    /// </summary>
    public static class TempTableBuilderFactory
    {
        /// <summary>
        /// Returns an appropriate temptable statement builder based on the enum value supplied.
        /// </summary>
        /// <param name="builder">Enum value for a temp table statement builder</param>
        public static CreateTempTableStatementBuilderBase GetTempTableBuilder(
            TempTableBuilderEnum builder, 
            IDbConnection connection, 
            ITableDefintion tableDefinition
            )
        {
            // Chooses the builder for the target platform, and the returned builder decides the
            // temp table SQL.
            switch (builder)
            {
                case TempTableBuilderEnum.SqlServer:

                    return new SqlServerTempTableStatementBuilder(connection, tableDefinition);

                case TempTableBuilderEnum.Azure:

                    return new AzureTempTableStatementBuilder(connection, tableDefinition);

                // Any value without its own case, including 0 or an undefined value, falls back to
                // the regular SQL Server builder.
                default:
                    return new SqlServerTempTableStatementBuilder(connection, tableDefinition);

            }
        }

        /// <summary>
        /// Enum value for different temp table statement builders.
        /// </summary>
        public enum TempTableBuilderEnum
        {
            /// <summary>
            /// For regular SQL Server database
            /// </summary>
            SqlServer =1,
            /// <summary>
            /// For Azure Database
            /// </summary>
            Azure =2
        }
    }
}
