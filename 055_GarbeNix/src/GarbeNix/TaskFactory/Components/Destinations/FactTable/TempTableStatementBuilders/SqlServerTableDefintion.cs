using System.Data;

using C = GarbeNix.TaskFactory.DbFunctions;
// ReSharper disable once RedundantUsingDirective
using D = System.Globalization.CultureInfo;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable.TempTableStatementBuilders
{
  /// <summary>
  /// Obtains column metadata information from INFORMATION_SCHEMA tables.
  /// </summary>
  public class SqlServerTableDefintion : ITableDefintion
  {
    /// <summary>
    /// Initializes a new instance of the <see cref="SqlServerTableDefintion"/> class.
    /// </summary>
    public SqlServerTableDefintion()
    {
    }

    /// <summary>
    /// Gets the table definition.
    /// </summary>
    /// <param name="connection">The connection.</param>
    /// <param name="tableName">Name of the table.</param>
    /// <returns>DataTable.</returns>
    public DataTable GetTableDefinition(IDbConnection connection, string tableName)
    {
      // IS_NULLABLE is turned into 0 or 1, and IS_IDENTITY comes from COLUMNPROPERTY, which looks
      // up the object by its full schema-qualified name. The WHERE clause, by contrast, filters on
      // the table and schema separately.
      IDbCommand cmd = C.GetCommand(connection, @"select COLUMN_NAME, Columnproperty(object_id(@schemaandtable), COLUMN_NAME, 'IsIdentity') IS_IDENTITY,  case IS_NULLABLE when 'NO' then 0 else 1 end IS_NULLABLE, DATA_TYPE, CHARACTER_MAXIMUM_LENGTH, NUMERIC_PRECISION, NUMERIC_SCALE, DATETIME_PRECISION, COLLATION_NAME from INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = @tablename and TABLE_SCHEMA =@schema", 0, CommandType.Text);
      cmd.CommandType = CommandType.Text;
      // The full name goes to object_id, while the split parts filter INFORMATION_SCHEMA. All
      // three parameters are bound separately, so the name is never pasted into the SQL text.
      var schemaAndtableParam = C.GetCommandParameter(cmd, "@schemaandtable", tableName);
      cmd.Parameters.Add(schemaAndtableParam);
      var tableNameParam = C.GetCommandParameter(cmd, "@tablename", C.GetTableWithoutSchema(tableName));
      cmd.Parameters.Add(tableNameParam);
      var schemaNameParam = C.GetCommandParameter(cmd, "@schema", C.GetTableSchema(tableName));
      cmd.Parameters.Add(schemaNameParam);
      var adapter = C.GetDataAdapter(cmd);

      var ds = new DataSet();
      adapter.Fill(ds);
      // Only the first result table is returned. A table that does not exist gives an empty table,
      // not an error.
      return ds.Tables[0];
    }
  }
}
