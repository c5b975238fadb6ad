using System.Collections.Generic;
using System.Linq;
using System.Text;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Sql;
using GarbeNix.Common.Sql.Parsing;
using Garvibex.SchemaEngine.Attributes;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Properties;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;
using System;
using System.Globalization;

namespace Garvibex.SchemaEngine.Generation
{
    /// <summary>
    /// Static, non-generic utility methods concerned with script
    /// generation 
    /// </summary>
    public static class GenerationHelper
    {
        /// <summary>
        /// Factory method: generates the complete batch text which disables all relevant foreign keys before a set of tables is restored
        /// </summary>
        /// <param name="serverVersion">Relevant SQL Server version</param>
        /// <param name="itemList">Enumerated list of all change items which apply</param>
        /// <returns>Data structure containing the text</returns>
        public static ScriptStorage ScriptDisableForeignKeysForRestore(DatabaseServerVersion serverVersion, IEnumerable<ActionListItem> itemList)
        {
            //  Prepare for fast appending
            StringBuilder workspace = new StringBuilder(512);
            // Only restore items contribute, so the object list stays empty when there are none;
            // the template then receives an empty $$OBJECTIDLIST$$.
            foreach (ActionListItem ali in itemList.Where(ali => ali.GenerationType == ScriptGenerationType.TableRestore || ali.GenerationType == ScriptGenerationType.TableRestoreForClrTypeAlter))
            {
                if (workspace.Length > 0)
                {
                    workspace.Append(", ");
                }
                workspace.Append("OBJECT_ID('");
                // Quotes are escaped because the name is placed inside a string literal given to
                // OBJECT_ID.
                workspace.Append(ali.SourceEntry.ObjectQualifiedName.EscapeSqlQuotes());
                workspace.Append("')");
            }
            // The string overload does no escaping of its own, so it depends on the list built
            // here.
            return ScriptDisableForeignKeysForRestore(serverVersion, workspace.ToString());
        }

        /// <summary>
        /// Utility method: generate the complete batch text which disables all relevant foreign keys
        /// </summary>
        /// <remarks>
        /// This fast version requires the caller to perform all input santisation
        /// </remarks>
        /// <param name="serverVersion">Relevant SQL Server version</param>
        /// <param name="itemList">String of fully-qualified object names, comma-separated</param>
        /// <returns></returns>
        public static ScriptStorage ScriptDisableForeignKeysForRestore(DatabaseServerVersion serverVersion, string itemList)
        {
            // SQL Server 2000 and 2005-plus use separate script templates, and the version test
            // picks which one gets the object list.
            if (serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005))
            //  SQL SERVER 2005 and later
            {
                return new ScriptStorage(
                    new[] { Resources.DisableForeignKeys2005Plus.Replace("$$OBJECTIDLIST$$", itemList) },
                    null, null, serverVersion, ScriptGenerationType.DisableForeignKeysForRestore);
            }
            else
            //  SQL SERVER 2000
            {
                return new ScriptStorage(
                    new[] { Resources.DisableForeignKeys2000.Replace("$$OBJECTIDLIST$$", itemList) },
                    null, null, serverVersion, ScriptGenerationType.DisableForeignKeysForRestore);
            }
        }

        /// <summary>
        /// Factory method: generates the batch text to re-enable foreign keys after a set of tables has been restored
        /// </summary>
        public static ScriptStorage ScriptEnableForeignKeysForRestore(DatabaseServerVersion serverVersion)
        {
            // The enable scripts take no object list, so they are the same whichever tables were
            // restored.
            if (serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005))
            //  SQL SERVER 2005 and later
            {
                return new ScriptStorage(
                    new[] { Resources.EnableForeignKeys2005Plus },
                    null, null, serverVersion, ScriptGenerationType.EnableForeignKeysForRestore);
            }
            else
            //  SQL SERVER 2000
            {
                return new ScriptStorage(
                    new[] { Resources.EnableForeignKeys2000 },
                    null, null, serverVersion, ScriptGenerationType.EnableForeignKeysForRestore);
            }
        }

        /// <summary>
        /// Factory method: generates the complete batch text which disables all user-defined DML triggers before a set of tables is restored
        /// </summary>
        /// <param name="serverVersion">Relevant SQL Server version</param>
        /// <param name="itemList">Enumerated list of all change items which apply</param>
        /// <returns>Data structure containing the text</returns>
        public static ScriptStorage ScriptDisableDmlTriggersForRestore(DatabaseServerVersion serverVersion, IEnumerable<ActionListItem> itemList)
        {
            //  Prepare for fast appending
            StringBuilder workspace = new StringBuilder(512);
            // This builds the same OBJECT_ID list as the foreign key method, so both disable
            // scripts cover the same tables.
            foreach (ActionListItem ali in itemList.Where(ali => ali.GenerationType == ScriptGenerationType.TableRestore || ali.GenerationType == ScriptGenerationType.TableRestoreForClrTypeAlter))
            {
                if (workspace.Length > 0)
                {
                    workspace.Append(", ");
                }
                workspace.Append("OBJECT_ID('");
                workspace.Append(ali.SourceEntry.ObjectQualifiedName.EscapeSqlQuotes());
                workspace.Append("')");
            }
            return ScriptDisableDmlTriggersForRestore(serverVersion, workspace.ToString());
        }

        /// <summary>
        /// Utility method: generate the complete batch text which disables all user-defined DML triggers 
        /// </summary>
        /// <remarks>
        /// This fast version requires the caller to perform all input santisation
        /// </remarks>
        /// <param name="serverVersion">Relevant SQL Server version</param>
        /// <param name="itemList">String of fully-qualified object names, comma-separated</param>
        /// <returns></returns>
        public static ScriptStorage ScriptDisableDmlTriggersForRestore(DatabaseServerVersion serverVersion, string itemList)
        {
            if (serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005))
            //  SQL SERVER 2005 and later
            {
                return new ScriptStorage(
                    new[] { Resources.DisableDMLTriggers2005Plus.Replace("$$OBJECTIDLIST$$", itemList) },
                    null, null, serverVersion, ScriptGenerationType.DisableDmlTriggersForRestore);
            }
            else
            //  SQL SERVER 2000
            {
                return new ScriptStorage(
                    new[] { Resources.DisableDMLTriggers2000.Replace("$$OBJECTIDLIST$$", itemList) },
                    null, null, serverVersion, ScriptGenerationType.DisableDmlTriggersForRestore);
            }
        }

        /// <summary>
        /// Factory method: generates the batch text to re-enable all DML TRIGGERs after a set of tables has been restored
        /// </summary>
        public static ScriptStorage ScriptEnableDmlTriggersForRestore(DatabaseServerVersion serverVersion)
        {
            if (serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005))
            //  SQL SERVER 2005 and later
            {
                return new ScriptStorage(
                    new[] { Resources.EnableDMLTriggers2005Plus },
                    null, null, serverVersion, ScriptGenerationType.EnableDmlTriggersForRestore);
            }
            else
            //  SQL SERVER 2000
            {
                return new ScriptStorage(
                    new[] { Resources.EnableDMLTriggers2000 },
                    null, null, serverVersion, ScriptGenerationType.EnableDmlTriggersForRestore);
            }
        }

        /// <summary>
        /// Factory method: generates the complete batch text of a TABLE backup for changes SCHEMA ALTER table
        /// </summary>
        /// <param name="listItem">The change item for which to generate text</param>
        /// <param name="options">Relevant generation options to apply</param>
        /// <param name="serverVersion">Relevant SQL Server version</param>
        /// <param name="referenceTime">Reference time at which this script generation is running</param>
        /// <returns>Data structure containing the text</returns>
        public static ScriptStorage ScriptTableStore(ActionListItem listItem, GenerationOptions options, DatabaseServerVersion serverVersion, DateTime referenceTime)
        {
            if (listItem == null)
            {
                throw new ArgumentNullException("listItem");
            }

            if (options == null)
            {
                throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
            }

            //  Declare results set
            List<string> results = new List<string>();
            
            //  Get relevant columns
            List<PairedEntry<SysColumn, SysColumn>> colList = GetCommonInsertableColumns(listItem.SourceEntry as SysTable, listItem.TargetEntry as SysTable);

            //  Prepare dialect warnings list
            List<ScriptGenerationWarning> warningList = new List<ScriptGenerationWarning>();

            //  Prepare for fast appending
            StringBuilder workspace = new StringBuilder();
            StringBuilder columnList = new StringBuilder();
            StringBuilder insertSourceList = new StringBuilder();

            //  Begin with the CREATE TABLE statement

            //  Step 1: CREATE TABLE
            workspace.Append("CREATE TABLE ");
            // The storage name includes the generation time, so the store and restore scripts for
            // one item must get the same referenceTime, or the restore will read from a table that
            // does not exist.
            workspace.Append(GetStorageTableName(listItem, referenceTime));
            workspace.AppendLine(" (");

            //  Iterate through columns and write each to the query text
            for (int index = 0; index < colList.Count; index++)
            {
                PairedEntry<SysColumn, SysColumn> pe = colList[index];

                workspace.Append("  ");
                workspace.Append(pe.Entry.Name.DelimitSqlIdentifier());
                workspace.Append(" ");

                //  Descibe the data type for the column
                // The column type comes from the source side (Entry), but its data is read from
                // the target column (AssociatedEntry) below.
                workspace.Append(pe.Entry.DescribeDataType(options, serverVersion, warningList, true, false, true, true,
                    listItem.GenerationType == ScriptGenerationType.TableStoreForClrTypeAlter, false, out _));

                //  Add a trailing comma if not at the end of the loop
                if (index < colList.Count - 1)
                {
                    workspace.AppendLine(",");
                }

                //  Add column to column list
                if (columnList.Length > 0)
                {
                    columnList.Append(", ");
                }
                columnList.Append(pe.Entry.Name.DelimitSqlIdentifier());

                //  Add column to insert source list
                if (insertSourceList.Length > 0)
                {
                    insertSourceList.Append(", ");
                }
                if (listItem.GenerationType == ScriptGenerationType.TableStoreForClrTypeAlter)
                {
                    //  This is a change to a CLR object
                    if (pe.AssociatedEntry.Container.GetClassedObject(DatabaseObjectClass.Type, pe.AssociatedEntry.UserTypeID) is SysAssemblyType)
                    {
                        // For CLR type changes, values of assembly types are kept as nvarchar(MAX)
                        // text, so the stored rows do not depend on the assembly type that is
                        // about to be changed.
                        insertSourceList.Append("convert([nvarchar](MAX), ");
                        insertSourceList.Append(pe.AssociatedEntry.Name.DelimitSqlIdentifier());
                        insertSourceList.Append(")");
                    }
                    else
                    {
                        insertSourceList.Append(pe.AssociatedEntry.Name.DelimitSqlIdentifier());
                    }
                }
                else
                {
                    insertSourceList.Append(pe.AssociatedEntry.Name.DelimitSqlIdentifier());
                }
            }

            // Each column's comma is added only when it is not the last one, so the closing
            // parenthesis follows the last column directly.
            workspace.Append(");");
            results.Add(workspace.ToString());

            //  Step 2: INSERT ... SELECT
            workspace.Length = 0;

            workspace.AppendLine("INSERT");
            workspace.Append("  INTO ");
            workspace.Append(GetStorageTableName(listItem, referenceTime));
            workspace.Append(" (");
            workspace.Append(columnList);
            workspace.AppendLine(")");
            workspace.Append("SELECT ");
            workspace.AppendLine(insertSourceList.ToString());
            workspace.Append("  FROM ");
            // The rows are read from the target table as it is before the change, which is why the
            // target names are used for the read list.
            workspace.Append(listItem.TargetEntry.ObjectQualifiedName);
            workspace.Append(";");
            results.Add(workspace.ToString());

            //  Construct an execution result wrapper and return it
            return new ScriptStorage(results, warningList, listItem.TargetEntry, serverVersion, listItem.GenerationType);
        }

        /// <summary>
        /// Determines whether a given system object type can have its authorisation changed by ALTER AUTHORIZATION
        /// </summary>
        /// <param name="entry">A system object entry</param>
        /// <returns><b>true</b> if the entry can have its authorisation changed, <b>false</b> otherwise</returns>
        public static bool ObjectTypeCanAlterAuthorisation(SysEntry entry)
        {
            // These classes are ones for which this method always returns false, so they are left
            // out of ALTER AUTHORIZATION scripts.
            return !(entry is SysLinkedServer ||
                entry is SysStatistics ||
                entry is SysConstraint ||
                entry is SysRule ||
                entry is SysDefault ||
                entry is SysDmlTrigger ||
                entry is SysDdlTrigger ||
                entry is SysAssemblyDdlTrigger ||
                entry is SysAssemblyDmlTrigger ||
                entry is SysServiceQueue ||
                entry is SysPartitionFunction ||
                entry is SysPartitionScheme ||
                entry is SysEventNotification);
        }

        /// <summary>
        /// Gets a table identifier for referring to the temporary storage of a table's content in BackUp Schema mode
        /// </summary>
        /// <param name="listItem">The change item for which to generate text</param>
        /// <param name="referenceTime">Reference time at which this script generation is running</param>
        /// <returns>Temporary storage identifier</returns>
        private static string GetStorageTableName(ActionListItem listItem, DateTime referenceTime)
        {
            StringBuilder workspace = new StringBuilder();
            // For example, a table named Orders with id 245575913 at 2012-03-04 05:06:07 gives
            // [__SE_Storage_Orders_245575913_20120304050607]. The id keeps tables with the same
            // name in different schemas apart.
            workspace.Append("__SE_Storage_");
            workspace.Append(listItem.SourceEntry.ObjectName);
            workspace.Append("_");
            workspace.Append(listItem.SourceEntry.ObjectMajorId.ToString(CultureInfo.InvariantCulture));
            workspace.Append("_");
            workspace.Append(referenceTime.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture));

            // The object name can hold any characters, so the whole name is delimited as one
            // identifier.
            return workspace.ToString().DelimitSqlIdentifier();
        }

        /// <summary>
        /// Factory method: generates the complete batch text of a TABLE restore for changes SCHEMA ALTER table
        /// </summary>
        /// <param name="listItem">The change item for which to generate text</param>
        /// <param name="options">Relevant generation options to apply</param>
        /// <param name="serverVersion">Relevant SQL Server version</param>
        /// <param name="referenceTime">Reference time at which this script generation is running</param>
        /// <returns>Data structure containing the text</returns>
        public static ScriptStorage ScriptTableRestore(ActionListItem listItem, GenerationOptions options, DatabaseServerVersion serverVersion, DateTime referenceTime)
        {
            if (listItem == null)
            {
                throw new ArgumentNullException("listItem");
            }

            if (options == null)
            {
                throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
            }

            //  Declare results set
            List<string> results = new List<string>();

            //  IDENTITY CONTROL
            //  Track whether we've seen any identity-type columns: if we have, we have to check for the various queries
            bool requiresIdentityInsert = false;

            //  Get all relevant columns
            List<PairedEntry<SysColumn, SysColumn>> colList = GetCommonInsertableColumns(listItem.SourceEntry as SysTable, listItem.TargetEntry as SysTable);

            //  Prepare dialect warnings list
            List<ScriptGenerationWarning> warningList = new List<ScriptGenerationWarning>();

            //  Prepare for fast appending
            StringBuilder workspace = new StringBuilder();
            StringBuilder baseInsertColumnList = new StringBuilder();
            StringBuilder baseInsertReadList = new StringBuilder();

            //  Acquire a list of all columns from the source and target table
            foreach (PairedEntry<SysColumn, SysColumn> pe in colList)
            {
                //  The base insert column list is identical in both the recreation and fixup cases
                if (baseInsertColumnList.Length > 0)
                {
                    baseInsertColumnList.Append(", ");
                }
                baseInsertColumnList.Append(pe.Entry.Name.DelimitSqlIdentifier());

                //  Is this an identity column?
                if (pe.Entry.IsIdentity)
                {
                    // A single identity column is enough to wrap the whole insert in
                    // IDENTITY_INSERT ON and OFF, which SQL Server needs before explicit values
                    // can be written to such a column.
                    requiresIdentityInsert = true;
                }

                //  Recreation and fixup have different methods for acquiring the appropriate source (data) column
                if (baseInsertReadList.Length > 0)
                {
                    baseInsertReadList.Append(", ");
                }
                if (listItem.GenerationType == ScriptGenerationType.TableRestoreForClrTypeAlter)
                {
                    //  For CLR type alters, convert whenever necessary
                    SysEntry se = pe.AssociatedEntry.Container.GetClassedObject(
                        DatabaseObjectClass.Type,
                        pe.AssociatedEntry.UserTypeID);
                    if (se is SysAssemblyType)
                    {
                        // The restore turns the stored nvarchar text back into the assembly type
                        // by converting it to the type's qualified name, which mirrors the store
                        // step.
                        baseInsertReadList.Append("convert(");
                        baseInsertReadList.Append(se.ObjectQualifiedName);
                        baseInsertReadList.Append(", ");
                        baseInsertReadList.Append(pe.Entry.Name.DelimitSqlIdentifier());
                        baseInsertReadList.Append(")");
                    }
                    else
                    {
                        baseInsertReadList.Append(pe.Entry.Name.DelimitSqlIdentifier());
                    }
                }
                else
                {
                    baseInsertReadList.Append(pe.Entry.Name.DelimitSqlIdentifier());
                }
            }

            //  SET IDENTITY_INSERT ON
            if (requiresIdentityInsert)
            {
                workspace.Append("SET IDENTITY_INSERT ");
                workspace.Append(listItem.SourceEntry.ObjectQualifiedName);
                workspace.Append(" ON;");
                results.Add(workspace.ToString());
            }

            //  INSERT ... SELECT
            workspace.Length = 0;

            workspace.AppendLine("INSERT");
            workspace.Append("  INTO ");
            workspace.Append(listItem.SourceEntry.ObjectQualifiedName);
            workspace.Append(" (");
            workspace.Append(baseInsertColumnList);
            workspace.AppendLine(")");
            workspace.Append("SELECT ");
            workspace.AppendLine(baseInsertReadList.ToString());
            workspace.Append("  FROM ");
            workspace.Append(GetStorageTableName(listItem, referenceTime));
            workspace.Append(";");
            results.Add(workspace.ToString());

            //  SET IDENTITY_INSERT OFF
            if (requiresIdentityInsert)
            {
                // IDENTITY_INSERT is switched off again before the drop, because SQL Server allows
                // it to be on for only one table per session.
                workspace.Length = 0;
                workspace.Append("SET IDENTITY_INSERT ");
                workspace.Append(listItem.SourceEntry.ObjectQualifiedName);
                workspace.Append(" OFF;");
                results.Add(workspace.ToString());
            }

            //  DROP TABLE
            workspace.Length = 0;
            workspace.Append("DROP TABLE ");
            workspace.Append(GetStorageTableName(listItem, referenceTime));
            // The storage table is dropped only after the copy back, and this depends on the
            // earlier steps succeeding in order.
            workspace.Append(";");
            results.Add(workspace.ToString());

            //  Construct an execution result wrapper and return it
            return new ScriptStorage(results, warningList, listItem.TargetEntry, serverVersion, listItem.GenerationType);
        }

        /// <summary>
        /// Utility method: Compares the columns in two tables and yields a generic list containing all columns which can be inserted into
        /// </summary>
        /// <remarks>
        /// Columns which cannot be inserted due to computation or their being row version indicators will not be returned
        /// </remarks>
        /// <param name="sourceTable">Source (object repository) version of the table</param>
        /// <param name="targetTable">Target (data source) version of the table</param>
        /// <returns>List of column pairs which match</returns>
        private static List<PairedEntry<SysColumn, SysColumn>> GetCommonInsertableColumns(ITabularObject sourceTable, IEntry targetTable)
        {
            List<PairedEntry<SysColumn, SysColumn>> columnList = new List<PairedEntry<SysColumn, SysColumn>>();
            // When either side is not a table, the list comes back empty rather than the method
            // throwing an error.
            if (sourceTable != null && targetTable != null)
            {
                foreach (SysColumn col in sourceTable.Columns)
                {
                    //  Skip everything but columns
                    if (!(col.EquivalentObject is SysColumn))
                    {
                        continue;
                    }

                    //  Column matches: we can proceed...
                    SysColumn targetColumn = col.EquivalentObject as SysColumn;

                    //  Skip computed columns
                    //  This is safe because any computed column can be predicted from its underlying components which will be remigrated
                    if (col.IsComputed)
                    {
                        continue;
                    }

                    //  Skip column set columns
                    //  This is safe because they can be rebuilt on the server
                    if (col.IsColumnSet)
                    {
                        continue;
                    }

                    //  Skip timestamp columns
                    //  This is safe because the timestamp will have been used to determine change still needed to be saved
                    //  We have to iterate through the user type(s) to get to the base type
                    bool isRowversion = false;
                    int userTypeId = col.UserTypeID;
                    // This follows user-defined alias types down to their base system type, which
                    // is reached when the system and user type ids are equal. An unknown type ends
                    // the walk, and the column is kept.
                    while (true)
                    {
                        SysType dataType = col.Container.GetClassedObject(DatabaseObjectClass.Type, userTypeId) as SysType;
                        if (dataType == null)
                        {
                            break;
                        }
                        if (dataType.SystemTypeID == dataType.UserTypeID)
                        {
                            // timestamp columns cannot be written by an INSERT, so they are left
                            // out of both the column list and the read list.
                            isRowversion = dataType.Name.Equals("timestamp", StringComparison.OrdinalIgnoreCase);
                            break;
                        }

                        userTypeId = dataType.SystemTypeID;
                    }
                    if (isRowversion)
                    {
                        continue;
                    }
                    columnList.Add(new PairedEntry<SysColumn, SysColumn>(col, targetColumn));
                }
            }

            return columnList;
        }

        /// <summary>
        /// Factory method: generates the complete batch text of a SCHEMA TRANSFER for changes SCHEMA ALTER <b>object</b> SCHEMA
        /// </summary>
        /// <remarks>
        /// Not all object types support specification of their schema in this way: before calling this method you should determine that the action list item's base entry supports schemas
        /// </remarks>
        /// <param name="listItem">The change item for which to generate text</param>
        /// <param name="options">Relevant generation options to apply</param>
        /// <param name="serverVersion">Relevant SQL Server version</param>
        /// <returns>Data structure containing the text</returns>
        public static ScriptStorage ScriptTransferSchema(ActionListItem listItem, GenerationOptions options, DatabaseServerVersion serverVersion)
        {
            if (listItem == null)
            {
                throw new ArgumentNullException("listItem");
            }

            if (options == null)
            {
                throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
            }

            // Objects that are not schema-scoped return null, so the caller must be ready for no
            // script at all.
            if (listItem.Entry.IsSchemaScoped)
            {
                StringBuilder sqlStatement = new StringBuilder(256);

                SysEntry se = listItem.Entry;

                //  SQL SERVER 2000 does not support this command
                if (serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005))
                {
                    //  Sub-step one: SCHEMA WRAPPER
                    sqlStatement.Append("ALTER SCHEMA ");
                    // The destination schema comes from the entry's schema id, and the object is
                    // named by its equivalent (current) name when there is one, since that is
                    // where it sits before the transfer.
                    sqlStatement.AppendLine(se.Container.GetClassedObjectName(DatabaseObjectClass.Schema, se.ObjectSchemaId).DelimitSqlIdentifier());

                    //  Sub-step two: TRANSFER X::
                    sqlStatement.Append("TRANSFER ");

                    //  Emit the permission type [OBJECT or SCHEMA etc]
                    sqlStatement.Append(se.ObjectClass.GetPermissionPrefix());

                    //  Sub-step three: OBJECT QUALIFIED DOUBLE COLON NAME
                    sqlStatement.Append("::");
                    sqlStatement.Append(se.EquivalentObject != null ? se.EquivalentObject.ObjectQualifiedName : se.ObjectQualifiedName);
                }
                else
                {
                    //  SQL SERVER 2000 sp_changeobjectowner variant
                    sqlStatement.Append("EXEC sp_changeobjectowner @objname = '");
                    // On SQL Server 2000, schemas are owners, so a schema move becomes an owner
                    // change; the names are delimited and then escaped because they go inside
                    // string literals.
                    sqlStatement.Append(
                        ((se.ObjectSchemaName.DelimitSqlIdentifier()) + "." + se.ObjectName.DelimitSqlIdentifier()).EscapeSqlQuotes());
                    sqlStatement.Append("', @newowner = '");
                    sqlStatement.Append(
                        se.Container.GetClassedObjectName(DatabaseObjectClass.Schema, se.ObjectSchemaId).DelimitSqlIdentifier().EscapeSqlQuotes());
                    sqlStatement.AppendLine("';");
                }

                return new ScriptStorage(
                    new[] { sqlStatement.ToString() },
                    null, listItem.Entry, serverVersion, listItem.GenerationType);
            }

            return null;
        }

        /// <summary>
        /// Factory method: generates the complete batch text of an ALTER AUTHORIZATION for changes of an object's owner
        /// </summary>
        /// <param name="listItem">The change item for which to generate text</param>
        /// <param name="options">Relevant generation options to apply</param>
        /// <param name="serverVersion">Relevant SQL Server version</param>
        /// <returns>Data structure containing the text</returns>
        public static ScriptStorage ScriptAlterAuthorization(ActionListItem listItem, GenerationOptions options, DatabaseServerVersion serverVersion)
        {
            if (listItem == null)
            {
                throw new ArgumentNullException("listItem");
            }

            if (options == null)
            {
                throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
            }

            //  SQL SERVER 2000 does not support this command
            if (serverVersion.IsLowerThan(DatabaseServerVersion.SqlServer2005))
            {
                // Returning null means no script is produced, and callers must handle that in
                // place of an empty batch.
                return null;
            }

            if (listItem.Entry.HasOwner)
            {
                StringBuilder sqlStatement = new StringBuilder(256);

                //  Step one: ALTER AUTHORIZATION [WRAPPER]
                sqlStatement.AppendLine("ALTER AUTHORIZATION");

                //  Step two: ON ...
                GenerationHelper.EmitObjectClause(sqlStatement, listItem.Entry);

                //  Step three: TO ...
                //  IF: this is a schema-scoped object and is user-owned, only the schema owner is acceptable
                //  ELSE IF: owner is user but not schema-scoped 
                //       OR: owner is a recognised role ID
                if (listItem.Entry.IsSchemaScoped && listItem.Entry.ObjectPrincipalId == 0)
                {
                    sqlStatement.Append("TO SCHEMA OWNER;");
                }
                else if (listItem.Entry.ObjectPrincipalId > 0)
                {
                    sqlStatement.Append("TO ");
                    sqlStatement.Append(listItem.Entry.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, listItem.Entry.ObjectPrincipalId).DelimitSqlIdentifier());
                    sqlStatement.AppendLine(";");
                }
                else
                {
                    // A negative principal id, or 0 on an object that is not schema-scoped, yields
                    // no script.
                    return null;
                }

                return new ScriptStorage(
                    new[] { sqlStatement.ToString() },
                    null, listItem.Entry, serverVersion, listItem.GenerationType);
            }

            return null;
        }

        /// <summary>
        /// Emits the object identification clause ON[::]{ObjectClass::}{ObjectName} (if any)
        /// </summary>
        /// <param name="sqlStatement">Statement to which the clause is to be appended</param>
        /// <param name="entry">Entry from which to pull object values</param>
        public static void EmitObjectClause(StringBuilder sqlStatement, SysEntry entry)
        {
            if (entry == null)
            {
                throw new ArgumentNullException("entry");
            }

            EmitObjectClause(sqlStatement, entry.ObjectClass, entry.ObjectMajorId, entry.ObjectMinorId, entry.Container);
        }

        /// <summary>
        /// Emits the object identification clause ON[::]{ObjectClass::}{ObjectName} (if any)
        /// </summary>
        /// <param name="sqlStatement">Statement to which the clause is to be appended</param>
        /// <param name="objectClass">Object class of the entry</param>
        /// <param name="majorId">Major ID of the entry</param>
        /// <param name="minorId">Minor ID of the entry</param>
        /// <param name="container">Container that is used to acquire row values</param>
        public static void EmitObjectClause(
            StringBuilder sqlStatement,
            DatabaseObjectClass objectClass,
            int majorId,
            int minorId,
            SchemaContainer container)
        {
            if (sqlStatement == null)
            {
                throw new ArgumentNullException("sqlStatement");
            }

            if (container == null)
            {
                throw new ArgumentNullException("container");
            }

            //  There are some entry types, such as assembly object CLR, which do not generate an ON clause due to specifying their object dependency within the object separately
            if (objectClass != DatabaseObjectClass.None)
            {
                SysEntry obj = container.GetClassedObject(objectClass, majorId);
                if (obj != null)
                {
                    sqlStatement.Append("ON ");
                    // Database principals need their own specific prefixes here in place of the
                    // generic class prefix.
                    if (obj is SysDatabaseUser)
                    {
                        sqlStatement.Append("USER::");
                    }
                    else if (obj is SysApplicationRole)
                    {
                        sqlStatement.Append("APPLICATION ROLE::");
                    }
                    else if (obj is SysDatabaseRole)
                    {
                        sqlStatement.Append("ROLE::");
                    }
                    else
                    {
                        sqlStatement.Append(obj.ObjectClass.GetPermissionPrefix());
                        sqlStatement.Append("::");
                    }

                    //  OBJECT_OR_COLUMN means this could accept a column name: if the entry is one then append it
                    if (objectClass == DatabaseObjectClass.ObjectOrColumn)
                    {
                        // Object or column entries use the qualified name, and a positive minor id
                        // adds the column in parentheses; other classes use only the plain object
                        // name.
                        sqlStatement.Append(obj.ObjectQualifiedName);
                        if (minorId > 0)
                        {
                            string columnName = container.GetColumnName(majorId, minorId);
                            if (!String.IsNullOrEmpty(columnName))
                            {
                                sqlStatement.Append(" (");
                                sqlStatement.Append(columnName.DelimitSqlIdentifier());
                                sqlStatement.Append(")");
                            }
                        }
                    }
                    else
                    {
                        sqlStatement.Append(obj.ObjectName.DelimitSqlIdentifier());
                    }
                    
                    sqlStatement.AppendLine();
                }
            }
        }

        /// <summary>
        /// Utility method: Changes create to alter in an sqlStatement
        /// </summary>
        /// <param name="sqlStatement">Statement to be changed</param>
        /// <returns>Changed output</returns>
        public static string ChangeCreateToAlter(string sqlStatement)
        {
            if (sqlStatement == null)
            {
                throw new ArgumentNullException("sqlStatement");
            }

            SqlStringTokenizer tokenizer = new SqlStringTokenizer(sqlStatement);
            SqlToken token;
            while ((token = tokenizer.Next()) != null)
            {
                if (token.Kind == SqlTokenId.Identifier && String.Equals(token.Value, "create", StringComparison.OrdinalIgnoreCase))
                {
                    if (token.Offset > 0)
                    {
                        // The offset plus 6 is the length of the matched CREATE keyword, so the
                        // five-letter ALTER takes its place and the rest of the text is kept as it
                        // stands. Only the first identifier token reading create is changed; a
                        // create inside a comment or string literal is passed over, as long as the
                        // tokenizer gives those as other token kinds.
                        return sqlStatement.Substring(0, token.Offset) + "ALTER" + sqlStatement.Substring(token.Offset + 6);
                    }
                    else
                    {
                        // A CREATE at offset 0 has no prefix to keep, so the result is ALTER plus
                        // everything after the six keyword characters.
                        return "ALTER" + sqlStatement.Substring(token.Offset + 6);
                    }
                }
            }

            // With no CREATE token found, the statement comes back unchanged, so callers cannot
            // tell from the result whether a rewrite took place.
            return sqlStatement;
        }

        /// <summary>
        /// The tokenizer gives bracketed and double-quoted names the Identifier kind; these are
        /// the names of the object, plain words are keywords or stop words.
        /// </summary>
        private static bool IsQuotedIdentifier(SqlToken token)
        {
            return token.Kind == SqlTokenId.Identifier && token.Value.Length > 0 && IsQuotedIdentifierStart(token.Value, 0);
        }

        private static bool IsQuotedIdentifierStart(string sql, int offset)
        {
            return offset < sql.Length && (sql[offset] == '[' || sql[offset] == '"');
        }

        /// <summary>
        /// Utility method: Fixes the names of a definable object by: upper-casing the 'CREATE' or 'ALTER' keyword and the following object keyword in the SQL statement; and replacing the name following the appropriate keyword with the fully qualified name of the object  
        /// </summary>
        /// <param name="sqlStatement">Statement to be changed</param>
        /// <param name="se">Object whose name will be replaced</param>
        /// <returns>Changed output</returns>
        public static string FixDefinableObjectName(string sqlStatement, SysEntry se)
        {
            if (se == null)
            {
                throw new ArgumentNullException("se");
            }

            return FixDefinableObjectName(sqlStatement, se.ObjectQualifiedName);
        }

        /// <summary>
        /// Utility method: Fixes the names of a definable object by: upper-casing the 'CREATE' or 'ALTER' keyword and the following object keyword in the SQL statement; and replacing the name following the appropriate keyword with the fully qualified name of the object  
        /// </summary>
        /// <param name="sqlStatement">Statement to be changed</param>
        /// <param name="qualifiedName">Qualified name for the object</param>
        /// <returns>Changed output</returns>
        public static string FixDefinableObjectName(string sqlStatement, string qualifiedName)
        {
            SqlStringTokenizer tokenizer = new SqlStringTokenizer(sqlStatement);
            SqlToken token;
            bool programWordSeen = false;
            bool objectWordSeen = false;
            //  -1 is sentinel for none seen
            int sliceOffsetStart = -1;
            int sliceOffsetStop = -1;
            while ((token = tokenizer.Next()) != null)
            {
                // Once a slice has begun, later identifiers are looked at only as possible stop
                // words, never as keywords.
                bool sliceBegun = sliceOffsetStart >= 0;
                if ((token.Kind == SqlTokenId.Identifier || token.Kind == SqlTokenId.ReservedWord) && !IsQuotedIdentifier(token) && !sliceBegun)
                {
                    if (!programWordSeen)
                    {
                        if (String.Equals(token.Value, "create", StringComparison.OrdinalIgnoreCase) ||
                            String.Equals(token.Value, "alter", StringComparison.OrdinalIgnoreCase))
                        {
                            programWordSeen = true;
                            // The keyword's length and position stay the same, so upper-casing it
                            // in place keeps every later token offset valid.
                            sqlStatement = sqlStatement.Substring(0, token.Offset) +
                                              sqlStatement.Substring(token.Offset, token.Value.Length).
                                                  ToUpperInvariant() +
                                              sqlStatement.Substring(token.Offset + token.Value.Length);
                        }
                    }
                    else if (!objectWordSeen)
                    {
                        // The first identifier after CREATE or ALTER is taken as the object
                        // keyword, such as PROCEDURE or VIEW, and is upper-cased the same way.
                        objectWordSeen = true;
                        sqlStatement = sqlStatement.Substring(0, token.Offset) +
                                          sqlStatement.Substring(token.Offset, token.Value.Length).ToUpperInvariant() +
                                          sqlStatement.Substring(token.Offset + token.Value.Length);
                    }
                }
                else if (IsQuotedIdentifier(token))
                {
                    if (objectWordSeen)
                    {
                        // Only quoted identifiers are collected as the name, so an unquoted object
                        // name never starts a slice and is left as it is.
                        if (sliceOffsetStart == -1)
                        {
                            sliceOffsetStart = token.Offset;
                        }
                        // The stop position moves forward with each quoted part, so in a two-part
                        // name it ends after the last part.
                        sliceOffsetStop = token.Offset + token.Value.Length;
                    }
                }
                else if (sliceBegun && (token.Kind == SqlTokenId.Identifier || token.Kind == SqlTokenId.ReservedWord))
                {
                    string s = token.Value;
                    //  Allow slice points to occur here
                    if (String.Equals(s, "AS", StringComparison.OrdinalIgnoreCase) ||
                        String.Equals(s, "ON", StringComparison.OrdinalIgnoreCase) ||
                        String.Equals(s, "RETURNS", StringComparison.OrdinalIgnoreCase) ||
                        String.Equals(s, "FOR", StringComparison.OrdinalIgnoreCase) ||
                        String.Equals(s, "WITH", StringComparison.OrdinalIgnoreCase)
                        )
                    {
                        // The slice runs from the first quoted identifier after the object keyword
                        // to the end of the last one seen, so a name like [dbo].[Proc] is replaced
                        // as a whole by qualifiedName. The return happens at the first stop word,
                        // so later text is never scanned.
                        return sqlStatement.Substring(0, sliceOffsetStart) + qualifiedName +
                               sqlStatement.Substring(sliceOffsetStop);
                    }
                }
                else
                {
                    //  Allow slice points to occur here
                    if (sliceBegun &&
                        token.Kind == SqlTokenId.OpenParenthesis
                        )
                    {
                        // An opening parenthesis or bracket after the name ends the name, as in a
                        // parameter or column list, so the slice is replaced at this point.
                        return sqlStatement.Substring(0, sliceOffsetStart) + qualifiedName +
                               sqlStatement.Substring(sliceOffsetStop);
                    }

                    // Dot tokens are used as slice points as well, so the replacement is made on
                    // the first dot seen after a quoted identifier that does not lead on to
                    // another quoted part of the same name.
                    if (sliceBegun && token.Kind == SqlTokenId.Punctuation && token.Value == "." && !IsQuotedIdentifierStart(sqlStatement, token.Offset + 1))
                    {
                        return sqlStatement.Substring(0, sliceOffsetStart) + qualifiedName +
                               sqlStatement.Substring(sliceOffsetStop);
                    }
                }
            }

            // When no stop token follows the name, the statement comes back only with its keywords
            // upper-cased and the name is not replaced, even if quoted identifiers were seen.
            return sqlStatement;
        }

        /// <summary>
        /// Factory method: Generates the batch text of a sp_rename operation to change the name of an object
        /// </summary>
        /// <param name="ali">Object change item representing the transition</param>
        /// <param name="serverVersion">Target server version</param>
        /// <returns>Object containing the generated batch text</returns>
        public static ScriptStorage ScriptRename(ActionListItem ali, DatabaseServerVersion serverVersion)
        {
            if (ali == null)
            {
                throw new ArgumentNullException("ali");
            }

            StringBuilder scriptText = new StringBuilder(256);

            scriptText.Append("sp_rename N'");
            // The old name is taken from the target and the new one from the source, since the
            // rename makes the target match the source. The new name is not qualified because
            // sp_rename keeps the schema.
            scriptText.Append(ali.TargetEntry.PlainObjectQualifiedName.EscapeSqlQuotes());
            scriptText.Append("', N'");
            scriptText.Append(ali.SourceEntry.ObjectName.EscapeSqlQuotes());
            // Indexes need the INDEX class argument; every other class is passed as OBJECT.
            if (ali.SourceEntry.ObjectClass == DatabaseObjectClass.Index)
            {
                scriptText.Append("', 'INDEX';");
            }
            else
            {
                scriptText.Append("', 'OBJECT';");
            }
            return new ScriptStorage(
                new[] { scriptText.ToString() },
                null, ali.Entry, serverVersion, ali.GenerationType);
        }
    }
}
