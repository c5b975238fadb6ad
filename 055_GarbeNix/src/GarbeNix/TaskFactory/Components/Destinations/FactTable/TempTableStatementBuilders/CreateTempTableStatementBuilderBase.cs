using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Linq;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable.TempTableStatementBuilders
{
  /// <summary>
  /// Class CreateTempTableStatementBuilderBase
  /// </summary>
  public abstract class CreateTempTableStatementBuilderBase
  {
    /// <summary>
    /// Initializes a new instance of the <see cref="CreateTempTableStatementBuilderBase"/> class.
    /// </summary>
    /// <param name="connection">The connection.</param>
    /// <param name="tableDefinition">The table definition.</param>
    /// <exception cref="System.ArgumentNullException"></exception>
    protected CreateTempTableStatementBuilderBase(System.Data.IDbConnection connection, ITableDefintion tableDefinition)
    {
      // Both arguments are required, so derived builders can rely on Connection and
      // TableDefinition being non-null after construction.
      if (connection == null) throw new ArgumentNullException("connection");
      if (tableDefinition == null) throw new ArgumentNullException("tableDefinition");
      Connection = connection;
      TableDefinition = tableDefinition;
    }

    /// <summary>
    /// Gets or sets the connection.
    /// </summary>
    /// <value>The connection.</value>
    public System.Data.IDbConnection Connection { get; set; }
    /// <summary>
    /// Gets or sets the table definition.
    /// </summary>
    /// <value>The table definition.</value>
    public ITableDefintion TableDefinition { get; set; }

    /// <summary>
    /// Gets or sets the name of the custom temporary table.
    /// </summary>
    /// <value>The name of the custom temporary table.</value>
    public string CustomTempTableName { get; set; }

    /// <summary>
    /// Gets or sets the lookup columns.
    /// </summary>
    /// <value>The lookup columns.</value>
    public List<InputColumnInfo> LookupColumns { get; set; }

    /// <summary>
    /// Generates the create statement.
    /// </summary>
    /// <param name="destinationTableName">Name of the destination table.</param>
    /// <param name="columnMappings">The column mappings.</param>
    /// <returns>System.String.</returns>
    public abstract string GenerateCreateStatement(string destinationTableName, List<ColumnMapping> columnMappings);

    /// <summary>
    /// Gets the name of the temporary table.
    /// </summary>
    /// <param name="destinationTableName">Name of the destination table.</param>
    /// <returns>System.String.</returns>
    public abstract string GetTempTableName(string destinationTableName);


    /// <summary>
    /// Determines whether [is column mapped] [the specified column name].
    /// </summary>
    /// <param name="columnName">Name of the column.</param>
    /// <param name="columnMappings">The column mappings.</param>
    /// <returns><c>true</c> if [is column mapped] [the specified column name]; otherwise, <c>false</c>.</returns>
    protected static bool IsColumnMapped(string columnName, List<ColumnMapping> columnMappings)
    {
      // A destination literally named "<ignore>" never counts as mapped. The comparison is ordinal
      // and case-sensitive, and a null columnMappings throws.
      return columnMappings.Any(c => c.DestinationColumn == columnName && c.DestinationColumn != "<ignore>");
    }
  }
}
