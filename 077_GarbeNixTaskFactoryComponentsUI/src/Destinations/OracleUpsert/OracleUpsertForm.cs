/*
 * Loads an Oracle upsert destination's saved custom properties into the editor's controls, builds
 * the column-mapping lists from the package metadata and the destination table schema, and reacts
 * as the user changes connection, table, table variable and upsert method.
 * LoadFormPropertiesAndSetPreviousVariables fills the shared fields (_mColumnMappings,
 * _mExternalColumnMapping, _mPreviousSelectedDestinationTableName, _mSelectedPostUpdateColumn) and
 * then calls LoadColumnMappingsAndMetadataTables, which relies on them. The selection handlers
 * call the same loader again. _mIsLoading makes the handlers do nothing while the form is being
 * filled. _mTablesNeedRefreshed defers the table-list query until the table combo is next clicked.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.Common;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using GarbeNix.TaskFactory.Components.Destinations.OracleUpsert;
using Microsoft.SqlServer.Dts.Pipeline.Design;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using DataRow = System.Data.DataRow;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.OracleUpsert
{
    #region Using Directives

    #endregion

    public partial class OracleUpsertForm : BaseForm
    {
        /// <summary>
        /// This function reads _mExternalColumnMapping and adds any newly created columns
        /// to the List of field mappings.
        /// This is done because the column mapping list is created from the metadata in the package
        /// The metadata obtained does not contain any recently created columns. This
        /// function gets around that issue. 
        /// </summary>
        private void AddNewlyAddedColumns()
        {
            // Both _mExternalColumnMapping and _mColumnMappings must be non-null here. Matching
            // uses exact, case-sensitive string equality of DestinationColumn against the schema
            // column name, so a destination column "ID" is not matched by a mapping for "Id" and
            // gets its own entry.
            foreach (ExternalMetadataColumnCopy column in _mExternalColumnMapping)
            {
                // Does the column exist?...
                var foundMapping = _mColumnMappings.FirstOrDefault(x => x.DestinationColumn == column.Name);
                if (foundMapping == null) // Not found so add it.
                {
                    // The new entry has empty input fields, so GetMappedColumns leaves it out
                    // until the user picks an input column for it in the grid.
                    var mapping = new ColumnMapping
                                      {
                                          InputColumn = "",
                                          InputColumnID = "",
                                          DestinationColumn = column.Name
                                      };
                    _mColumnMappings.Add(mapping);
                }
            }
        }

        /// <summary>
        /// Load in the column mappings and metadata tables
        /// </summary>
        /// <param name="tableName">destination table name</param>
        private void LoadColumnMappingsAndMetadataTables(string tableName)
        {
            // Returns without changing any field when no connection is selected, when the selected
            // connection's text is empty, or when no table name is given (for example, a table
            // variable whose value is empty).
            if (DestinationConnectionManagerComboBox.SelectedItem == null)
            {
                return;
            }
            if (DestinationConnectionManagerComboBox.SelectedItem.ToString().Length == 0)
            {
                return;
            }
            if (string.IsNullOrEmpty(tableName))
            {
                return;
            }
            // This runs before _mPreviousSelectedDestinationTableName is overwritten just below,
            // so at this call the field still holds the previous selection.
            ClearPreviousColumnMappingsIfFormValuesChanged();
            // In table-from-variable mode the table combo may have no selection, and then the
            // previous name is left as the caller set it.
            if (DestinationTableNameComboBox.SelectedItem != null)
            {
                _mPreviousSelectedDestinationTableName = DestinationTableNameComboBox.SelectedItem.ToString();
            }
                // The input schema and the lookup editor's virtual columns are rebuilt on every
                // call, even when the destination schema below is reused.
                _mInputMetaDataTable = GetInputSchemaTable(mMetaData);
            LoadVirtualColumnsIntoLookupEdit(InputColumnsLookupEdit);

            try
            {
                // The schema is queried only when no copy is held.
                // DestinationTableNameComboBox_SelectedIndexChanged clears the field first so that
                // a new table is read. The load path keeps the copy taken from package metadata.
                if (_mExternalColumnMapping == null)
                {
                    _mExternalColumnMapping = GetDestinationSchemaTable(tableName, DestinationConnectionManagerComboBox.SelectedItem.ToString(), _mConnections);
                }
            }

            catch (Exception)
            {
                // After a failure _mExternalColumnMapping stays null and the method goes on, so
                // the post-update column combo below is not refilled.
                MessageHandler.ShowMessage("Could not load destination table metadata. Please check your connection.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }

            LoadListViewWithColumns();
            if (_mExternalColumnMapping != null)
            {
                // Only DateTime-typed destination columns are offered, with a leading empty entry
                // so that no post-update column can be chosen. The saved
                // _mSelectedPostUpdateColumn is preselected when it is among them.
                LoadColumnsFromMetaDataForType(_mExternalColumnMapping, PostUpdateColumnComboBox, _mSelectedPostUpdateColumn, new[] { typeof(DateTime) }, true);
            }
            // This reads the editor's current value. During form loading the saved UpsertMethod is
            // applied only after this method returns.
            if ((OracleUpsertDestination.UpsertMethod)UpsertMethodLookupEdit.EditValue == OracleUpsertDestination.UpsertMethod.Standard)
            {
                EnableDmlChecksAndTabsBasedOnSelections();
            }
        }

        /// <summary>
        /// Both DML checkboxes are enabled, and the Update Method tab is visible only while the
        /// update action is checked. UpdateActionCheckbox_CheckedChanged keeps this in step later.
        /// </summary>
        private void EnableDmlChecksAndTabsBasedOnSelections()
        {
            UpdateActionCheckbox.Enabled = true;
            InsertActionCheckbox.Enabled = true;
            UpdateMethodTabPage.PageVisible = UpdateActionCheckbox.Checked;
        }

        /// <summary>
        /// Each column is tested against each requested type by its buffer type, and its name is
        /// added when it matches. For example, with addEmptySelection and two DateTime columns out
        /// of five, the combo ends with three items and the method returns 3. The returned count
        /// includes the blank entry.
        /// </summary>
        private int LoadColumnsFromMetaDataForType(IEnumerable<ExternalMetadataColumnCopy> columns, ComboBoxEdit comboBox, string selectedItem, Type[] types, bool addEmptySelection = false)
        {
            comboBox.Properties.Items.Clear();
            if (addEmptySelection)
            {
                comboBox.Properties.Items.Add(string.Empty);
            }
            if (columns != null)
            {
                foreach (ExternalMetadataColumnCopy column in columns)
                {
                    foreach (Type t in types)
                    {
                        // The CLR type is converted to a pipeline buffer type with
                        // DataRecordTypeToBufferType, because the metadata columns store their
                        // DataType in that form.
                        if (column.DataType != DataRecordTypeToBufferType(t)) continue;
                        int index = comboBox.Properties.Items.Add(column.Name);
                        if (column.Name != selectedItem) continue;
                        // The break leaves only the inner type loop, so the remaining columns are
                        // still added after the match is selected.
                        comboBox.SelectedIndex = index;
                        break;
                    }
                }
            }
            return comboBox.Properties.Items.Count;
        }

        /// <summary>
        /// The order of steps matters. The table name and the metadata copies come first, the
        /// access mode is read before the table variable, and the post-update column is stored
        /// before LoadColumnMappingsAndMetadataTables runs.
        /// </summary>
        private void LoadFormPropertiesAndSetPreviousVariables()
        {
            IDTSCustomProperty100 property = mMetaData.CustomPropertyCollection["DestinationTableName"];
            if (property?.Value != null)
            {
                // The saved table name becomes the only item and is selected, so the combo shows
                // it without querying the database. _mTablesNeedRefreshed makes the first click
                // load the full list.
                _mPreviousSelectedDestinationTableName = property.Value.ToString();
                DestinationTableNameComboBox.Properties.Items.Add(_mPreviousSelectedDestinationTableName);
                DestinationTableNameComboBox.SelectedIndex = 0;
                _mTablesNeedRefreshed = true;
            }

            _mColumnMappings = CreateColumnMappingsFromMetadata(mMetaData);

            if (_mColumnMappings != null)
            {
                #region Read in destination table column data types

                ConnectionManager connectionManager = null;
                // A failed lookup is ignored. connectionManager then stays null and only the copy
                // from package metadata is used.
                try
                {
                    connectionManager = GetSelectedConnectionManager(DestinationConnectionManagerComboBox.SelectedItem.ToString(), _mConnections);
                }

                catch
                {
                }

                _mExternalColumnMapping = CreateExternalColumnMappingsCopy(mMetaData);
                if (connectionManager?.InnerObject != null)
                {
                    // The live schema is read only when the metadata copy exists and is empty.
                    // When the copy is null, `?.Count` yields null, which is not equal to 0, so
                    // this block is skipped.
                    if (_mExternalColumnMapping?.Count == 0)
                    {
                        _mExternalColumnMapping = GetDestinationSchemaTable(_mPreviousSelectedDestinationTableName, DestinationConnectionManagerComboBox.SelectedItem.ToString(), _mConnections);
                    }
                }
                #endregion
            }
            // Update mappings come from package metadata only. They are not merged with the
            // destination schema here.
            _mColumnUpdateMappings = CreateUpdateMappingsFromMetadata(mMetaData);

            IDTSCustomProperty100 insertCountProp = mMetaData.CustomPropertyCollection["InsertRowsCountVariable"];
            if (insertCountProp?.Value != null)
            {
                // The selection is changed only when FindValueInComboBox returns a value. A saved
                // variable name it does not return leaves the combo's current selection as it is.
                string variable = FindValueInComboBox<string>(InsertRowCountVariableComboBox, insertCountProp.Value.ToString());
                if (variable != null)
                {
                    InsertRowCountVariableComboBox.SelectedItem = variable;
                }
            }

            IDTSCustomProperty100 updateCountProp = mMetaData.CustomPropertyCollection["UpdateRowsCountVariable"];
            if (updateCountProp?.Value != null)
            {
                string variable = FindValueInComboBox<string>(UpdateRowCountVariableComboBox, updateCountProp.Value.ToString());
                if (variable != null)
                {
                    UpdateRowCountVariableComboBox.SelectedItem = variable;
                }
            }

            IDTSCustomProperty100 updateActionProp = mMetaData.CustomPropertyCollection["ActionUpdate"];
            if (updateActionProp?.Value != null)
            {
                UpdateActionCheckbox.Checked = Convert.ToBoolean(updateActionProp.Value);
            }

            IDTSCustomProperty100 insertActionProp = mMetaData.CustomPropertyCollection["ActionInsert"];
            if (insertActionProp?.Value != null)
            {
                InsertActionCheckbox.Checked = Convert.ToBoolean(insertActionProp.Value);
            }

            IDTSCustomProperty100 commitTransactionProp = mMetaData.CustomPropertyCollection["TurnOffInternalTransaction"];
            if (commitTransactionProp?.Value != null)
            {
                CommitTransactionCheckbox.Checked = Convert.ToBoolean(commitTransactionProp.Value);
            }

            IDTSCustomProperty100 turnOffTempTableIndexesProp = mMetaData.CustomPropertyCollection["Rebuild Temp Table Indexes"];
            if (turnOffTempTableIndexesProp?.Value != null)
            {
                TurnOffTempTableIndexesCheckbox.Checked = Convert.ToBoolean(turnOffTempTableIndexesProp.Value);
            }

            // Both "disabled" labels for the before and after scripts are shown exactly when the
            // commit-transaction checkbox is unchecked.
            BeforeScriptDisabledLabel.Visible = !CommitTransactionCheckbox.Checked;
            AfterScriptDisabledLabel.Visible = !CommitTransactionCheckbox.Checked;

            IDTSCustomProperty100 commandTimeout = mMetaData.CustomPropertyCollection["CommandTimeout"];
            if (commandTimeout?.Value != null)
            {
                CommandTimeoutTextbox.Text = Convert.ToString(commandTimeout.Value);
            }
            else
            {
                // When the property has no value, a timeout of "0" is shown.
                CommandTimeoutTextbox.Text = @"0";
            }

            IDTSCustomProperty100 batchSize = mMetaData.CustomPropertyCollection["BulkCopyBatchSize"];
            if (batchSize?.Value != null)
            {
                BulkCopyBatchTextbox.Text = Convert.ToString(batchSize.Value);
            }
            else
            {
                // When the property has no value, a batch size of "500" is shown.
                BulkCopyBatchTextbox.Text = @"500";
            }

            IDTSCustomProperty100 accessModeProp = mMetaData.CustomPropertyCollection["AccessMode"];
            if (accessModeProp?.Value != null)
            {
                // The stored value must unbox to UpsertAccessModeEnum. The check on the next line
                // then casts the editor value again.
                TableAccessModeLookupEdit.EditValue = (OracleUpsertDestination.UpsertAccessModeEnum)accessModeProp.Value;
            }

            if ((OracleUpsertDestination.UpsertAccessModeEnum)TableAccessModeLookupEdit.EditValue == OracleUpsertDestination.UpsertAccessModeEnum.TableFromVariable)
            {
                IDTSCustomProperty100 tableVariableProp = mMetaData.CustomPropertyCollection["OpenRowsetVariable"];
                if (tableVariableProp?.Value != null)
                {
                    TableVariableComboBox.SelectedItem = FindValueInComboBox<string>(TableVariableComboBox, tableVariableProp.Value.ToString());
                    // In variable mode the table name comes from the variable's current value.
                    // This replaces the name read from DestinationTableName, so the mappings load
                    // for the table the variable holds now.
                    _mPreviousSelectedDestinationTableName = _mVariables[Convert.ToString(tableVariableProp.Value)].Value.ToString();
                }
            }

            IDTSCustomProperty100 postUpdateColumnProp = mMetaData.CustomPropertyCollection["PostUpdateColumn"];
            if (postUpdateColumnProp?.Value != null)
            {
                // This is stored ahead of the mapping load so that the post-update combo there can
                // preselect it.
                _mSelectedPostUpdateColumn = postUpdateColumnProp.Value.ToString();
            }
            
            // This uses the table name decided above, either the saved name or the variable's
            // value.
            LoadColumnMappingsAndMetadataTables(_mPreviousSelectedDestinationTableName);

            IDTSCustomProperty100 updateMethodProp = mMetaData.CustomPropertyCollection["UpdateMethod"];
            if (updateMethodProp?.Value != null)
            {
                UpdateMethodLookupEdit.EditValue = (OracleUpsertDestination.UpsertUpdateMethod)updateMethodProp.Value;
            }

            IDTSCustomProperty100 upsertMethodProp = mMetaData.CustomPropertyCollection["UpsertMethod"];
            if (upsertMethodProp?.Value != null)
            {
                // This is applied after the mapping load. The Standard-method check inside that
                // load has already run against the editor's earlier value.
                UpsertMethodLookupEdit.EditValue = (OracleUpsertDestination.UpsertMethod)upsertMethodProp.Value;
            }

            IDTSCustomProperty100 rowFlagProp = mMetaData.CustomPropertyCollection["RowFlagColumn"];
            if (rowFlagProp?.Value != null)
            {
                RowFlagColumnComboBox.SelectedItem = FindValueInComboBox<string>(RowFlagColumnComboBox, rowFlagProp.Value.ToString());
            }

            IDTSCustomProperty100 insertFlagProp = mMetaData.CustomPropertyCollection["RowFlagColumnInsertValue"];
            if (insertFlagProp?.Value != null)
            {
                InsertValueForRowFlagTextbox.Text = insertFlagProp.Value.ToString();
            }

            IDTSCustomProperty100 updateFlagProp = mMetaData.CustomPropertyCollection["RowFlagColumnUpdateValue"];
            if (updateFlagProp?.Value != null)
            {
                UpdateValueForRowFlagTextbox.Text = updateFlagProp.Value.ToString();
            }

            IDTSCustomProperty100 deleteFlagProp = mMetaData.CustomPropertyCollection["RowFlagColumnDeleteValue"];
            if (deleteFlagProp?.Value != null)
            {
                DeleteValueForRowFlagTextbox.Text = deleteFlagProp.Value.ToString();
            }

            IDTSCustomProperty100 rejectFlagProp = mMetaData.CustomPropertyCollection["RowFlagColumnRejectValue"];
            if (rejectFlagProp?.Value != null)
            {
                RejectValueForRowFlagTextbox.Text = rejectFlagProp.Value.ToString();
            }

            // These four properties are read without null checks. Convert.ToBoolean turns a null
            // Value into false, but the two script reads call ToString on Value and so need it to
            // be non-null.
            FailAfterScriptCheckbox.Checked = Convert.ToBoolean(mMetaData.CustomPropertyCollection["Fail Component If After Script Throws Exception"].Value);
            FailBeforeScriptCheckbox.Checked = Convert.ToBoolean(mMetaData.CustomPropertyCollection["Fail Component If Before Script Throws Exception"].Value);
            
            ControlsHelper.LoadSyntaxBox(mMetaData.CustomPropertyCollection["Before Script"].Value.ToString(), BeforeScriptTextbox, "GarbeNix.TaskFactory.Components.UI.Resources.SQLServer7_SQL.syn", true, true);
            
            ControlsHelper.LoadSyntaxBox(mMetaData.CustomPropertyCollection["After Script"].Value.ToString(), AfterScriptTextBox, "GarbeNix.TaskFactory.Components.UI.Resources.SQLServer7_SQL.syn", true, true);
        }

        /// <summary>
        /// This is a linear scan that converts each item to T with Convert.ChangeType and compares
        /// it with Equals. For items "HR.DEPT" and "HR.EMP" and the value "HR.EMP" it returns 1.
        /// With no match it returns -1, and assigning that to SelectedIndex leaves the combo with
        /// nothing selected.
        /// </summary>
        private int GetSelectedIndexFromListItem<T>(ComboBoxEdit comboBox, T value)
        {
            for (int index = 0; index < comboBox.Properties.Items.Count; index++)
            {
                T item = (T)Convert.ChangeType(comboBox.Properties.Items[index], typeof(T));
                if (item.Equals(value))
                {
                    return index;
                }
            }

            return -1;
        }

        private void TableAccessModeLookupEdit_EditValueChanged(object sender, EventArgs e)
        {
            try
            {
                // In Table mode the table combo is shown; in any other mode the variable combo is
                // shown, and the label changes to match. Any exception, such as from the cast when
                // EditValue is not set, is discarded.
                if ((OracleUpsertDestination.UpsertAccessModeEnum)TableAccessModeLookupEdit.EditValue == OracleUpsertDestination.UpsertAccessModeEnum.Table)
                {
                    DestinationTableNameComboBox.Visible = true;
                    TableVariableComboBox.Visible = false;
                    lblDestinationTableName.Text = @"Destination Table Name:";
                }
                else
                {
                    TableVariableComboBox.Visible = true;
                    DestinationTableNameComboBox.Visible = false;
                    lblDestinationTableName.Text = @"Choose Table Variable:";
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// The table combo is disabled and the grid unbound, but the mapping fields are left as
        /// they were.
        /// </summary>
        private void ClearForm()
        {
            DestinationTableNameComboBox.Enabled = false;
            GridControl1.DataSource = null;
        }

        private void ChangeFormToShowDestinationOptions()
        {
            DestinationTableNameComboBox.Enabled = true;
            lblDestinationTableName.Visible = true;
            TableAccessModeLookupEdit.Enabled = true;
            TableVariableComboBox.Enabled = true;
        }

        private void DestinationConnectionManagerComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            // This guard makes the handler a no-op while the form is filling its controls.
            if (_mIsLoading)
            {
                return;
            }

            try
            {
                // When the placeholder entry is selected, the form is cleared and nothing else
                // happens.
                if (DestinationConnectionManagerComboBox.SelectedItem.ToString() == SelectConnectionManager)
                {
                    ClearForm();
                    return;
                }

                if (DestinationConnectionManagerComboBox.SelectedItem.ToString() == "<Create New Oracle ADO.NET Connection>")
                {
                    var dtsConnectionService = _mServiceProvider.GetService(typeof(IDtsConnectionService)) as IDtsConnectionService;
                    if (dtsConnectionService != null)
                    {
                        // The DTS connection service shows its create dialog for the ADO.NET
                        // Oracle creation name. Only the first connection it returns is
                        // considered.
                        ArrayList addedConnections = dtsConnectionService.CreateConnection("ADO.NET:Oracle.DataAccess.Client");
                        if (addedConnections != null && addedConnections.Count > 0)
                        {
                            var connection = addedConnections[0] as ConnectionManager;
                            if (connection != null)
                            {
                                // The combo is reloaded with the new connection selected only when
                                // its CreationName contains the Oracle ADO.NET name. In every
                                // other case the list is reloaded with no connection preselected.
                                if (connection.CreationName.Contains("ADO.NET:Oracle.DataAccess.Client"))
                                {
                                    LoadAdoNetOracleConnectionsList(DestinationConnectionManagerComboBox, _mConnections, connection.ID);
                                }
                                else
                                {
                                    MessageHandler.ShowMessage("You must select an ADO.NET Oracle connection manager", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                                    LoadAdoNetOracleConnectionsList(DestinationConnectionManagerComboBox, _mConnections, string.Empty);
                                }
                            }
                            else
                            {
                                LoadAdoNetOracleConnectionsList(DestinationConnectionManagerComboBox, _mConnections, string.Empty);
                            }
                        }
                        else
                        {
                            // When the dialog creates nothing, the combo falls back to its first
                            // entry.
                            DestinationConnectionManagerComboBox.SelectedIndex = 0;
                        }
                        return;
                    }
                }

                // _mIsLoading is false at this point, so a connection change always marks the
                // table list stale for the next click.
                if (_mIsLoading == false)
                {
                    _mTablesNeedRefreshed = true;
                }

                ConnectionManager selectedManager = GetSelectedConnectionManager(DestinationConnectionManagerComboBox.SelectedItem.ToString(), _mConnections);
                // The table and mapping controls are enabled only when the selected name resolves
                // to a connection manager.
                if (selectedManager != null)
                {
                    ChangeFormToShowDestinationOptions();
                    MappingsGroup.Enabled = true;
                }
            }
            catch (Exception ex)
            {
                MessageHandler.ShowErrorMessage(ex.Message, "Error");
            }
        }

        private void DestinationTableNameComboBox_Click(object sender, EventArgs e)
        {
            try
            {
                // The HideLoading call in the finally block also runs when this check returns
                // early.
                if (DestinationConnectionManagerComboBox.SelectedItem.ToString() == SelectConnectionManager)
                {
                    return;
                }

                // Load the destination tables when none are listed yet or the list is stale
                if (DestinationTableNameComboBox.Properties.Items.Count == 0 || _mTablesNeedRefreshed)
                {
                    ShowLoading(string.Empty, "Loading Tables...");
                    // The flag is cleared before loading. If loading fails, another load is
                    // attempted on a later click only while the list is still empty.
                    _mTablesNeedRefreshed = false;
                    LoadTablesFromConnectionManagerIntoCombobox(GetSelectedConnectionManager(), DestinationTableNameComboBox);
                    if (!string.IsNullOrEmpty(_mPreviousSelectedDestinationTableName))
                    {
                        // The previous table is reselected by its text. When it is no longer in
                        // the list, the index becomes -1.
                        DestinationTableNameComboBox.SelectedIndex =
                           GetSelectedIndexFromListItem(DestinationTableNameComboBox, _mPreviousSelectedDestinationTableName);
                    }
                    DestinationTableNameComboBox.ShowPopup();
                }
            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
            finally
            {
                HideLoading();
            }
        }

        private ConnectionManager GetSelectedConnectionManager()
        {
            return GetSelectedConnectionManager(DestinationConnectionManagerComboBox.SelectedItem.ToString(),
                                                _mConnections);
        }

        private DbConnection GetDbConnectionFromConnectionManager(ConnectionManager manager)
        {
            // The connection manager's inner object is cast to
            // IDTSConnectionManagerDatabaseParameters100 to get a schema connection. A null
            // manager gives null, and a manager without that interface fails the cast.
            return manager != null ? (DbConnection)((IDTSConnectionManagerDatabaseParameters100)(manager.InnerObject)).GetConnectionForSchema() : null;
        }

        protected void LoadTablesFromConnectionManagerIntoCombobox(ConnectionManager manager,
                                                                      ComboBoxEdit comboBox)
        {
            if (manager != null)
            {
                DbConnection connection = null;
                try
                {
                    connection = GetDbConnectionFromConnectionManager(manager);
                    // The combo is cleared before the query, so after an error the list stays
                    // empty.
                    comboBox.Properties.Items.Clear();
                    // The rows are filtered to TYPE='USER' and sorted by owner and then
                    // table_name. Each row is shown as owner.table, so owner HR with table
                    // EMPLOYEES appears as "HR.EMPLOYEES".
                    DataRow[] rows = connection.GetSchema("Tables").Select("TYPE='USER'", "owner, table_name");
                    if (rows != null && rows.Length > 0)
                    {
                        for (int index = 0; index <= rows.Length - 1; index++)
                        {
                            DataRow row = rows[index];
                            comboBox.Properties.Items.Add(string.Format("{0}.{1}", row["owner"], row["table_name"]));
                        }
                    }
                    else
                    {
                        MessageHandler.ShowMessage(string.Format("Could not find any tables in {0}", connection.Database),
                            "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    }
                }
                catch (Exception ex)
                {
                    MessageHandler.ShowMessage(string.Format("Error occurred in LoadTablesFromConnectionManager: {0}", ex.ToString()), "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }
                finally
                {
                    // The connection is closed only when it is open, whether the load succeeded or
                    // failed.
                    if (connection != null && connection.State == ConnectionState.Open)
                    {
                        connection.Close();
                    }
                }
            }
        }

        private void DestinationTableNameComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                if (_mIsLoading)
                {
                    return;
                }
                // Clearing the schema copy makes LoadColumnMappingsAndMetadataTables query the
                // newly chosen table's columns.
                _mExternalColumnMapping = null;
                LoadColumnMappingsAndMetadataTables(DestinationTableNameComboBox.SelectedItem.ToString());
            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        private void TableVariableComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                if (_mIsLoading)
                {
                    return;
                }
                // The create-variable entry asks for a new string variable in the User namespace,
                // with "TableName" as the suggested name and no container. The list is then
                // reloaded with the new variable selected, or reset to the first entry when the
                // prompt is cancelled or the service is unavailable.
                if (TableVariableComboBox.SelectedItem.ToString() == CreateNewVariable)
                {
                    DtsContainer element = null;
                    var variableService = _mServiceProvider.GetService(typeof(IDtsVariableService)) as IDtsVariableService;
                    if (variableService != null)
                    {
                        Variable variable = variableService.PromptAndCreateVariable(this, element, "TableName", "User", typeof(string));
                        if (variable != null)
                        {
                            LoadVariablesIntoComboBox(_mVariables, TableVariableComboBox, GetStringTypeCodes(), variable.Name);
                        }
                        else
                        {
                            TableVariableComboBox.SelectedIndex = 0;
                        }
                    }
                    else
                    {
                        TableVariableComboBox.SelectedIndex = 0;
                    }
                }
                else
                {
                    // Unlike a table selection, this does not clear _mExternalColumnMapping, so a
                    // schema copy already held is reused. Errors thrown by GetTableVariableValue
                    // are shown as messages by the catch below.
                    LoadColumnMappingsAndMetadataTables(GetTableVariableValue());
                }
            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        private string GetTableVariableValue()
        {
            string variableName = TableVariableComboBox.SelectedItem.ToString();
            // The "select variable" placeholder and a variable whose value is empty both raise an
            // exception, so no mapping load runs with a missing table name.
            if (variableName == SelectNewVariable)
            {
                throw new Exception("You must select a variable.");
            }
            string tableName = _mVariables[variableName].Value.ToString();
            if (string.IsNullOrEmpty(tableName))
            {
                throw new Exception("The variable '" + variableName + "' is empty. Please choose a variable with a valid table name.");
            }
            return tableName;
        }

        private void UpsertMethodLookupEdit_EditValueChanged(object sender, EventArgs e)
        {
            // In Standard mode the DML checkboxes are shown and the row-flag tab is hidden. With
            // BulkUpdate both row-count combos are disabled; with any other update method they
            // keep whatever enabled state they had.
            if ((OracleUpsertDestination.UpsertMethod)UpsertMethodLookupEdit.EditValue == OracleUpsertDestination.UpsertMethod.Standard)
            {
                RowFlagColumnComboBox.Visible = false;
                UpdateActionCheckbox.Visible = true;
                InsertActionCheckbox.Visible = true;
                DmlActionsLabel.Text = @"Destination DML Actions:";
                UpdateMethodTabPage.PageVisible = UpdateActionCheckbox.Checked;
                RowFlagTabPage.PageVisible = false;
                if ((OracleUpsertDestination.UpsertUpdateMethod)UpdateMethodLookupEdit.EditValue == OracleUpsertDestination.UpsertUpdateMethod.BulkUpdate)
                {
                    UpdateRowCountVariableComboBox.Enabled = false;
                    InsertRowCountVariableComboBox.Enabled = false;
                }
            }
            else
            {
                RowFlagColumnComboBox.Visible = true;
                // In row-flag mode the first column is selected when none is chosen, so a flag
                // column is always preset.
                if (RowFlagColumnComboBox.SelectedIndex == -1)
                {
                    RowFlagColumnComboBox.SelectedIndex = 0;
                }
                UpdateActionCheckbox.Visible = false;
                InsertActionCheckbox.Visible = false;
                DmlActionsLabel.Text = @"Row Flag Column from Source:";
                UpdateMethodTabPage.PageVisible = false;
                RowFlagTabPage.PageVisible = true;
                UpdateRowCountVariableComboBox.Enabled = true;
                InsertRowCountVariableComboBox.Enabled = true;
            }
        }

        private void UpdateActionCheckbox_CheckedChanged(object sender, EventArgs e)
        {
            UpdateMethodTabPage.PageVisible = UpdateActionCheckbox.Checked;
        }

        /// <summary>
        /// Rows are read from the grid's bound list, not from _mColumnMappings, which only decides
        /// whether the grid is read at all. The grid must be bound to a List&lt;ColumnMapping&gt;.
        /// A row is kept only when both its input column name and its ID are non-empty, and the
        /// result is empty when no mappings were built.
        /// </summary>
        private List<ColumnMapping> GetMappedColumns()
        {
            var newMappings = new List<ColumnMapping>();
            if (_mColumnMappings != null)
            {
                var rows = (List<ColumnMapping>)GridControl1.DataSource;
                foreach (ColumnMapping mapping in rows)
                {
                    if (!string.IsNullOrEmpty(mapping.InputColumnID) && !string.IsNullOrEmpty(mapping.InputColumn))
                    {
                        newMappings.Add(mapping);
                    }
                }
            }
            return newMappings;
        }
    }
}
