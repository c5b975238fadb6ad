/*
 * Checks the Oracle upsert destination form's settings and then writes them to the SSIS
 * component's design-time metadata, and handles the form's control events. SaveFormProperties runs
 * its checks in a fixed order. The first check that fails shows a message, usually switches to the
 * tab that needs attention, and returns false before anything is written.
 * GetUpdateMethodColumnMappings builds the compare mappings from the tree list or from the
 * last-update combos, and CheckIfColumnIsMappedToDestinationColumn resolves _mColumnMappings back
 * to input column names through lineage IDs. The load and checkbox handlers share the _mIsLoading
 * flag so that changes made during load are ignored. The row-count variable combos can create a
 * new variable and then reload both combos.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraGrid.Columns;
using DtsPipelineWrap = Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.Components.Destinations.OracleUpsert;
using DevExpress.XtraTreeList.Nodes;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using DevExpress.XtraGrid.Views.Grid;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using Telerik.Windows.Controls;
using GarbeNix.TaskFactory.Components.UI.Properties;

#endregion

namespace GarbeNix.TaskFactory.Components.UI.Destinations.OracleUpsert
{
    /// <summary>
    /// The Upsert Destination Form.
    /// </summary>
    public partial class OracleUpsertForm : BaseForm
    {
        #region *** Save Properties ***
        /// <summary>
        /// Save the properties of the Upsert Destination Component.
        /// </summary>
        /// <returns></returns>
        bool SaveFormProperties()
        {
            //Check that a connection manager has been specified - must have one
            //regardless.
            if(DestinationConnectionManagerComboBox.SelectedItem.ToString() == SelectConnectionManager)
            {
                // The connection manager is checked first, comparing the selected item's text with
                // the SelectConnectionManager placeholder. Returning false here leaves all
                // metadata untouched, because nothing is written until every check below has
                // passed.
                MessageHandler.ShowMessage("You must select a connection manager before saving"
                    , "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                return false;
            }
            // EditValue is unboxed straight to the enum, so the lookup edit must hold an
            // UpsertUpdateMethod value or this cast throws.
            OracleUpsertDestination.UpsertUpdateMethod updateMethod = (OracleUpsertDestination.UpsertUpdateMethod)UpdateMethodLookupEdit.EditValue;

            #region validation
            //If comparing all columns, then there no correlation necessary because we're comparing everything.
            List<ColumnMapping> updateColumnMappings = GetUpdateMethodColumnMappings();

            // Only LastUpdateCompare and ColumnCompare have extra requirements. Any other update
            // method passes this block with no further checks.
            if (updateMethod == OracleUpsertDestination.UpsertUpdateMethod.LastUpdateCompare)
            {
                // A SelectedIndex of -1 means nothing is chosen in that combo. Both the source and
                // the destination last-update column are required.
                if (SourceUpdateMethodColumnComboBox.SelectedIndex == -1 || DestinationUpdateMethodColumnComboBox.SelectedIndex == -1)
                {
                    //The last update columns were not mapped to the sources and destination
                    MessageHandler.ShowMessage("Please select the source and destination 'Last Updated' columns in the Update Methods tab."
                        , "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    XtraTabControl1.SelectedTabPage = UpdateMethodTabPage;
                    return false;
                }
                else
                {
                    //If the update method is set to Last Update, then also may want to check that the input (Customer Key) column is mapped to a destination column to prevent perfroming a 
                    //lookup without a correlation - which could result in an error.
                    if (!CheckIfColumnIsMappedToDestinationColumn(SourceUpdateMethodColumnComboBox.SelectedItem.ToString()))
                    {
                        // The format string uses {0} twice, and both places are filled with the
                        // same source column name.
                        MessageHandler.ShowMessage(String.Format("The column '{0}' is used as the Last Update column as part of the Update Method but it not mapped to an destination column. Please map '{0}' to a destination column.",
                            SourceUpdateMethodColumnComboBox.SelectedItem.ToString()), "Information", MessageBoxButtons.OK
                            , MessageBoxIcon.Asterisk);
                        // The user is sent to the General tab here rather than the Update Methods
                        // tab, because what is missing is a column mapping, not the last-update
                        // selection.
                        XtraTabControl1.SelectedTabPage = GeneralTabPage;
                        return false;
                    }
                }
            }
            else if (updateMethod == OracleUpsertDestination.UpsertUpdateMethod.ColumnCompare && updateColumnMappings.Count == 0)
            {
                // This fails when no tree nodes are checked. For example, a tree with three nodes
                // and none checked makes GetUpdateMethodColumnMappings return an empty list, so
                // Count is 0.
                MessageHandler.ShowMessage("Please select the columns that you would like to compare as part of the update process or change the Update Method to Bulk Update."
                    , "Information", MessageBoxButtons.OK
                    , MessageBoxIcon.Asterisk);
                XtraTabControl1.SelectedTabPage = UpdateMethodTabPage;
                return false;
            }

            // The upsert method is read separately from the update method. The row flag checks
            // below apply only to RowFlagCompare.
            OracleUpsertDestination.UpsertMethod upsertMethod = (OracleUpsertDestination.UpsertMethod)UpsertMethodLookupEdit.EditValue;
            if (upsertMethod == OracleUpsertDestination.UpsertMethod.RowFlagCompare)
            {
                // The selected row flag column is compared by text with the SelectRowFlagColumn
                // placeholder entry.
                if (RowFlagColumnComboBox.SelectedItem.ToString() == SelectRowFlagColumn)
                {
                    MessageHandler.ShowMessage("Please select the Row Flag Column from Source", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    XtraTabControl1.SelectedTabPage = GeneralTabPage;
                    return false;
                }
                else if (InsertValueForRowFlagTextbox.Text.Trim().Length == 0)
                {
                    // The four value boxes are checked in order: insert, update, delete, reject.
                    // Trim makes whitespace-only text count as empty, and only the first empty box
                    // is reported.
                    MessageHandler.ShowMessage("Please enter the Insert Value of the Row Flag Column", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    XtraTabControl1.SelectedTabPage = RowFlagTabPage;
                    return false;
                }
                else if (UpdateValueForRowFlagTextbox.Text.Trim().Length == 0)
                {
                    MessageHandler.ShowMessage("Please enter the Update Value of the Row Flag Column", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    XtraTabControl1.SelectedTabPage = RowFlagTabPage;
                    return false;
                }
                else if (DeleteValueForRowFlagTextbox.Text.Trim().Length == 0)
                {
                    MessageHandler.ShowMessage("Please enter the Delete Value of the Row Flag Column", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    XtraTabControl1.SelectedTabPage = RowFlagTabPage;
                    return false;
                }
                else if (RejectValueForRowFlagTextbox.Text.Trim().Length == 0)
                {
                    MessageHandler.ShowMessage("Please enter the Reject Value of the Row Flag Column", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    XtraTabControl1.SelectedTabPage = RowFlagTabPage;
                    return false;
                }
                else
                {
                    //Make sure that if the column is numeric that the user entered a numeric value for insert update and delete.
                    try
                    {
                        // The row flag column is found by name in the first input's virtual input
                        // columns, using the text shown in the combo.
                        DtsPipelineWrap.IDTSVirtualInputColumn100 rowFlagColumn = mMetaData.InputCollection[0].GetVirtualInput().VirtualInputColumnCollection[RowFlagColumnComboBox.SelectedItem.ToString()];
                        // Only DT_I1, DT_I2, DT_I4, DT_I8, DT_UI2 and DT_UI4 trigger the numeric
                        // check. Any other type, such as a string column, accepts any non-empty
                        // text.
                        if (rowFlagColumn.DataType == DataType.DT_I1
                            || rowFlagColumn.DataType == DataType.DT_I2
                            || rowFlagColumn.DataType == DataType.DT_I4
                            || rowFlagColumn.DataType == DataType.DT_I8
                            || rowFlagColumn.DataType == DataType.DT_UI2
                            || rowFlagColumn.DataType == DataType.DT_UI4)
                        {
                            // numValue only receives the parse results and is never read. Each
                            // parse serves purely as a check.
                            int numValue = 0;
                            string errorMessage = "The selected column '{0}' is a numeric type and the value entered for the {1} value is non-numeric.";
                            // int.TryParse allows surrounding whitespace, so " 1 " passes, but
                            // values outside the 32-bit range fail. For example, "3000000000" is
                            // rejected even for a DT_I8 column.
                            if (!int.TryParse(InsertValueForRowFlagTextbox.Text, out numValue))
                            {
                                MessageHandler.ShowMessage(String.Format(errorMessage, rowFlagColumn.Name, "Insert"), "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                                XtraTabControl1.SelectedTabPage = RowFlagTabPage;
                                return false;
                            }
                            else
                            {
                                // The nested else branches repeat the same parse check for the
                                // update, delete and reject values, in that order, and stop at the
                                // first one that is not numeric.
                                if (!int.TryParse(UpdateValueForRowFlagTextbox.Text, out numValue))
                                {
                                    MessageHandler.ShowMessage(String.Format(errorMessage, rowFlagColumn.Name, "Update"), "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                                    XtraTabControl1.SelectedTabPage = RowFlagTabPage;
                                    return false;
                                }
                                else
                                {
                                    if (!int.TryParse(DeleteValueForRowFlagTextbox.Text, out numValue))
                                    {
                                        MessageHandler.ShowMessage(String.Format(errorMessage, rowFlagColumn.Name, "Delete"), "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                                        XtraTabControl1.SelectedTabPage = RowFlagTabPage;
                                        return false;
                                    }
                                    else
                                    {
                                        if (!int.TryParse(RejectValueForRowFlagTextbox.Text, out numValue))
                                        {
                                            MessageHandler.ShowMessage(String.Format(errorMessage, rowFlagColumn.Name, "Reject"), "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                                            XtraTabControl1.SelectedTabPage = RowFlagTabPage;
                                            return false;
                                        }
                                    }
                                }
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        MessageHandler.ShowMessage("Could not validate the row flag settings. Error was " + ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    }
                }
            }


            // Access mode needs a check only when the table name comes from a variable.
            OracleUpsertDestination.UpsertAccessModeEnum accessMode = (OracleUpsertDestination.UpsertAccessModeEnum)TableAccessModeLookupEdit.EditValue;
            if (accessMode == OracleUpsertDestination.UpsertAccessModeEnum.TableFromVariable)
            {
                // SelectNewVariable is the placeholder entry of the table variable combo, compared
                // by text.
                if (TableVariableComboBox.SelectedItem.ToString() == SelectNewVariable)
                {
                    MessageHandler.ShowMessage("You must select a variable.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    return false;
                }
            }
            #endregion
            
            // All writes start here and run only after every check above has passed.
            if (DestinationConnectionManagerComboBox.SelectedItem != null)
            {
                // The connection is looked up in _mConnections by the name shown in the combo.
                // Both the extended interface and its ID are set on the runtime connection named
                // "OracleConnection".
                mMetaData.RuntimeConnectionCollection["OracleConnection"].ConnectionManager = DtsConvert.GetExtendedInterface(_mConnections[DestinationConnectionManagerComboBox.SelectedItem.ToString()]);
                mMetaData.RuntimeConnectionCollection["OracleConnection"].ConnectionManagerID = _mConnections[DestinationConnectionManagerComboBox.SelectedItem.ToString()].ID;
            }
            if (DestinationTableNameComboBox.SelectedItem != null)
            {
                // The table name is written only when one is selected. Otherwise the existing
                // DestinationTableName property is left as it is.
                mDesignTimeComponent.SetComponentProperty("DestinationTableName", DestinationTableNameComboBox.SelectedItem.ToString());
            }
            // The two row-count variables are stored as the selected item objects themselves, not
            // as their ToString text.
            mDesignTimeComponent.SetComponentProperty("InsertRowsCountVariable", InsertRowCountVariableComboBox.SelectedItem);
            mDesignTimeComponent.SetComponentProperty("UpdateRowsCountVariable", UpdateRowCountVariableComboBox.SelectedItem);
            // The update method is stored as the enum value already read during validation.
            mDesignTimeComponent.SetComponentProperty("UpdateMethod", updateMethod);
            mDesignTimeComponent.SetComponentProperty("ActionInsert", InsertActionCheckbox.Checked);
            mDesignTimeComponent.SetComponentProperty("ActionUpdate", UpdateActionCheckbox.Checked);
            // TurnOffInternalTransaction takes the commit transaction checkbox state directly.
            mDesignTimeComponent.SetComponentProperty("TurnOffInternalTransaction", CommitTransactionCheckbox.Checked);
            mDesignTimeComponent.SetComponentProperty("Rebuild Temp Table Indexes", TurnOffTempTableIndexesCheckbox.Checked);
            mDesignTimeComponent.SetComponentProperty("Fail Component If After Script Throws Exception", FailAfterScriptCheckbox.Checked);
            mDesignTimeComponent.SetComponentProperty("Fail Component If Before Script Throws Exception", FailBeforeScriptCheckbox.Checked);
            // Both scripts are taken from the editors' Document.Text. An empty editor stores an
            // empty string.
            mDesignTimeComponent.SetComponentProperty("Before Script", BeforeScriptTextbox.Document.Text);
            mDesignTimeComponent.SetComponentProperty("After Script", AfterScriptTextBox.Document.Text);
            // Non-empty timeout text is stored as text, and empty text stores the integer 0. The
            // Validating handler below cancels leaving the box when the text is not an integer.
            if (CommandTimeoutTextbox.Text.Length > 0)
            {
                mDesignTimeComponent.SetComponentProperty("CommandTimeout", CommandTimeoutTextbox.Text);
            }
            else
            {
                mDesignTimeComponent.SetComponentProperty("CommandTimeout", 0);
            }
            // An empty batch size falls back to 500. For example, a blank textbox stores
            // BulkCopyBatchSize = 500, while "1000" is stored as the text "1000".
            if (BulkCopyBatchTextbox.Text.Length > 0)
            {
                mDesignTimeComponent.SetComponentProperty("BulkCopyBatchSize", BulkCopyBatchTextbox.Text);
            }
            else
            {
                mDesignTimeComponent.SetComponentProperty("BulkCopyBatchSize", 500);
            }
            // PostUpdateColumn keeps its previous value when no column is selected.
            if (PostUpdateColumnComboBox.SelectedItem != null)
            {
                mDesignTimeComponent.SetComponentProperty("PostUpdateColumn", PostUpdateColumnComboBox.SelectedItem.ToString());
            }

            mDesignTimeComponent.SetComponentProperty("UpsertMethod", upsertMethod);
            // The access mode is cast again from the lookup edit rather than reusing accessMode; both read
            // the same EditValue.
            mDesignTimeComponent.SetComponentProperty("AccessMode", (OracleUpsertDestination.UpsertAccessModeEnum)TableAccessModeLookupEdit.EditValue);
            // OpenRowsetVariable is written only in TableFromVariable mode. In other modes the
            // stored variable is left unchanged.
            if ((OracleUpsertDestination.UpsertAccessModeEnum)TableAccessModeLookupEdit.EditValue == OracleUpsertDestination.UpsertAccessModeEnum.TableFromVariable)
            {
                mDesignTimeComponent.SetComponentProperty("OpenRowsetVariable", TableVariableComboBox.SelectedItem);
            }

            if (upsertMethod == OracleUpsertDestination.UpsertMethod.RowFlagCompare)
            {
                // RowFlagCompare sets the first input's error row disposition to redirect. Any
                // other upsert method sets it to RD_NotUsed, so switching away from row flags
                // resets it.
                mMetaData.InputCollection[0].ErrorRowDisposition = DtsPipelineWrap.DTSRowDisposition.RD_RedirectRow;

                // The row flag column is stored as the selected item, and the four values are
                // stored as raw, untrimmed textbox text.
                mDesignTimeComponent.SetComponentProperty("RowFlagColumn", RowFlagColumnComboBox.SelectedItem);
                mDesignTimeComponent.SetComponentProperty("RowFlagColumnInsertValue", InsertValueForRowFlagTextbox.Text);
                mDesignTimeComponent.SetComponentProperty("RowFlagColumnUpdateValue", UpdateValueForRowFlagTextbox.Text);
                mDesignTimeComponent.SetComponentProperty("RowFlagColumnDeleteValue", DeleteValueForRowFlagTextbox.Text);
                mDesignTimeComponent.SetComponentProperty("RowFlagColumnRejectValue", RejectValueForRowFlagTextbox.Text);
            }
            else
            {
                mMetaData.InputCollection[0].ErrorRowDisposition = DtsPipelineWrap.DTSRowDisposition.RD_NotUsed;
            }
            // Returning true tells the caller that the settings were checked and written.
            return true;
        }

        /// <summary>
        /// Check if the last update column is mapped.
        /// </summary>
        /// <param name="sourceColumn"></param>
        /// <returns></returns>
        bool CheckIfColumnIsMappedToDestinationColumn(string sourceColumn)
        {
            // The virtual input columns are needed to turn each mapping's lineage ID back into a
            // column name.
            DtsPipelineWrap.IDTSVirtualInputColumnCollection100 inputColumns = mMetaData.InputCollection[0].GetVirtualInput().VirtualInputColumnCollection;
            bool found = false;

            // This is a linear scan that stops at the first match. Mappings with an empty
            // InputColumnID, meaning destination columns with no input, are skipped. For example,
            // InputColumnID "57" is converted to lineage ID 57; if that column is named
            // "LastModified", it matches a sourceColumn of "LastModified".
            foreach (ColumnMapping c in _mColumnMappings)
            {
                if(!string.IsNullOrEmpty(c.InputColumnID) &&  inputColumns.GetVirtualInputColumnByLineageID(Convert.ToInt32(c.InputColumnID)).Name == sourceColumn)
                {
                    found = true; 
                    break;
                }
            }
            return found;
        }

        /// <summary>
        /// Get the new column mappings from the Update Methods tab.
        /// </summary>
        /// <returns></returns>
        List<ColumnMapping> GetUpdateMethodColumnMappings()
        {
            // Update methods other than ColumnCompare and LastUpdateCompare return this list
            // empty.
            List<ColumnMapping> mappings = new List<ColumnMapping>();
            OracleUpsertDestination.UpsertUpdateMethod updateMethod = (OracleUpsertDestination.UpsertUpdateMethod)UpdateMethodLookupEdit.EditValue;
            
            if (updateMethod == OracleUpsertDestination.UpsertUpdateMethod.ColumnCompare)
            {
                // Only the nodes in TreeList1.Nodes are visited. Each checked node becomes a
                // mapping built from its InputColumn and DestinationColumn cell values.
                foreach (TreeListNode n in TreeList1.Nodes)
                {
                    if (n.Checked)
                    {
                        mappings.Add(new ColumnMapping { InputColumn = n["InputColumn"].ToString(), DestinationColumn = n["DestinationColumn"].ToString()});
                    }
                }
            }
            else if (updateMethod == OracleUpsertDestination.UpsertUpdateMethod.LastUpdateCompare)
            {
                // LastUpdateCompare always produces exactly one mapping, pairing the selected
                // source and destination last-update columns.
                ColumnMapping lastUpdateMapping = new ColumnMapping { InputColumn = SourceUpdateMethodColumnComboBox.SelectedItem.ToString(), DestinationColumn = DestinationUpdateMethodColumnComboBox.SelectedItem.ToString() };
                mappings.Add(lastUpdateMapping);
            }

            return mappings;
        }
        #endregion

        #region *** Control Events ***

        /// <summary>
        /// Form Load.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void OracleUpsertForm_Load(object sender, EventArgs e)
        {
            try
            {
                // _mIsLoading makes the checkbox handlers ignore changes while the form loads. The
                // finally block clears it even when loading fails.
                _mIsLoading = true;
                // Validate the existence of an input
                DtsPipelineWrap.IDTSVirtualInputColumnCollection100 inputColumns = mMetaData.InputCollection[0].GetVirtualInput().VirtualInputColumnCollection;
                // With no input columns, the thrown exception goes to the catch block, which shows
                // the message and closes the form.
                if (inputColumns == null || inputColumns.Count == 0)
                {
                    throw new Exception("You must add an input with at least one column before using the upsert destination task.");
                }
                // The column tree is docked to fill its container before the header text and icon
                // are set.
                TreeList1.Dock = DockStyle.Fill;

                TaskNameLabel.Text = "Oracle Upsert Destination";
                TaskDescriptionLabel.Text = "Configure the properties below to Upsert data to an Oracle table";
                // The header icon is fetched by resource name and cast to Image.
                this.IconPictureBox.Image = (Image)Resources.ResourceManager.GetObject("OracleDestination");
            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(ex.Message, "Could not load form", MessageBoxButtons.OK, MessageBoxIcon.Error);
                this.Close();
            }
            finally
            {
                _mIsLoading = false;
            }
        }

        /// <summary>
        /// Row Style Event.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void GridView1_RowStyle(object sender, RowStyleEventArgs e)
        {
            // The sender is cast to GridView, so this handler must be attached to a GridView.
            GridView view = (GridView)sender;

            // Negative row handles do not refer to data rows, so those rows keep their default
            // appearance.
            if (e.RowHandle >= 0)
            {
                ColumnMapping row = (ColumnMapping)view.GetRow(e.RowHandle);
                // Key rows are green no matter what else is set. Non-key rows are yellow when
                // mapped to an input column (non-empty InputColumnID) and white otherwise.
                if (row.IsKey)
                {
                    e.Appearance.BackColor = Color.LightGreen;
                }
                else
                {
                    if (!string.IsNullOrEmpty(row.InputColumnID))
                    {
                        e.Appearance.BackColor = Color.LightYellow;
                    }
                    else
                    {
                        e.Appearance.BackColor = Color.White;
                    }
                }
            }
        }

        /// <summary>
        /// Changed index for table variables.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void InsertRowCountVariableComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // CreateNewVariable is a command entry in the combo. Selecting it opens the
                // create-variable prompt instead of choosing a variable.
                if (InsertRowCountVariableComboBox.SelectedItem.ToString() == CreateNewVariable)
                {
                    DtsContainer containerForNewVariable = null;
                    // The prompt suggests an Int64 variable named InsertRowCount in the User
                    // namespace, with a null container passed in.
                    Variable newVariable = ((IDtsVariableService)_mServiceProvider.GetService(typeof(IDtsVariableService))).PromptAndCreateVariable(this, containerForNewVariable, "InsertRowCount", "User", typeof(Int64));
                    if (newVariable != null)
                    {
                        // Both combos are reloaded so the new variable appears in each. The update
                        // combo passes its current selection so that selection is kept.
                        LoadVariablesIntoComboBox(_mVariables, InsertRowCountVariableComboBox, GetIntTypeCodes(), newVariable.Name);
                        LoadVariablesIntoComboBox(_mVariables, UpdateRowCountVariableComboBox, GetIntTypeCodes(), UpdateRowCountVariableComboBox.SelectedItem.ToString());
                    }
                    else
                    {
                        // If the prompt is cancelled, the combo goes back to its first entry so
                        // the CreateNewVariable command is not left selected.
                        InsertRowCountVariableComboBox.SelectedIndex = 0;
                    }
                }
            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(ex.Message
                    , "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Value Changed for the variable.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void UpdateRowCountVariableComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                if (UpdateRowCountVariableComboBox.SelectedItem.ToString() == CreateNewVariable)
                {
                    DtsContainer containerForNewVariable = null;
                    // This mirrors the insert handler, with the suggested name UpdateRowCount.
                    Variable newVariable = ((IDtsVariableService)_mServiceProvider.GetService(typeof(IDtsVariableService))).PromptAndCreateVariable(this, containerForNewVariable, "UpdateRowCount", "User", typeof(Int64));
                    if (newVariable != null)
                    {
                        // The update combo selects the new variable, and the insert combo is
                        // reloaded while keeping its current selection.
                        LoadVariablesIntoComboBox(_mVariables, UpdateRowCountVariableComboBox, GetIntTypeCodes(), newVariable.Name);
                        LoadVariablesIntoComboBox(_mVariables, InsertRowCountVariableComboBox, GetIntTypeCodes(), InsertRowCountVariableComboBox.SelectedItem.ToString());
                    }
                    else
                    {
                        // If the prompt is cancelled, the combo goes back to its first entry.
                        UpdateRowCountVariableComboBox.SelectedIndex = 0;
                    }
                }
            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(ex.Message
                    , "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Input column lookup.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void InputColumnsLookupEdit_EditValueChanged(object sender, EventArgs e)
        {
            try
            {
                ((ColumnMapping)GridView1.GetRow(GridView1.GetSelectedRows()[0])).InputColumn = ((LookUpEdit)sender).Text;
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Validating command timeout.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void CommandTimeoutTextbox_Validating(object sender, CancelEventArgs e)
        {
            // Empty text also fails TryParse, so Cancel keeps focus in the box until it holds an
            // integer such as "30".
            int result = 0;
            if (!int.TryParse(CommandTimeoutTextbox.Text, out result))
            {
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Validating Bulk copy batch.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void BulkCopyBatchTextbox_Validating(object sender, CancelEventArgs e)
        {
            // Any text that int.TryParse accepts passes here, including negative values such as
            // "-5".
            int result = 0;
            if (!int.TryParse(BulkCopyBatchTextbox.Text, out result))
            {
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Set Before and after script with warning label.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void CommitTransactionCheckbox_CheckedChanged(object sender, EventArgs e)
        {
            // Changes made while the form loads are ignored, so the labels are not toggled then.
            if (_mIsLoading) return;
            // The "disabled" labels for the scripts are shown whenever the checkbox is unchecked.
            BeforeScriptDisabledLabel.Visible = !CommitTransactionCheckbox.Checked;
            AfterScriptDisabledLabel.Visible = !CommitTransactionCheckbox.Checked;
        }

        /// <summary>
        /// Warn about turning transactions on because it could make the before and after scripts not run.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void CommitTransactionCheckbox_EditValueChanging(object sender, ChangingEventArgs e)
        {
            // No warning is shown while loading.
            if (_mIsLoading) return;
            // No warning is shown when both script editors are empty, because no script would be
            // affected.
            if (string.IsNullOrEmpty(BeforeScriptTextbox.Document.Text) && string.IsNullOrEmpty(AfterScriptTextBox.Document.Text)) return;
            // In this Changing event, Checked still holds the old value. The warning therefore
            // appears only when the box goes from checked to unchecked, which turns transactions
            // on.
            if (!CommitTransactionCheckbox.Checked) return;
            if (MessageHandler.ShowMessage("Turning on transactions will cause the before and after scripts not to execute. Are you sure you want to turn transactions on?", "Before and After Scripts Will Not Run", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk) == DialogResult.No)
            {
                // Answering No cancels the edit, so the checkbox stays checked.
                e.Cancel = true;
            }
        }
        
        /// <summary>
        /// Click Event that updates the refreshes the column mappings and the metadata.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void RefreshMetadataButton_Click(object sender, EventArgs e)
        {
            try
            {
                // The table name comes from the table variable in TableFromVariable mode, or
                // otherwise from the selected item in the table name combo.
                string tableName = (OracleUpsertDestination.UpsertAccessModeEnum)TableAccessModeLookupEdit.EditValue == OracleUpsertDestination.UpsertAccessModeEnum.TableFromVariable ? GetTableVariableValue() : this.DestinationTableNameComboBox.SelectedItem.ToString();
                // An empty table name ends the refresh silently and leaves the current mappings in
                // place.
                if (string.IsNullOrEmpty(tableName)) return;
                // _mExternalColumnMapping is cleared before the reload, so
                // LoadColumnMappingsAndMetadataTables runs without the previous value.
                this._mExternalColumnMapping = null;
                LoadColumnMappingsAndMetadataTables(tableName);
                // RefreshDataSource makes the grid show the rebuilt column mappings.
                this.GridControl1.RefreshDataSource();
            }
            catch(Exception ex)
            {
                MessageHandler.ShowMessage(ex.Message
                    , "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }
        #endregion
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // The designer component container is disposed only on an explicit Dispose, and the
            // base form always gets the call.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
