/*
 * Handles the update-method choice on the Oracle upsert editor and writes the user's column
 * mappings into the SSIS component metadata when saving. Changing the update method reshapes the
 * update group: bulk update hides it, column compare fills the tree list with mapped columns and
 * rechecks saved pairs, and last-update compare fills two combo boxes with date-typed source and
 * destination columns. Saving calls SaveFormProperties, then SaveColumnMappings, which unlinks and
 * strips every input column and rebuilds read-only columns and custom properties from the
 * mappings. Columns left without a mapping are then set to ignored. An exception thrown while
 * saving the mappings stops the save and keeps the form open.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Design;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.Components.Destinations.OracleUpsert;
using GarbeNix.TaskFactory.Components.UI.TFClasses;
using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.OracleUpsert
{
    public partial class OracleUpsertForm : BaseForm
    {
        #region Events

        /// <summary>
        /// Errors thrown by the column loaders, such as no usable date columns, are caught here and
        /// shown; the visibility and enabled changes made before the throw stay in place.
        /// </summary>
        private void UpdateMethodLookupEdit_EditValueChanged(object sender, EventArgs e)
        {
            try
            {
                var method = (OracleUpsertDestination.UpsertUpdateMethod)UpdateMethodLookupEdit.EditValue;
                switch (method)
                {
                    // Bulk update uses no comparison columns, so the group is hidden and both row
                    // count variable combos are disabled.
                    case OracleUpsertDestination.UpsertUpdateMethod.BulkUpdate:
                        UpdateGroupControl.Visible = false;
                        UpdateRowCountVariableComboBox.Enabled = false;
                        InsertRowCountVariableComboBox.Enabled = false;
                        break;
                    case OracleUpsertDestination.UpsertUpdateMethod.ColumnCompare:
                        UpdateGroupControl.Text = "Select columns to be used for update comparison.";
                        TreeList1.Tag = "Only rows in the destination where the selected source column values do not match the destination columns values will be updated.";
                        UpdateGroupControl.Visible = true;
                        UpdateRowCountVariableComboBox.Enabled = true;
                        InsertRowCountVariableComboBox.Enabled = true;
                        TreeList1.Visible = true;
                        SingleColumnPanel.Visible = false;

                        // The data source is set and ForceInitialize is called before
                        // CheckSelectedColumnMappings, so the tree's Nodes collection is built
                        // when the saved pairs are matched against it.
                        var mapping = GetMappedColumns();
                        TreeList1.DataSource = mapping;
                        TreeList1.ForceInitialize();
                        CheckSelectedColumnMappings(_mColumnUpdateMappings);
                        break;
                    case OracleUpsertDestination.UpsertUpdateMethod.LastUpdateCompare:

                        UpdateGroupControl.Text = "Select the 'Last Updated' column in the source and destination";
                        UpdateGroupControl.Visible = true;
                        UpdateRowCountVariableComboBox.Enabled = true;
                        InsertRowCountVariableComboBox.Enabled = true;
                        TreeList1.Visible = false;
                        SingleColumnPanel.Visible = true;

                        // Only the first saved update mapping supplies the preselected pair; a
                        // null or empty list leaves both combos with nothing selected.
                        var sourceColumn = string.Empty;
                        var destinationColumn = string.Empty;
                        if (_mColumnUpdateMappings != null && _mColumnUpdateMappings.Count > 0)
                        {
                            var updateMapping = _mColumnUpdateMappings[0];
                            sourceColumn = updateMapping.InputColumn;
                            destinationColumn = updateMapping.DestinationColumn;
                        }
                        LoadUpdateMethodSourceColumnsIntoComboBox(sourceColumn, method);

                        // The destination side is filtered by the .NET DateTime type, while the
                        // source side is filtered by the SSIS date data types.
                        var types = new[] { typeof(DateTime) };
                        LoadUpdateMethodDestinationColumnIntoComboBox(destinationColumn, types);

                        break;
                }
            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(ex.Message);
            }
        }

        /// <summary>
        /// LoadColumnsFromMetaDataForType returns how many columns it loaded; zero throws, and the
        /// message reaches the user through the EditValueChanged catch.
        /// </summary>
        private void LoadUpdateMethodDestinationColumnIntoComboBox(string selectedItem, Type[] types)
        {
            var destinationColumns = LoadColumnsFromMetaDataForType(_mExternalColumnMapping, DestinationUpdateMethodColumnComboBox, selectedItem, types);

            if (destinationColumns == 0)
                throw new Exception("There are not any columns in the source columns that can be used as the destination column. Please choose another update method.");
        }

        /// <summary>
        /// A node is checked only when both its InputColumn and DestinationColumn equal those of a
        /// saved mapping; nodes that do not match are left as they are, and a null list checks
        /// nothing.
        /// </summary>
        private void CheckSelectedColumnMappings(List<ColumnMapping> updateColumnMethods)
        {
            if(updateColumnMethods!=null)
            {
                foreach(DevExpress.XtraTreeList.Nodes.TreeListNode item in TreeList1.Nodes)
                {
                    if(updateColumnMethods.Find(e=>e.InputColumn == item["InputColumn"].ToString() && e.DestinationColumn == item["DestinationColumn"].ToString()) != null)
                        item.Checked = true;
                }
            }
        }


        /// <summary>
        /// The items are cleared first so that switching methods repeatedly does not add the same
        /// names twice. Only LastUpdateCompare adds types to the filter; for any other method the
        /// list stays empty, no column matches, and the method throws. A column is selected only
        /// when its name equals selectedItem, so an empty selectedItem usually leaves nothing
        /// selected.
        /// </summary>
        private void LoadUpdateMethodSourceColumnsIntoComboBox(string selectedItem, OracleUpsertDestination.UpsertUpdateMethod updateMethod)
        {
            SourceUpdateMethodColumnComboBox.Properties.Items.Clear();
            var dataTypes = new List<DataType>();
            if (updateMethod == OracleUpsertDestination.UpsertUpdateMethod.LastUpdateCompare)
            {
                var dtColumnTypes = new[] { DataType.DT_DATE, DataType.DT_DBDATE, DataType.DT_DBTIME, DataType.DT_DBTIMESTAMP };
                dataTypes.AddRange(dtColumnTypes);
            }
            
            var updateLastDateColumns = GetInputColumnsOfType(mMetaData, dataTypes);
            if (updateLastDateColumns.Count == 0)
                throw new Exception("There are not any datetime columns in the source columns that can be used as the 'Last Updated' column. Please choose another update method or add a datetime column to the source.");
            foreach (var col in updateLastDateColumns)
            {
                var index = SourceUpdateMethodColumnComboBox.Properties.Items.Add(col.Name);

                if (col.Name == selectedItem)
                    SourceUpdateMethodColumnComboBox.SelectedIndex = index;
            }
        }

        /// <summary>
        /// Only the first input's virtual columns are read; matches are returned in collection
        /// order. An empty type list gives an empty result, and a null column collection throws.
        /// </summary>
        private List<IDTSVirtualInputColumn100> GetInputColumnsOfType(IDTSComponentMetaData100 metaData, ICollection<DataType> typeArray)
        {
            var virtualInputColumns = metaData.InputCollection[0].GetVirtualInput().VirtualInputColumnCollection;
            var foundVirtualInputs = new List<IDTSVirtualInputColumn100>();
            if (virtualInputColumns != null)
            {
                foreach (IDTSVirtualInputColumn100 inputColumn in virtualInputColumns)
                {
                    if (typeArray.Contains(inputColumn.DataType))
                    {
                        foundVirtualInputs.Add(inputColumn);
                    }
                }
                return foundVirtualInputs;
            }
            throw new Exception("Could not retrieve the input columns");
        }

        /// <summary>
        /// SaveFormProperties returning false keeps the form open without a message. The update
        /// checkbox is passed as isUsingUpdate, so it decides whether a missing key blocks the
        /// save. An exception with an empty message works as a silent cancel, raised when the user
        /// asks to define a key. On success the form sets DialogResult to OK and hides.
        /// </summary>
        private void btnSave_Click(object sender, EventArgs e)
        {
            try
            {
                if (!SaveFormProperties())
                    return;

                bool updateCheckbox = false;

                try
                {
                    updateCheckbox = UpdateActionCheckbox.Checked;
                    SaveColumnMappings(mMetaData, _mColumnMappings, _mExternalColumnMapping, updateCheckbox);
                }
                catch (Exception updateException)
                {
                    if (updateException.Message.Length > 0) //can be empty string
                        MessageHandler.ShowMessage(updateException.Message);
                    return;
                }

                DialogResult = DialogResult.OK;
                Hide();


            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(ex.Message);
            }
        }

        /// <summary>
        /// Clearing every custom property before SaveColumnMappings re-adds them means no key,
        /// identity or match flag from an earlier save survives on a column that is no longer
        /// marked.
        /// </summary>
        private void RemovePropertiesFromInputColumns(IDTSComponentMetaData100 metaData)
        {
            foreach (IDTSInputColumn100 inputColumn in metaData.InputCollection[0].InputColumnCollection)
            {
                inputColumn.CustomPropertyCollection.RemoveAll();
            }
        }

        /// <summary>
        /// Returns the mappings whose destination name exists in _mExternalColumnMapping. It throws
        /// when currentMappings is null, when a required key is missing, or when nothing is mapped.
        /// </summary>
        private List<ColumnMapping> SaveColumnMappings(IDTSComponentMetaData100 metaData, List<ColumnMapping> currentMappings, List<ExternalMetadataColumnCopy> columns, bool isUsingUpdate = true)
        {

            // Setting the ID to 0 unlinks each input column from its external column; only the
            // mappings processed below link them again.
            foreach (IDTSInputColumn100 inputColumn in mMetaData.InputCollection[0].InputColumnCollection)
                inputColumn.ExternalMetadataColumnID = 0;

            RemovePropertiesFromInputColumns(metaData);
            var activeMappings = new List<ColumnMapping>();
            bool keySelected = false;
            var atLeastOneColumnMapped = false;

            if (currentMappings != null)
            {
                var updateMethod = (OracleUpsertDestination.UpsertUpdateMethod)UpdateMethodLookupEdit.EditValue;
                List<ColumnMapping> updateColumnMethods = null;
                //Retreives the users update mapping for the destination table.
                if (updateMethod != OracleUpsertDestination.UpsertUpdateMethod.BulkUpdate)
                    updateColumnMethods = GetUpdateMethodColumnMappings();

                var inputCollection = mMetaData.InputCollection[0];
                var virtualInput = inputCollection.GetVirtualInput();
                foreach (var mapping in currentMappings)
                {
                    // A mapping whose destination name has no entry in the external column list is
                    // dropped without any message and does not count as mapped.
                    var match = _mExternalColumnMapping.Where(a => a.Name == mapping.DestinationColumn).FirstOrDefault();

                    if (match != null)
                    {
                        activeMappings.Add(mapping);
                        IDTSExternalMetadataColumn100 newExternalColumn = null;
                        // The collection indexer throws for an unknown name, so the catch creates
                        // the external column and copies type, length, precision, scale and code
                        // page from the matched metadata.
                        try
                        {
                            newExternalColumn = inputCollection.ExternalMetadataColumnCollection[mapping.DestinationColumn];
                        }
                        catch
                        {
                            newExternalColumn = inputCollection.ExternalMetadataColumnCollection.New();
                            newExternalColumn.Name = mapping.DestinationColumn;
                            newExternalColumn.DataType = match.DataType;
                            newExternalColumn.Length = match.Length;
                            newExternalColumn.Precision = match.Precision;
                            newExternalColumn.Scale = match.Scale;
                            newExternalColumn.CodePage = match.CodePage;
                        }

                        // A mapping without an InputColumnID still counts as mapped and can still
                        // supply the key below, but no input column is created for it.
                        if (!string.IsNullOrEmpty(mapping.InputColumnID))
                        {
                            // InputColumnID holds a lineage ID as text; a non-numeric value makes
                            // Convert.ToInt32 throw and aborts the save. SetUsageType adds the
                            // column as read-only and returns the input column, which is then
                            // linked to the external column.
                            var virtualInputColumn = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(Convert.ToInt32(mapping.InputColumnID));
                            var inputColumn = mDesignTimeComponent.SetUsageType(inputCollection.ID, virtualInput, virtualInputColumn.LineageID, DTSUsageType.UT_READONLY);
                            inputColumn.ExternalMetadataColumnID = newExternalColumn.ID;

                            AddOrUpdateMappingProperty(mapping.DestinationColumn, inputColumn);
                            AddOrUpdateColumnProperty(mapping.IsKey, inputColumn, "IsKeyColumn", "Is Column A Key Column");
                            AddOrUpdateColumnProperty(mapping.IsDestinationIdentity, inputColumn, "IsIdentityColumn", "Is Column An Identity Column");

                            if (updateMethod != OracleUpsertDestination.UpsertUpdateMethod.BulkUpdate && updateColumnMethods != null)
                            {
                                foreach (var updateMethodMapping in updateColumnMethods) //Adds a "UpdateMatchColumn" property for each column the user marks during "Update by column." This column is used to compare input columns to destination columns. They are used in the where clauses of the update queries.
                                {
                                    // Matching is by input column name and stops at the first hit;
                                    // when that entry has no destination column, only the match
                                    // flag is written.
                                    if (updateMethodMapping.InputColumn == inputColumn.Name)
                                    {
                                        AddOrUpdateColumnProperty(true, inputColumn, "UseAsUpdateMatchColumn", "Set to true if the column will be used as a column match during updates");
                                        if (string.IsNullOrEmpty(updateMethodMapping.DestinationColumn)) break;
                                        AddOrUpdateColumnProperty(updateMethodMapping.DestinationColumn, inputColumn, "UpdateMethodDestinationColumn", "Update Method Destination Column");
                                        break;
                                    }
                                }
                            }
                        }
                        // Set for every mapping that matched an external column, whether or not an
                        // input column was created.
                        atLeastOneColumnMapped = true;

                        if (mapping.IsKey == true)
                            keySelected = true;
                    }
                }

                // Runs after all mappings are written, so a column that got no DestinationColumn
                // property in this pass is set to ignored.
                RemoveMappedInputColumnsNotInUse(virtualInput, inputCollection);

                // For every upsert method except row-flag compare, a key is required, but only when
                // the update action is checked.
                if ((OracleUpsertDestination.UpsertMethod)UpsertMethodLookupEdit.EditValue != OracleUpsertDestination.UpsertMethod.RowFlagCompare)
                {
                    // Nothing mapped also means no key, so with the update checkbox ticked this
                    // key error appears before the "map at least one column" error.
                    if (!keySelected && (isUsingUpdate))
                    {
                        throw new Exception("The mappings do not have a key selected for the destination table. A key must be selected.");
                    }
                }
                else
                {
                        // Any failure here is swallowed, for example when no row flag column is
                        // selected and SelectedItem is null, and the save goes on without marking
                        // a row flag column.
                        try
                        {
                            //used for defining row action in delete cases
                            var rowFlagColumnName = RowFlagColumnComboBox.SelectedItem.ToString(); 
                            var rowFlagColumn = virtualInput.VirtualInputColumnCollection[rowFlagColumnName];
                            var inputColumn = mDesignTimeComponent.SetUsageType(inputCollection.ID, virtualInput, rowFlagColumn.LineageID, DTSUsageType.UT_READONLY);
                            AddOrUpdateColumnProperty(true, inputColumn, "IsRowFlagColumn", "Is Row Flag Column");
                        }
                        catch (Exception) { }

                        // Answering Yes throws an exception with an empty message, which
                        // btnSave_Click catches without showing anything, so the form stays open;
                        // answering No continues the save without a key.
                        if (!keySelected)
                            if (MessageHandler.ShowMessage("A key has not been defined. If any updates or deletes are detected during the Upsert process they will be redirected to the error output. Would you like to define a key before saving?",
                                 "No key defined", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes)
                                throw new Exception(string.Empty);
                    
                }


                if (!atLeastOneColumnMapped)
                    throw new Exception("You must map at least one column before saving.");

                return activeMappings;

            }
            // Reached only when currentMappings is null.
            throw new Exception("The mappings need to be set before saving.");
        }

        private void AddOrUpdateMappingProperty(string destinationColumnName, IDTSInputColumn100 inputColumn)
        {
            AddOrUpdateColumnProperty(destinationColumnName, inputColumn, "DestinationColumn", "Mapped Column for Destination");
        }

        /// <summary>
        /// The indexer throws for a missing name, and the catch creates the property with its name
        /// and description; the value is then assigned in both cases. For example, a second call
        /// with "IsKeyColumn" only replaces the value and keeps the first description.
        /// </summary>
        private void AddOrUpdateColumnProperty(object propertyValue, IDTSInputColumn100 inputColumn, string propertyName, string description)
        {
            IDTSCustomProperty100 columnProperty = null;
            try
            {
                columnProperty = inputColumn.CustomPropertyCollection[propertyName];
            }
            catch
            {
                columnProperty = inputColumn.CustomPropertyCollection.New();
                columnProperty.Name = propertyName;
                columnProperty.Description = description;
            }
            columnProperty.Value = propertyValue;
        }

        /// <summary>
        /// Lineage IDs are collected first and their usage is changed afterwards, because setting a
        /// column to ignored removes it from the InputColumnCollection being enumerated. A property
        /// lookup that returns null counts as absent. Errors are shown in full and swallowed, so
        /// the caller's save goes on.
        /// </summary>
        private void RemoveMappedInputColumnsNotInUse(IDTSVirtualInput100 virtualInput, IDTSInput100 input)
        {
            try
            {
                var lineageIDsToRemove = new List<int>();

                foreach (IDTSInputColumn100 col in input.InputColumnCollection)
                {
                    if (GetCustomPropertyInCollection(col.CustomPropertyCollection, "DestinationColumn") == null ||  //if not mapped or it is the RowFlagColumn, it will be removed because it's not used in the upsert logic
                        GetCustomPropertyInCollection(col.CustomPropertyCollection, "IsRowFlagColumn") != null)
                        lineageIDsToRemove.Add(col.LineageID);
                }

                foreach (int id in lineageIDsToRemove)
                {
                    var virtualInputColumn = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(id);
                    mDesignTimeComponent.SetUsageType(input.ID, virtualInput, virtualInputColumn.LineageID, DTSUsageType.UT_IGNORED);
                }
            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(ex.ToString());
            }
        }

        #endregion

    }

}
