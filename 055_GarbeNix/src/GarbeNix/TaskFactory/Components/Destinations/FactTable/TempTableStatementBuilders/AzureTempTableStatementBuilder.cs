/*
 * Gives each builder instance a temporary table name built from the destination table name and a
 * 10-character suffix cut from a GUID, unless a custom name has been set. The suffix is fixed in
 * the constructor, so one instance always returns the same name.
 */
using System;
using System.Data;
using System.Globalization;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable.TempTableStatementBuilders
{
  /// <summary>
  /// The AzureTempTableStatementBuilder builds create table statements for "temporary tables" in Azure DB.
  /// </summary>
  public class AzureTempTableStatementBuilder : SqlServerTempTableStatementBuilder
  {
    private readonly string id;

    public AzureTempTableStatementBuilder(IDbConnection connection, ITableDefintion tableDefinition) : base(connection, tableDefinition)
    {
      TableDefinition = tableDefinition;
      // The default GUID text has hyphens and no braces; removing hyphens leaves 32 hex
      // characters, of which the first 10 are kept.
      id = Guid.NewGuid().ToString().Replace("}", String.Empty).Replace("{", String.Empty).Replace("-", String.Empty).Substring(0, 10);
    }

    internal AzureTempTableStatementBuilder(IDbConnection connection, ITableDefintion tableDefinition, Guid id) : base(connection, tableDefinition)
    {
      TableDefinition = tableDefinition;
      // Takes the GUID from the caller, so the same GUID always yields the same suffix.
      this.id = id.ToString().Replace("}", String.Empty).Replace("{", String.Empty).Replace("-", String.Empty).Substring(0, 10);
    }

    public override string GetTempTableName(string destinationTableName)
    {
      if (string.IsNullOrEmpty(CustomTempTableName))
      {
        // If the schema-less name is "Fact Sales", spaces and dots become underscores, giving
        // "temp_Fact_Sales__" followed by the suffix.
        return string.Format(CultureInfo.InvariantCulture, "temp_{0}__{1}", DbFunctions.GetTableWithoutSchema(destinationTableName).Replace(" ", "_").Replace(".", "_"), id);
      }
      else
      {
        return CustomTempTableName;
      }
    }
  }
}
