using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.OracleUpsert
{
    public partial class OracleUpsertForm : BaseForm
    {
        private readonly Microsoft.SqlServer.Dts.Runtime.Connections _mConnections;
        private readonly Microsoft.SqlServer.Dts.Runtime.Variables _mVariables;
        private readonly Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100 mMetaData;
        private readonly Microsoft.SqlServer.Dts.Pipeline.Wrapper.CManagedComponentWrapper mDesignTimeComponent;
        private System.Data.DataTable _mInputMetaDataTable;
        private List<TaskFactory.ColumnMapping> _mColumnMappings;
        private List<TaskFactory.ColumnMapping> _mColumnUpdateMappings;
        private readonly IServiceProvider _mServiceProvider;
        private string _mPreviousSelectedDestinationManager;
        private string _mPreviousSelectedDestinationTableName;
        private const string SelectRowFlagColumn = "<Select Row Flag Column>";
        private bool _mIsLoading;
        private bool _mTablesNeedRefreshed;
        private List<TaskFactory.ExternalMetadataColumnCopy> _mExternalColumnMapping;
        private System.ComponentModel.IContainer components;
        internal DevExpress.XtraTab.XtraTabControl XtraTabControl1;
        internal DevExpress.XtraTab.XtraTabPage GeneralTabPage;
        internal DevExpress.XtraEditors.GroupControl GroupControl1;
        internal DevExpress.XtraEditors.LabelControl LabelControl16;
        internal DevExpress.XtraEditors.LabelControl LabelControl11;
        internal DevExpress.XtraEditors.CheckEdit UpdateActionCheckbox;
        internal DevExpress.XtraEditors.CheckEdit InsertActionCheckbox;
        internal DevExpress.XtraEditors.LabelControl DmlActionsLabel;
        internal System.Windows.Forms.Label label1;
        internal System.Windows.Forms.Label lblDestinationTableName;
        internal DevExpress.XtraEditors.GroupControl MappingsGroup;
        internal DevExpress.XtraGrid.GridControl GridControl1;
        internal DevExpress.XtraGrid.Views.Grid.GridView GridView1;
        internal DevExpress.XtraGrid.Columns.GridColumn KeyColumn;
        internal DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit RepositoryItemCheckEdit2;
        internal DevExpress.XtraGrid.Columns.GridColumn InputColumn;
        internal DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit InputColumnsLookupEdit;
        internal DevExpress.XtraGrid.Columns.GridColumn DestinationColumn;
        internal DevExpress.XtraEditors.Repository.RepositoryItemComboBox RepositoryItemComboBox1;
        internal DevExpress.XtraTab.XtraTabPage UpdateMethodTabPage;
        internal DevExpress.XtraEditors.GroupControl GroupControl3;
        internal DevExpress.XtraEditors.LabelControl LabelControl10;
        internal DevExpress.XtraEditors.LabelControl LabelControl9;
        internal DevExpress.XtraEditors.GroupControl UpdateMethodGroupBox;
        internal DevExpress.XtraEditors.GroupControl UpdateGroupControl;
        internal DevExpress.XtraEditors.PanelControl SingleColumnPanel;
        internal DevExpress.XtraEditors.LabelControl LabelControl8;
        internal DevExpress.XtraEditors.LabelControl LabelControl7;
        internal DevExpress.XtraTreeList.TreeList TreeList1;
        internal DevExpress.XtraTreeList.Columns.TreeListColumn UpdateMethodSourceColumn;
        internal DevExpress.XtraTreeList.Columns.TreeListColumn UpdateMethodDestinationColumn;
        internal DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit RepositoryItemCheckEdit1;
        internal System.Windows.Forms.Label Label3;
        internal DevExpress.XtraTab.XtraTabPage DeleteMethodTabPage;
        internal DevExpress.XtraEditors.GroupControl GroupControl4;
        internal DevExpress.XtraEditors.PanelControl DeleteMethodUpdateRowPanel;
        internal System.Windows.Forms.ComboBox DeleteRowUpdateColumnComboBox;
        internal DevExpress.XtraEditors.TextEdit DeleteMethodColumnValueTextBox;
        internal DevExpress.XtraEditors.LabelControl LabelControl5;
        internal DevExpress.XtraEditors.LabelControl LabelControl4;
        internal System.Windows.Forms.ComboBox DeleteMethodComboBox;
        internal System.Windows.Forms.Label Label5;
        internal DevExpress.XtraTab.XtraTabPage AdvancedTabPage;
        internal DevExpress.XtraEditors.GroupControl GroupControl2;
        internal System.Windows.Forms.Label Label7;
        internal DevExpress.XtraEditors.CheckEdit CommitTransactionCheckbox;
        internal System.Windows.Forms.Label Label6;
        internal DevExpress.XtraEditors.LabelControl LabelControl6;
        internal DevExpress.XtraEditors.LabelControl LabelControl1;
        internal DevExpress.XtraEditors.LabelControl LabelControl2;
        internal System.Windows.Forms.Label Label4;
        internal DevExpress.XtraEditors.TextEdit CommandTimeoutTextbox;
        internal System.Windows.Forms.Label Label2;
        internal DevExpress.XtraTab.XtraTabPage RowFlagTabPage;
        internal DevExpress.XtraEditors.GroupControl GroupControl5;
        internal System.Windows.Forms.TextBox RejectValueForRowFlagTextbox;
        internal DevExpress.XtraEditors.LabelControl LabelControl15;
        internal System.Windows.Forms.TextBox UpdateValueForRowFlagTextbox;
        internal DevExpress.XtraEditors.LabelControl LabelControl14;
        internal System.Windows.Forms.TextBox DeleteValueForRowFlagTextbox;
        internal DevExpress.XtraEditors.LabelControl LabelControl13;
        internal System.Windows.Forms.TextBox InsertValueForRowFlagTextbox;
        internal DevExpress.XtraEditors.LabelControl LabelControl3;
        internal DevExpress.XtraEditors.LabelControl LabelControl12;
        internal DevExpress.XtraEditors.SimpleButton btnCancelNew;
        internal DevExpress.XtraEditors.SimpleButton btnSave;
        private DevExpress.XtraEditors.LookUpEdit TableAccessModeLookupEdit;
        private DevExpress.XtraEditors.ComboBoxEdit RowFlagColumnComboBox;
        private DevExpress.XtraEditors.LookUpEdit UpsertMethodLookupEdit;
        private DevExpress.XtraEditors.ComboBoxEdit TableVariableComboBox;
        private DevExpress.XtraEditors.ComboBoxEdit DestinationTableNameComboBox;
        private DevExpress.XtraEditors.LookUpEdit UpdateMethodLookupEdit;
        private DevExpress.XtraEditors.ComboBoxEdit DestinationUpdateMethodColumnComboBox;
        private DevExpress.XtraEditors.ComboBoxEdit SourceUpdateMethodColumnComboBox;
        private DevExpress.XtraEditors.ComboBoxEdit PostUpdateColumnComboBox;
        private DevExpress.XtraEditors.ComboBoxEdit UpdateRowCountVariableComboBox;
        private DevExpress.XtraEditors.ComboBoxEdit InsertRowCountVariableComboBox;
        private DevExpress.XtraEditors.ComboBoxEdit DestinationConnectionManagerComboBox;
        internal DevExpress.XtraEditors.LabelControl labelControl17;
        internal DevExpress.XtraEditors.LabelControl labelControl18;
        internal DevExpress.XtraEditors.TextEdit BulkCopyBatchTextbox;
        private DevExpress.XtraTab.XtraTabPage ScriptsTabPage;
        internal DevExpress.XtraEditors.GroupControl GroupControl8;
        internal DevExpress.XtraEditors.LabelControl LabelControl19;
        internal Alsing.Windows.Forms.SyntaxBoxControl AfterScriptTextBox;
        internal DevExpress.XtraEditors.CheckEdit FailAfterScriptCheckbox;
        internal DevExpress.XtraEditors.GroupControl GroupControl7;
        internal DevExpress.XtraEditors.LabelControl labelControl20;
        internal Alsing.Windows.Forms.SyntaxBoxControl BeforeScriptTextbox;
        internal DevExpress.XtraEditors.CheckEdit FailBeforeScriptCheckbox;
        internal Alsing.SourceCode.SyntaxDocument AfterScriptDocument;
        internal Alsing.SourceCode.SyntaxDocument BeforeScriptDocument;
        private DevExpress.XtraEditors.SplitContainerControl splitContainerControl1;
        internal DevExpress.XtraEditors.LabelControl BeforeScriptDisabledLabel;
        internal DevExpress.XtraEditors.LabelControl AfterScriptDisabledLabel;
        internal System.Windows.Forms.Label label8;
        internal DevExpress.XtraEditors.CheckEdit TurnOffTempTableIndexesCheckbox;
        internal System.Windows.Forms.Label label9;
        internal DevExpress.XtraEditors.SimpleButton RefreshMetadataButton;
        private System.Windows.Forms.Panel AfterScriptPanel;
        private System.Windows.Forms.Panel AfterScriptBottomPanel;
        private System.Windows.Forms.Panel AfterScriptTopPanel;
        private System.Windows.Forms.Panel BeforeScriptPanel;
        private System.Windows.Forms.Panel BeforeScriptBottomPanel;
        private System.Windows.Forms.Panel BeforeScriptTopPanel;

        protected override string HelpLinkURL
        {
            get
            {
                return "taskfactory-help-oracleupsert";
            }

            set
            {
                ////setting not allowed
            }
        }

        /// <summary>
        /// Gets or Sets value that identifies if this is a pro task
        /// </summary>
        protected override bool IsProTask
        {
            get { return true; }
            set
            {
            }
        }
        /// <summary>
        /// Method to load combo box with ado.net Oracle connections items
        /// </summary>
        /// <param name="comboBox">DevExpress combo box</param>
        /// <param name="connections">Connections collection</param>
        /// <param name="selectedConnectionManagerId">ID of the connection manager to select if any</param>
        protected void LoadAdoNetOracleConnectionsList(DevExpress.XtraEditors.ComboBoxEdit comboBox, Microsoft.SqlServer.Dts.Runtime.Connections connections, string selectedConnectionManagerId = "")
        {
            const string createConnidentifer = "<Create New Oracle ADO.NET Connection>";
            int selectedConnectionManagerIndex = 0;

            comboBox.Properties.Items.Clear();
            comboBox.Properties.Items.Add(SelectConnectionManager);
            comboBox.Properties.Items.Add(createConnidentifer);

            if (connections != null)
            {
                foreach (Microsoft.SqlServer.Dts.Runtime.ConnectionManager cm in
                    connections)
                {
                    if (cm.CreationName.Contains("ADO.NET:Oracle.DataAccess.Client"))
                    {
                        int newConnectionId = comboBox.Properties.Items.Add(cm.Name);
                        if (cm.ID == selectedConnectionManagerId)
                        {
                            selectedConnectionManagerIndex = newConnectionId;
                        }
                    }
                }
            }

            comboBox.SelectedIndex = selectedConnectionManagerIndex;
        }


        /// <summary>
        /// This method indexes the current meta data on first load
        /// and drops them into any given combobox object. It will only work on already
        /// created component objects. To update an object the combobox items must first be cleared.
        /// </summary>
        /// <param name="comboBox"></param>
        private void LoadColumnsForRowFlagColumn(DevExpress.XtraEditors.ComboBoxEdit comboBox)
        {
            //Enumerate the columns on the datagrid
            //and add the column to the given combo box
            comboBox.Properties.Items.Clear();
            comboBox.Properties.Items.Add(SelectRowFlagColumn);
            foreach (Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSVirtualInputColumn100 virtualInputColumn in mMetaData
                .InputCollection[0].GetVirtualInput().VirtualInputColumnCollection)
            {
                //ignore certain data types for a RowFlag (date and time types)
                if (virtualInputColumn.DataType != Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DATE &&
                    virtualInputColumn.DataType != Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBDATE &&
                    virtualInputColumn.DataType != Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIME &&
                    virtualInputColumn.DataType != Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP)
                {
                    comboBox.Properties.Items.Add(virtualInputColumn.Name);
                }
            }
        }

        public OracleUpsertForm(Microsoft.SqlServer.Dts.Runtime.Connections connections, Microsoft.SqlServer.Dts.Runtime.Variables variables, Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider)
        {
            #region Skinning

            try
            {
                DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black";
                DevExpress.Skins.SkinManager.EnableFormSkins();
                DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged();
            }
            catch (Exception)
            {
            }
            
            

            #endregion

            InitializeComponent();

            try
            {

                IsFreeTask = false; 

                //Setup form object's private variables
                _mIsLoading = true;
                _mConnections = connections;
                _mVariables = variables;
                this.mMetaData = metaData;
                _mServiceProvider = serviceProvider;

                this.mDesignTimeComponent = this.mMetaData.Instantiate();

                LoadAdoNetOracleConnectionsList(
                    this.DestinationConnectionManagerComboBox, 
                    _mConnections, 
                    this.GetConnectionManagerID(this.mMetaData, "OracleConnection"));

                this.LoadVariablesIntoComboBox(
                    _mVariables,
                    this.InsertRowCountVariableComboBox,
                    this.GetIntTypeCodes(),
                    "");

                this.LoadVariablesIntoComboBox(
                    _mVariables,
                    this.UpdateRowCountVariableComboBox,
                    this.GetIntTypeCodes(),
                    "");

                this.LoadVariablesIntoComboBox(
                    _mVariables,
                    this.TableVariableComboBox,
                    this.GetStringTypeCodes(),
                    "");

                //Update method lookup edits
                LoadLookupEditWithEnum(
                    this.UpdateMethodLookupEdit,
                    typeof(Components.Destinations.OracleUpsert.OracleUpsertDestination.UpsertUpdateMethod),
                    "Select Update Method");

                this.UpdateMethodLookupEdit.EditValue = Components.Destinations.OracleUpsert.OracleUpsertDestination.UpsertUpdateMethod.BulkUpdate;
                //Update method lookup edits

                LoadLookupEditWithEnum(
                    this.UpsertMethodLookupEdit,
                    typeof(Components.Destinations.OracleUpsert.OracleUpsertDestination.UpsertMethod),
                    "Select Upsert Method");

                this.UpsertMethodLookupEdit.EditValue = Components.Destinations.OracleUpsert.OracleUpsertDestination.UpsertMethod.Standard;
                //Upsert method lookup edits

                //Access Mode lookup edits
                LoadLookupEditWithEnum(
                    this.TableAccessModeLookupEdit,
                    typeof(Components.Destinations.OracleUpsert.OracleUpsertDestination.UpsertAccessModeEnum),
                    "Select Table Access Mode");

                this.TableAccessModeLookupEdit.EditValue = Components.Destinations.OracleUpsert.OracleUpsertDestination.UpsertAccessModeEnum.Table;
                //Access Mode lookup edits

                LoadColumnsForRowFlagColumn(this.RowFlagColumnComboBox);

                //Load connections and variables, etc
                LoadFormPropertiesAndSetPreviousVariables();
            }

            catch (Exception ex)
            {
                TFClasses.MessageHandler.ShowMessage(ex.Message);
            }
            finally
            {
                _mIsLoading = false;
            }
        }

        //store a selected post column for refreshing purposes
        private string _mSelectedPostUpdateColumn = string.Empty;

        /// <summary>
        /// This method creates the new column mappings to use within
        /// the form from the metadata kept buy the destination component.
        /// This will only occur if the input metadata or the destination metadata
        /// has changed since last load.
        /// </summary>
        /// <returns></returns>
        private List<TaskFactory.ColumnMapping> CreateUpdateMappingsFromMetadata(Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100 metaData)
        {
            List<TaskFactory.ColumnMapping> returnColumnMappings = new List<TaskFactory.ColumnMapping>();

            try
            {
                foreach (Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 col in
                    metaData.InputCollection[0].InputColumnCollection)
                {
                    Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomProperty100 useAsUpdateCustomProperty = GetCustomPropertyInCollection(col.CustomPropertyCollection, "UseAsUpdateMatchColumn");
                    if (useAsUpdateCustomProperty != null &&
                        !string.IsNullOrEmpty(useAsUpdateCustomProperty.Value.ToString()))
                    {
                        TaskFactory.ColumnMapping newMapping = new TaskFactory.ColumnMapping();
                        newMapping.InputColumn = col.Name;

                        Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomProperty100 destinationMappingCustomProperty = GetCustomPropertyInCollection(col.CustomPropertyCollection, "UpdateMethodDestinationColumn");
                        if (destinationMappingCustomProperty != null &&
                            !string.IsNullOrEmpty(destinationMappingCustomProperty.Value.ToString()))
                        {
                            newMapping.DestinationColumn = destinationMappingCustomProperty.Value.ToString();
                        }

                        returnColumnMappings.Add(newMapping);
                    }

                }
            }
            catch (Exception)
            {
            }

            if (returnColumnMappings.Count == 0)
            {
                returnColumnMappings = null;
            }

            return returnColumnMappings;
        }

        private List<TaskFactory.ExternalMetadataColumnCopy> CreateExternalColumnMappingsCopy(Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100 metaData)
        {
            List<TaskFactory.ExternalMetadataColumnCopy> returnColumnMappings = new List<TaskFactory.ExternalMetadataColumnCopy>();

            try
            {
                foreach (Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSExternalMetadataColumn100 externalMetadataColumn in metaData.InputCollection[0].ExternalMetadataColumnCollection)
                {
                    TaskFactory.ExternalMetadataColumnCopy externalMetadataColumnCopy =
                        new TaskFactory.ExternalMetadataColumnCopy(
                            externalMetadataColumn.Name,
                            externalMetadataColumn.DataType,
                            externalMetadataColumn.Length,
                            externalMetadataColumn.Precision,
                            externalMetadataColumn.Scale,
                            externalMetadataColumn.CodePage);

                    var inputColumn =
                        (from c in metaData.InputCollection[0].InputColumnCollection.Cast<Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100>()
                         where c.ExternalMetadataColumnID == externalMetadataColumn.ID
                         select c).FirstOrDefault();

                    if (inputColumn != null)
                    {
                        externalMetadataColumnCopy.IsKey = GetCustomPropertyValueInCollection<bool>(inputColumn.CustomPropertyCollection,
                            "IsKeyColumn", false);
                    }

                    returnColumnMappings.Add(externalMetadataColumnCopy);
                }
            }
            catch (Exception)
            {
            }

            return returnColumnMappings;
        }

        private void ClearPreviousColumnMappingsIfFormValuesChanged()
        {
            if (_mPreviousSelectedDestinationManager != null &&
                DestinationConnectionManagerComboBox.SelectedItem != null
                &&
                DestinationConnectionManagerComboBox.SelectedItem.ToString() !=
                _mPreviousSelectedDestinationManager)
            {
                _mColumnMappings = null;
            }

            if (_mPreviousSelectedDestinationTableName != null)
            {
                if ((Components.Destinations.OracleUpsert.OracleUpsertDestination.UpsertAccessModeEnum)TableAccessModeLookupEdit.EditValue == Components.Destinations.OracleUpsert.OracleUpsertDestination.UpsertAccessModeEnum.Table)
                {
                    if (DestinationTableNameComboBox.SelectedItem != null &&
                        DestinationTableNameComboBox.SelectedItem.ToString() != _mPreviousSelectedDestinationTableName)
                    {
                        _mColumnMappings = null;
                    }
                }
                else
                {
                    //choose a new variable?  clear the mappings
                    if ((TableVariableComboBox.SelectedItem != null && TableVariableComboBox.SelectedItem.ToString() == SelectNewVariable) ||
                        (TableVariableComboBox.SelectedItem != null &&
                        _mVariables[TableVariableComboBox.SelectedItem.ToString()].Value.ToString() !=
                        _mPreviousSelectedDestinationTableName))
                    {
                        _mColumnMappings = null;
                    }
                }
            }
        }

        /// <summary>
        /// This method creates a data table from the input meta data pipeline component that will be used with the query
        /// generation within the form
        /// </summary>
        /// <param name="metaData"></param>
        /// <returns></returns>
        private DataTable GetInputSchemaTable(Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100 metaData)
        {
            List<string> duplicateColumnTracker = GetDuplicateColumnNames(metaData);
            Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSVirtualInputColumnCollection100 virtualInputColumns = metaData.InputCollection[0].GetVirtualInput().VirtualInputColumnCollection;

            if (virtualInputColumns != null)
            {
                //create a blank data table
                System.Data.DataTable sourceTable = new System.Data.DataTable();

                //create the columns within the data table
                foreach (Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSVirtualInputColumn100 virtualInputColumn in
                    virtualInputColumns)
                {

                    System.Data.DataColumn sourceColumn = null;

                    if (!duplicateColumnTracker.Contains(virtualInputColumn.Name))
                    {
                        sourceColumn = new System.Data.DataColumn(virtualInputColumn.Name,
                            virtualInputColumn.DataType.GetType());
                    }
                    else
                    {
                        sourceColumn = new System.Data.DataColumn(string.Format("{0}.{1}", virtualInputColumn.UpstreamComponentName, virtualInputColumn.Name),
                           virtualInputColumn.DataType.GetType());
                    }

                    sourceTable.Columns.Add(sourceColumn);
                }

                return sourceTable;
            }
            else
            {
                throw new Exception("Could not retrieve the input columns");
            }
        }


        /// <summary>
        /// Loads a DevExpress Lookup Edit with Virtual Columns
        /// </summary>
        /// <param name="lookupEdit"></param>
        private void LoadVirtualColumnsIntoLookupEdit(DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit lookupEdit)
        {
            if (lookupEdit.DataSource == null)
            {
                lookupEdit.Columns.Clear();

                List<string> duplicateColumnTracker = GetDuplicateColumnNames(this.mMetaData);

                List<ListItem> selectColumns = new List<ListItem>();

                foreach (Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSVirtualInputColumn100 col in this.mMetaData.InputCollection[0].GetVirtualInput().VirtualInputColumnCollection)
                {
                    string colName = col.Name;
                    if (duplicateColumnTracker.Contains(col.Name))
                    {
                        colName = string.Format("{0}.{1}",
                            col.UpstreamComponentName,
                            col.Name);
                    }

                    selectColumns.Add(new ListItem()
                    {
                        Value = col.LineageID.ToString(),
                        Text = colName
                    });
                }

                selectColumns.Insert(0, new ListItem()
                {
                    Value = string.Empty,
                    Text = "<ignore>"
                });

                lookupEdit.Columns.Add(new DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"));
                lookupEdit.Columns[0].Visible = false;

                lookupEdit.Columns.Add(new DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"));
                lookupEdit.Columns[1].Caption = "Select Column";

                lookupEdit.DisplayMember = "Text";
                lookupEdit.ValueMember = "Value";

                lookupEdit.DataSource = selectColumns;

            }


        }

        /// <summary>
        /// Returns a selected connection manager
        /// </summary>
        /// <param name="connectionManagerName">connection manager name or ID</param>
        /// <param name="connections">collection of connection managers</param>
        /// <returns>Connection Manager objects</returns>
        private Microsoft.SqlServer.Dts.Runtime.ConnectionManager GetSelectedConnectionManager(string connectionManagerName, Microsoft.SqlServer.Dts.Runtime.Connections connections)
        {
            if (connectionManagerName == "<Create New ADO.net Connection>" ||
                connectionManagerName == "<Create New Oracle ADO.NET Connection>")
            {
                return null;
            }
            else if (connectionManagerName.Length > 0)
            {
                Microsoft.SqlServer.Dts.Runtime.ConnectionManager cm = connections[connectionManagerName];
                if (IsPackageInOfflineMode(cm))
                {
                    throw new Exception("Package is in offline mode. No connections will be made to the database.");
                }
                return cm;
            }

            return null;
        }

        /// <summary>
        /// Retrieves the selecte database table from the external connection
        /// </summary>
        /// <param name="tableName"></param>
        /// <param name="connectionManagerName"></param>
        /// <param name="connections"></param>
        /// <returns></returns>
        private List<TaskFactory.ExternalMetadataColumnCopy> GetDestinationSchemaTable(string tableName, string connectionManagerName, Microsoft.SqlServer.Dts.Runtime.Connections connections)
        {
            try
            {

                //Setup local variables
                DataTable schemaTable = new DataTable();
                var connectionManager = GetSelectedConnectionManager(connectionManagerName, connections);

                var conn = GetDbConnectionFromConnectionManager(connectionManager);

                var extendedColumnsCopy = new List<TaskFactory.ExternalMetadataColumnCopy>();

                string sql = string.Format("select * from {0} where 1=0", tableName);

                schemaTable = TaskFactory.Common.GetCommand(string.Empty, sql, conn, 0)
                    .ExecuteReader(CommandBehavior.KeyInfo | CommandBehavior.SchemaOnly)
                    .GetSchemaTable();


                if (schemaTable != null)
                {
                    foreach (System.Data.DataRow row in schemaTable.Rows)
                    {
                        Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType dtsDataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_EMPTY;
                        int length = 0;
                        int precision = 0;
                        int scale = 0;
                        int codepage = 0;


                        TaskFactory.Common.GetDtsTypeFromDataRecord(row, false, ref dtsDataType, ref length, ref precision, ref scale, ref codepage);

                        TaskFactory.ExternalMetadataColumnCopy extendedColumn = new TaskFactory.ExternalMetadataColumnCopy(row["ColumnName"].ToString(), dtsDataType,
                            length, precision, scale, codepage,
                            (bool)(row["IsReadOnly"]),
                            (bool)(row["IsKey"]));

                        extendedColumnsCopy.Add(extendedColumn);
                    }
                }

                return extendedColumnsCopy;
            }
            catch (Exception ex)
            {
                string destinationTableFailureMessage = string.Empty;
                if (ex.InnerException != null)
                {
                    destinationTableFailureMessage = string.Format("Failed retrieving destination table '{0}' schema. Error was '{1}'. Inner exception was '{2}'",
                          tableName, ex.Message, ex.InnerException.Message);
                }
                else
                {
                    destinationTableFailureMessage = string.Format("Failed retrieving destination table '{0}' schema. Error was '{1}'",
                          tableName, ex.Message);
                }

                TaskFactory.Components.UI.TFClasses.MessageHandler.ShowMessage(destinationTableFailureMessage);
            }
            return null;
        }

        private string GetIdentityColumnName(System.Data.DataTable destinationMetaData)
        {
            string isIdentityColumnName = "IsIdentity";
            if (destinationMetaData.Columns.Contains("IsAutoIncrement"))
            {
                isIdentityColumnName = "IsAutoIncrement";
            }
            return isIdentityColumnName;
        }

        /// <summary>
        /// Helper method to load column mappings into data grid
        /// </summary>
        /// <param name="metaData"></param>
        /// <param name="inputMetaData"></param>
        /// <param name="destinationMetaData"></param>
        /// <returns></returns>
        private List<TaskFactory.ColumnMapping> GetColumnMappingsFromMetaDataTables(Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100 metaData, System.Data.DataTable inputMetaData,
            List<TaskFactory.ExternalMetadataColumnCopy> destinationMetaData)
        {
            List<TaskFactory.ColumnMapping> returnColumnMappings = new List<TaskFactory.ColumnMapping>();


            //preserve the order of the destination table columns
            foreach (var column in destinationMetaData)
            {
                var inputColumn = (from c in metaData.InputCollection[0].GetVirtualInput().VirtualInputColumnCollection.Cast<Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSVirtualInputColumn100>()
                                   where c.Name.Equals(column.Name, StringComparison.OrdinalIgnoreCase)
                                   select c).FirstOrDefault();

                if (inputColumn != null && !column.IsReadOnly)
                {
                    TaskFactory.ColumnMapping newMapping = new TaskFactory.ColumnMapping();
                    newMapping.InputColumnID = Convert.ToString(inputColumn.LineageID);
                    newMapping.InputColumn = inputColumn.Name;
                    newMapping.DestinationColumn = column.Name;
                    newMapping.IsKey = Convert.ToBoolean(column.IsKey);

                    returnColumnMappings.Add(newMapping);
                }
                else
                {
                    TaskFactory.ColumnMapping newMapping = new TaskFactory.ColumnMapping();
                    newMapping.InputColumnID = String.Empty;
                    newMapping.InputColumn = "<ignore>";
                    newMapping.DestinationColumn = column.Name;
                    newMapping.IsKey = false;
                    returnColumnMappings.Add(newMapping);
                }


            }

            return returnColumnMappings;
        }

        /// <summary>
        /// This method determines if the current column mappings used to display
        /// the source/destiantion mapping values need to be updated. It will only create the new
        /// column mapping object if the destinatin metadata or the input metadata have changed since the last
        /// load.
        /// </summary>
        private void LoadListViewWithColumns()
        {
            try
            {
                if (_mColumnMappings == null)
                {
                    _mColumnMappings = GetColumnMappingsFromMetaDataTables(this.mMetaData, this._mInputMetaDataTable, this._mExternalColumnMapping);
                }

                AddNewlyAddedColumns();

                GridControl1.DataSource = _mColumnMappings;
            }
            catch (Exception ex)
            {
                TaskFactory.Components.UI.TFClasses.MessageHandler.ShowMessage("Failed to load listview with columns: " + ex.Message);
            }
        }

    }
}
