using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.Xml.Serialization;
using DevExpress.Data.Filtering;
using DevExpress.Data.Filtering.Helpers;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.Utils.Menu;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Filtering;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Drawing;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using GarbeNix.TaskFactory.Components.Destinations.FactTable;
using GarbeNix.TaskFactory.Components.UI.Properties;
using GarbeNix.TaskFactory.Components.UI.TFClasses;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.FactTable
{
    /// <summary>
    /// Fact Table Destination Custom UI
    /// </summary>
    public class FactTableDestinationForm : BaseForm
    {
        #region Fields
        /// <summary>
        /// Package connections; every handler resolves the selected connection manager by its combo
        /// text against this collection.
        /// </summary>
        private readonly Connections _connections;
        private readonly Variables _variables;
        /// <summary>
        /// Component metadata: read into the controls on load and overwritten by btnSave_Click, so
        /// cancelling leaves the custom properties as they were.
        /// </summary>
        private readonly IDTSComponentMetaData100 _metaData;
        /// <summary>
        /// Design-time wrapper created in the constructor; SetUsageType on it turns a virtual
        /// column into a read-only input column when mappings and lookup criteria are saved.
        /// </summary>
        private readonly CManagedComponentWrapper _designTimeComponent;
        private readonly IServiceProvider _serviceProvider;
        /// <summary>
        /// True only while the constructor runs, so SelectedIndexChanged handlers fired by
        /// programmatic selection return early; the finally block resets it even when loading
        /// fails.
        /// </summary>
        private bool _isLoading;
        /// <summary>
        /// One value editor shared by every filter column, so the right side of any lookup
        /// condition can pick an input column or a variable.
        /// </summary>
        private readonly RepositoryItemComboBox _filterComboBox = new RepositoryItemComboBox();

        /// <summary>
        /// Set when the connection changes; DestinationTableNameComboBox_Click clears it and
        /// requeries the table list.
        /// </summary>
        private bool _tablesNeedRefreshed;
        /// <summary>
        /// Same as _tablesNeedRefreshed for the lookup table combo; also set after saved lookups
        /// load, because that combo then holds only one saved name.
        /// </summary>
        private bool _lookupTablesNeedRefreshed;
        /// <summary>
        /// Table name given to a new lookup until a real table is chosen; selection and validation
        /// treat it as "no table".
        /// </summary>
        private const string DefaultLookup = "Lookup";


        /// <summary>
        /// Placeholder put first in the lookup table combo; choosing it stops
        /// LookupDimensionTableCombobox_SelectedIndexChanged before columns load.
        /// </summary>
        private const string SelectTable = "[Select Table]";

        /// <summary>
        /// The setter discards any value; the getter always returns the fixed help key.
        /// </summary>
        protected override string HelpLinkURL
        {
            get { return "taskfactory-help-facttabledestination"; }
            set { }
        }

        /// <summary>
        /// Always true; assignments are ignored.
        /// </summary>
        protected override bool IsProTask
        {
            get { return true; }
            set { }
        }

        /// <summary>
        /// Bound to the lookup list box and serialized into the "Lookups" property on save; edits
        /// in the grid and filter control change these objects directly.
        /// </summary>
        private List<DimensionLookup> _lookups = new List<DimensionLookup>();
        /// <summary>
        /// Schema cache keyed by the exact table name string, so "dbo.T" and "[dbo].[T]" are
        /// separate entries; entries are kept for the form's lifetime.
        /// </summary>
        private Dictionary<string, List<ExternalMetadataColumnCopy>> _schemaColumns = new Dictionary<string, List<ExternalMetadataColumnCopy>>();
        /// <summary>
        /// Null until built; null makes ValidateColumnMappings report no mappings and
        /// SaveColumnMappings return after clearing input column properties.
        /// </summary>
        private List<ColumnMapping> _mappings;
        /// <summary>
        /// Lookup whose settings are shown in the shared filter and failure-action controls;
        /// LoadLookupUI writes those controls back into it before switching to another lookup.
        /// </summary>
        private DimensionLookup _currentLookup;
        /// <summary>
        /// Check editor used only to paint the select-all box in the lookup grid's first column
        /// header.
        /// </summary>
        private RepositoryItemCheckEdit mCheckEdit;
        #endregion

        #region Constructor

        /// <summary>
        /// Runs in a fixed order: skin setup, controls, connection list, filter values, saved
        /// properties, then the header check editor and failure-action choices.
        /// </summary>
        public FactTableDestinationForm(Connections connections, Variables variables, IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider)
        {
            // Skin setup is optional; any failure is swallowed so the editor still opens with
            // default looks.
            try
            {
                DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black";
                DevExpress.Skins.SkinManager.EnableFormSkins();
                DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged();
            }
            catch (Exception)
            {
                
                //do nothing here
            }
            // Must run before any field below touches a control, since it creates them all.
            InitializeComponent();

            try
            {
                //set free task property on Form to false so top right free logo is not shown
                IsFreeTask = false;
                // Set before anything can fire a selection handler, so programmatic selections
                // below do not validate the server or rebuild mappings.
                _isLoading = true;
                _connections = connections;
                _variables = variables;
                _metaData = metaData;
                _serviceProvider = serviceProvider;
                // Instantiate gives the design-time interface later used for SetUsageType; it is
                // kept for the whole dialog.
                _designTimeComponent = _metaData.Instantiate();

                // Makes each lookup appear in the list box by its DisplayName property.
                LookupColumnsListBox.DisplayMember = "DisplayName";

                // Preselects the connection manager saved in the "FactTableDestinationConnection"
                // runtime connection; the handler ignores this selection because _isLoading is
                // true.
                LoadAdoNetConnectionsList(DestinationConnectionManagerComboBox, _connections, GetConnectionManagerID(_metaData, "FactTableDestinationConnection"));
                // Must run before LoadSavedProperties: selecting the first saved lookup loads its
                // filter columns, and they all use _filterComboBox as their value editor.
                LoadInputParametersRepositoryCombobox();
                // Failures here jump to the catch, so controls loaded after the failing step keep
                // their designer defaults.
                LoadSavedProperties();
                

                // Registers the check editor with the lookup grid so CustomDrawColumnHeader can
                // paint with it.
                mCheckEdit = (RepositoryItemCheckEdit)LookupColumnsGridControl.RepositoryItems.Add("CheckEdit");
                
                // Passes the failure-action enum type and a prompt text to the base helper that
                // fills the failure-action editor.
                LoadLookupEditWithEnum(LookupFailureActionLookupEdit,typeof(DimensionLookup.LookupFailureActionEnum),"Choose Action");
            }
            catch (Exception ex)
            {
                // Load errors are shown as information only; the dialog still opens with whatever
                // was loaded.
                MessageHandler.ShowMessage(ex.Message, @"Information", MessageBoxButtons.OK, MessageBoxIcon.Information, null);
            }
            finally
            {
                _isLoading = false;
            }
        }


        /// <summary>
        /// Reads every saved custom property into the controls and ends with LoadMappings, which
        /// relies on the table combo already holding the saved table name.
        /// </summary>
        private void LoadSavedProperties()
        {
            //get saved destination table
            if (!string.IsNullOrEmpty(_metaData.CustomPropertyCollection["DestinationTableName"].Value.ToString()))
            {
                // Only the saved table is added, so the combo shows it without querying the
                // server; DestinationTableNameComboBox_Click loads the full list later because the
                // count is at most one.
                var index =
                    DestinationTableNameComboBox.Properties.Items.Add(
                        DbFunctions.FixTableName(_metaData.CustomPropertyCollection["DestinationTableName"].Value.ToString()));
                DestinationTableNameComboBox.SelectedIndex = index;
            }

            //get saved lookups (if any)
            if (!string.IsNullOrEmpty(_metaData.CustomPropertyCollection["Lookups"].Value.ToString()))
            {
                // Criteria are rewritten from #lineageId tokens to readable names before binding,
                // because binding and selecting index 0 immediately loads the first lookup into
                // the filter control.
                _lookups = ListToXmlSerializer.DeserializeListObject<DimensionLookup>(_metaData.CustomPropertyCollection["Lookups"].Value.ToString());
                FixLookupCriteria(ref _lookups);
                LookupColumnsListBox.DataSource = _lookups;
                // Raises LookupColumnsListBox_SelectedIndexChanged, which has no _isLoading guard
                // and loads this lookup into the UI.
                LookupColumnsListBox.SelectedIndex = 0;
                _lookupTablesNeedRefreshed = true; //needed to now refresh the lookups
                // With saved lookups the tabs are enabled here; otherwise they stay disabled until
                // a destination table is selected.
                MainTabControl.Enabled = true;
            }

            // Convert.ToBoolean reads the stored property values for the two destination actions.
            InsertActionCheckbox.Checked = Convert.ToBoolean(_metaData.CustomPropertyCollection["Execute Inserts"].Value);
            UpdateActionCheckbox.Checked = Convert.ToBoolean(_metaData.CustomPropertyCollection["Execute Updates"].Value);

            FailAfterScriptCheckbox.Checked = Convert.ToBoolean(_metaData.CustomPropertyCollection["Fail Component If After Script Throws Exception"].Value);
            FailBeforeScriptCheckbox.Checked = Convert.ToBoolean(_metaData.CustomPropertyCollection["Fail Component If Before Script Throws Exception"].Value);

            // Both script editors load their saved SQL with the same embedded SQL syntax
            // definition resource.
            ControlsHelper.LoadSyntaxBox(_metaData.CustomPropertyCollection["Before Script"].Value.ToString(), BeforeScriptTextbox,
                     "GarbeNix.TaskFactory.Components.UI.Resources.SQLServer7_SQL.syn", true, true);

            ControlsHelper.LoadSyntaxBox(_metaData.CustomPropertyCollection["After Script"].Value.ToString(), AfterScriptTextBox,
                                "GarbeNix.TaskFactory.Components.UI.Resources.SQLServer7_SQL.syn", true, true);
            // Runs last because SyncTableColumns reads the selected connection and the selected
            // table set above.
            LoadMappings();

        }

        /// <summary>
        /// replaces the #lineageId tokens saved in the lookup criteria
        /// with the [component].[column] names of the matching input columns
        /// </summary>
        /// <param name="lookups"></param>
        private void FixLookupCriteria(ref List<DimensionLookup> lookups)
        {
            // Works through each lookup's criteria text in place. Example: with an input column of
            // lineage 12 named CustKey from component Src, "[Key] = #12" becomes "[Key] =
            // [Src].[CustKey]".
            foreach (var lookup in lookups)
            {
                if (!string.IsNullOrEmpty(lookup.LookupCriteria))
                {
                    // Captures the digits after each '#' as the lineage ID.
                    var varRegex = new Regex("#(\\d+)");
                    var matches = varRegex.Matches(lookup.LookupCriteria);
                    foreach (Match match in matches)
                    {
                        var searchValue = Convert.ToInt32(match.Groups[1].Value);
                        // Only the first input's columns are searched; a token whose lineage ID is
                        // not found there stays unchanged in the text.
                        var column = _metaData.InputCollection[0].InputColumnCollection.GetInputColumnByLineageID(searchValue);
                        if (column != null)
                        {
                            var fixedValue = string.Format("[{0}].[{1}]", column.UpstreamComponentName, column.Name);
                            // Replace changes every occurrence of the matched token text, not just
                            // the matched position.
                            lookup.LookupCriteria = lookup.LookupCriteria.Replace(match.Groups[0].Value, fixedValue);
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Builds mappings from the saved metadata, restores lookup-sourced mappings, and then
        /// aligns them with the live table schema before binding the grid.
        /// </summary>
        private void LoadMappings()
        {
            // Base helper builds the list from the metadata; lookup-sourced mappings are restored
            // by the next call, which needs this list to exist.
            _mappings = CreateColumnMappingsFromMetadata(_metaData);
            UpdateColumnMappingsFromExternalColumnsWithHashColumns(_metaData);

            // With no saved mappings the grid stays unbound; LoadDestinationTab builds fresh ones
            // when the destination tab is opened.
            if (_mappings != null && _mappings.Any())
            {
                SyncTableColumns(_mappings);
                DestinationColumnGridControl.DataSource = _mappings;
            }
        }

        /// <summary>
        /// Removes external columns and mappings for columns dropped from the table and appends new
        /// table columns as unmapped rows; in offline mode nothing changes.
        /// </summary>
        private void SyncTableColumns(List<ColumnMapping> mappings)
        {
            if (IsPackageInOfflineMode(GetSelectedConnectionManager(DestinationConnectionManagerComboBox.SelectedItem.ToString(), _connections)))
            {
                return;
            }

            // Queries the schema directly, bypassing the _schemaColumns cache, so the comparison
            // uses the table as it is now.
            var schemaColumns = GetDestinationSchemaTableColumns(DestinationTableNameComboBox.SelectedItem.ToString(), DestinationConnectionManagerComboBox.SelectedItem.ToString(), _connections);
            // IDs are collected first and removed after the loop, so the external column
            // collection is not changed while it is being enumerated.
            List<int> columnIdsToRemove = new List<int>();
            foreach (IDTSExternalMetadataColumn100 column in _metaData.InputCollection[0].ExternalMetadataColumnCollection)
            {
                //column is no longer in the schema table, remove it
                if (schemaColumns.All(x => x.Name != column.Name))
                {
                    columnIdsToRemove.Add(column.ID);

                    //remove it from the mapping too
                    var mapping = _mappings.FirstOrDefault(x => x.DestinationColumn == column.Name);
                    if (mapping != null)
                    {
                        _mappings.Remove(mapping);
                    }
                }
            }

            foreach (var columnId in columnIdsToRemove)
            {
                _metaData.InputCollection[0].ExternalMetadataColumnCollection.RemoveObjectByID(columnId);
            }

            //add in any new columns to external metadata columns
            foreach (var destColumn in schemaColumns)
            {
                // A table column that already has an external column is kept as is, with its
                // mapping untouched.
                if (_metaData.InputCollection[0].ExternalMetadataColumnCollection.OfType<IDTSExternalMetadataColumn100>().Any(x => x.Name == destColumn.Name))
                {
                    continue;
                }
                // New table columns get an external column and an unmapped row appended to the end
                // of the grid.
                var column = CreateExternalMetaDataColumn(_metaData.InputCollection[0], destColumn.Name, destColumn);
                _mappings.Add(new ColumnMapping() { DestinationColumn = column.Name });
            }
        }

        /// <summary>
        /// External columns carrying a non-empty "ColumnLookup" property were mapped to a lookup
        /// column rather than an input lineage; their mapping gets that lookup column ID back, with
        /// key and identity flags defaulting to false when the properties are absent.
        /// </summary>
        [Obfuscation(Exclude = true)]
        private void UpdateColumnMappingsFromExternalColumnsWithHashColumns(IDTSComponentMetaData100 metaData)
        {
            foreach (IDTSExternalMetadataColumn100 column in metaData.InputCollection[0].ExternalMetadataColumnCollection)
            {
                var columnLookup = GetCustomPropertyValueInCollection(column.CustomPropertyCollection, "ColumnLookup", string.Empty);
                if (!string.IsNullOrEmpty(columnLookup))
                {
                    var mapping = _mappings.FirstOrDefault(x => x.DestinationColumn == column.Name);

                    if (mapping != null)
                    {
                        mapping.InputColumnID = columnLookup;
                        mapping.IsKey = GetCustomPropertyValueInCollection(column.CustomPropertyCollection, "IsKeyColumn",
                                                                           false);
                        mapping.IsDestinationIdentity = GetCustomPropertyValueInCollection(
                            column.CustomPropertyCollection, "IsIdentityColumn", false);
                    }
                }

            }
        }

        /// <summary>
        /// Fills the input-column dropdown used in the mapping grid with one "&lt;ignore&gt;"
        /// entry, the virtual input columns, and every included lookup column.
        /// </summary>
        private void LoadColumnsIntoLookupEdit(RepositoryItemLookUpEdit lookupEdit)
        {
            // Columns are cleared because this runs on each visit to the destination tab and would
            // otherwise add duplicates.
            lookupEdit.Columns.Clear();
            var updatedList = ConvertVirtualColumnsToListItems(_metaData);

            foreach (var lookup in _lookups)
            {
                // Only columns with Include set are offered. Example: lookup DisplayName "DimDate"
                // with column "DateKey" and empty alias gives "DimDate->DateKey"; with alias
                // "OrderDate" it gives "DimDate->OrderDate".
                foreach (var dimCol in lookup.DimensionColumns.Where(x => x.Include))
                {
                    // The value is the dimension column's ID; SaveColumnMappings treats any value
                    // that does not parse as an int as a lookup column.
                    updatedList.Add(new ListItem()
                    {
                        Value = dimCol.ID,
                        Text = string.Format("{0}->{1}", lookup.DisplayName,
                                                                string.IsNullOrEmpty(dimCol.Alias) ? dimCol.ColumnName : dimCol.Alias)
                    });
                }
            }
            // Inserted first with an empty value, so picking it leaves InputColumnID empty and
            // SaveColumnMappings creates no link for that row.
            updatedList.Insert(0, new ListItem() { Value = string.Empty, Text = "<ignore>" });

            // Column 0 carries the hidden value and column 1 the visible caption; the indexes used
            // on the next lines depend on this order.
            lookupEdit.Columns.Add(new LookUpColumnInfo("Value"));
            lookupEdit.Columns[0].Visible = false;
            lookupEdit.Columns.Add(new LookUpColumnInfo("Text"));
            lookupEdit.Columns[1].Caption = "Select Column";

            lookupEdit.DisplayMember = "Text";
            lookupEdit.ValueMember = "Value";

            lookupEdit.DataSource = updatedList;

        }


        private void LoadInputParametersRepositoryCombobox()
        {
            _filterComboBox.Items.Clear();
            foreach (IDTSVirtualInputColumn100 column in _metaData.InputCollection[0].GetVirtualInput().VirtualInputColumnCollection)
            {
                // The bracketed form is the one SetVirtualColumnsToUsed looks for when it converts
                // criteria back to lineage tokens.
                _filterComboBox.Items.Add(string.Format("[{0}].[{1}]", column.SourceComponent, column.Name));
            }

            foreach (Variable variable in _variables)
            {
                _filterComboBox.Items.Add(string.Format("<@@{0}>", variable.QualifiedName));
            }
            // Typing is disabled, so a condition value can only be one of these listed entries.
            _filterComboBox.TextEditStyle = TextEditStyles.DisableTextEditor;
        }

        /// <summary>
        /// Sets the header text and icon from resources; the data controls are loaded in the
        /// constructor.
        /// </summary>
        private void FactTableDestinationForm_Load(object sender, EventArgs e)
        {
            TaskNameLabel.Text = "Fact Table Destination";
            TaskDescriptionLabel.Text = "Configure the properties below to Insert and Update rows into a fact table.";
            IconPictureBox.Image = (Image)Properties.Resources.ResourceManager.GetObject("FactTableDestination");
        }

        /// <summary>
        /// Disables the table combo and unbinds the mapping grid; _mappings and the lookups are
        /// left as they are.
        /// </summary>
        private void ClearForm()
        {
            //clear controls and return
            DestinationTableNameComboBox.Enabled = false;
            DestinationColumnGridControl.DataSource = null;
            return;
        }

        /// <summary>
        /// Reacts to a user's choice of connection: placeholder, "create new", or an existing
        /// manager that must point at SQL Server 2008 or later.
        /// </summary>
        private void DestinationConnectionManagerComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Skips the programmatic preselection made while loading, so opening the dialog does
            // not connect to the server.
            if (_isLoading)
            {
                return;
            }
            try
            {
                //take care of if something other than an ado.net connection is selected
                if (DestinationConnectionManagerComboBox.SelectedItem.ToString() == SelectConnectionManager)
                {
                    ClearForm();
                    return;
                }

                // Opens the package's connection service to create an ADO.NET SQL connection; the
                // service is fetched from the provider on each use.
                if (DestinationConnectionManagerComboBox.SelectedItem.ToString() == "<Create New ADO.net Connection>")
                {
                    var connectionService = _serviceProvider.GetService(typeof(IDtsConnectionService)) as IDtsConnectionService;
                    if (connectionService != null)
                    {
                        //create new connection
                        var connections = connectionService.CreateConnection("ADO.NET:SQL");

                        if (connections != null && connections.Count > 0)
                        {
                            var manager = connections[0] as ConnectionManager;
                            if (manager != null)
                            {
                                //make sure it's ADO.Net that was created
                                if (manager.CreationName.Contains("ADO.NET:SQL") || manager.CreationName.Contains("ADO.NET:System.Data.SqlClient"))
                                {
                                    //validate
                                    if (!ValidateSqlServer2008OrAbove(manager, "The minimum version of SQL Server required to run Fact Table Destination is 2008. Please create a connection that points a server that is 2008 or greater"))
                                    {
                                        // A new connection to an older server is not used; the
                                        // combo returns to its first item.
                                        DestinationConnectionManagerComboBox.SelectedIndex = 0;
                                        return;
                                    }

                                    // Reloads the list so the new manager appears, selected by its
                                    // ID.
                                    LoadAdoNetConnectionsList(DestinationConnectionManagerComboBox, _connections, manager.ID);
                                }
                                else //if it's not ADO.NET, bad things will happen, so set to select connection manager and return
                                {
                                    MessageHandler.ShowMessage("You must select an ADO.NET connection manager",
                                                        @"Information", MessageBoxButtons.OK, MessageBoxIcon.Information, null);
                                    LoadAdoNetConnectionsList(DestinationConnectionManagerComboBox,
                                                              _connections, string.Empty);
                                }
                            }
                            else //nothing was created so set to select connection manager and return
                            {
                                LoadAdoNetConnectionsList(DestinationConnectionManagerComboBox, _connections,
                                                          string.Empty);
                            }
                            // Every outcome of the create branch returns here, before the refresh
                            // flags and server check below.
                            return;
                        }

                        //nothing was created so set index to 0 and return
                        DestinationConnectionManagerComboBox.SelectedIndex = 0;
                        return;
                    }
                }


                if (!_isLoading)
                {
                    // Marks both table lists stale, so the next click on each table combo
                    // requeries the new connection.
                    _tablesNeedRefreshed = true;
                    _lookupTablesNeedRefreshed = true;
                }

                var selectedManager = GetSelectedConnectionManager(DestinationConnectionManagerComboBox.SelectedItem.ToString(), _connections);

                //no manager found so return
                if (selectedManager == null)
                {
                    // An item that matches no manager leaves the form as it is.
                    return;
                }

                // The same version check runs for existing managers; failure resets the combo to
                // its first item.
                if (!ValidateSqlServer2008OrAbove(selectedManager, "The minimum version of SQL Server required to run Fact Table Destination is 2008. Please choose a server that is 2008 or greater"))
                {
                    DestinationConnectionManagerComboBox.SelectedIndex = 0;
                    return; 
                }


                //load the labels
                ChangeFormToShowDestinationOptions();

                // Mappings become editable only after the server check passes.
                MappingsGroup.Enabled = true;
            }
            catch (Exception exc)
            {
                MessageHandler.ShowErrorMessage(exc.Message, "Error", null, false);
                // Any error, including a failed connection, returns the combo to its first item.
                DestinationConnectionManagerComboBox.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Opens a SqlConnection from the manager and requires major version 10 or higher; on
        /// failure it shows the given message, resets the connection combo itself and returns
        /// false.
        /// </summary>
        private bool ValidateSqlServer2008OrAbove(ConnectionManager manager, string errorMessage)
        {
            var connection = GetSqlConnectionFromConnectionManager(manager);
            if (!CheckSqlServerVersion(10, connection))
            {
                MessageHandler.ShowMessage(errorMessage, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, null);
                DestinationConnectionManagerComboBox.SelectedIndex = 0;
                return false;
            }
            return true;
        }

        /// <summary>
        /// Shows the table selector only once a valid connection is chosen.
        /// </summary>
        private void ChangeFormToShowDestinationOptions()
        {
            //show the target catalog options and the destination table name options
            DestinationTableNameComboBox.Enabled = true;
            lblDestinationTableName.Visible = true;
        }

        //gets the destination table and schema name
        private void DestinationTableNameComboBox_Click(object sender, EventArgs e)
        {
            try
            {
                // Without a real connection there is nothing to list.
                if (DestinationConnectionManagerComboBox.SelectedItem.ToString() == SelectConnectionManager)
                {
                    return;
                }

                // Offline packages cannot query the server, so the user is told and the list is
                // left as it is.
                if (IsPackageInOfflineMode(GetSelectedConnectionManager(DestinationConnectionManagerComboBox.SelectedItem.ToString(), _connections)))
                {
                    MessageHandler.ShowMessage("Package is in offline mode. Cannot retrieve list of tables."
                                       , @"Information", MessageBoxButtons.OK, MessageBoxIcon.Information, null);
                    return;
                }

                // A count of at most one means only the saved table is present; the flag covers a
                // changed connection.
                if (DestinationTableNameComboBox.Properties.Items.Count <= 1 || _tablesNeedRefreshed)
                {
                    ShowLoading(string.Empty, @"Loading Tables...");
                    // Cleared before loading, so only a later connection change or a short list
                    // triggers another query.
                    _tablesNeedRefreshed = false;
                    LoadTablesFromConnectionManagerIntoCombobox(GetSelectedConnectionManager(DestinationConnectionManagerComboBox.SelectedItem.ToString(), _connections), DestinationTableNameComboBox);
                    // Opens the dropdown because the click that triggered loading happened before
                    // the items existed.
                    DestinationTableNameComboBox.ShowPopup();
                }
            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(ex.Message, "Information",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information, null);
            }
            finally
            {
                // Runs on every exit, including early returns and errors, so the loading indicator
                // never stays open.
                HideLoading();
            }
        }

        /// <summary>
        /// Same lazy loading as the destination table combo, with SelectTable inserted as the first
        /// item after each reload.
        /// </summary>
        private void LookupDimensionTableCombobox_Click(object sender, EventArgs e)
        {
            try
            {
                if (DestinationConnectionManagerComboBox.SelectedItem.ToString() == SelectConnectionManager)
                {
                    return;
                }

                if (LookupDimensionTableCombobox.Properties.Items.Count == 0 || _lookupTablesNeedRefreshed)
                {
                    ShowLoading(string.Empty, @"Loading Tables...");
                    // Cleared before reloading so the placeholder and tables are not duplicated.
                    LookupDimensionTableCombobox.Properties.Items.Clear();
                    _lookupTablesNeedRefreshed = false;
                    LoadTablesFromConnectionManagerIntoCombobox(GetSelectedConnectionManager(DestinationConnectionManagerComboBox.SelectedItem.ToString(), _connections), LookupDimensionTableCombobox, true);
                    LookupDimensionTableCombobox.Properties.Items.Insert(0, SelectTable);
                    LookupDimensionTableCombobox.ShowPopup();
                }
            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(ex.Message, "Information",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information, null);
            }
            finally
            {
                HideLoading();
            }

        }

        /// <summary>
        /// Applies a newly chosen dimension table to the selected lookup, rebuilding its column
        /// list when the table changed and loading the table's columns into the filter.
        /// </summary>
        private void LookupDimensionTableCombobox_SelectedIndexChanged(object sender, EventArgs e)
        {
                try
                {
                    if (_isLoading)
                    {
                        return;
                    }

                    var lookup = (DimensionLookup)LookupColumnsListBox.SelectedItem;
                    if (lookup == null)
                    {
                        return;
                    }

                    // The old name is normalized before being overwritten, so the change test
                    // below can compare it with the new selection.
                    var existingTable = DbFunctions.FixTableName(lookup.DimensionTableName);

                // Stored before the check below, so choosing the placeholder saves "[Select
                // Table]" as the table name and ValidateLookups later reports that no table is
                // selected.
                lookup.DimensionTableName = LookupDimensionTableCombobox.SelectedItem.ToString();

                    if (lookup.DimensionTableName == SelectTable || lookup.DimensionTableName == DefaultLookup)
                    {
                        return;
                    }
                    
                    

                    // Refreshes the list box so the lookup's display text reflects the new table.
                    LookupColumnsListBox.Refresh();

                    // Keeps the existing include, alias and default settings when the same table
                    // is chosen again; a different table or an empty list starts over from the
                    // schema.
                    if (lookup.DimensionColumns.Count == 0 || existingTable !=
                        lookup.DimensionTableName)
                    {
                        //get mapped columns
                        var columns = GetExternalMetaDataColumnCopyList(LookupDimensionTableCombobox.SelectedItem.ToString());

                        //copy external columns to dimension columns
                        var updatedColumns = CopyExternalColumnsToDimensionColumns(columns);
                        lookup.DimensionColumns = updatedColumns;
                    }
                    // The grid edits the lookup's own column list, so checkbox and alias changes
                    // land in _lookups directly.
                    LookupColumnsGridControl.DataSource = lookup.DimensionColumns;


                    // Filter columns come from the cached schema; then the stored criteria string
                    // is parsed into the filter control.
                    LoadFilterColumns(GetExternalMetaDataColumnCopyList(LookupDimensionTableCombobox.SelectedItem.ToString()));
                    FilterControl1.FilterCriteria = CriteriaOperator.Parse(lookup.LookupCriteria);
                }
                catch (Exception ex)
                {
                    MessageHandler.ShowMessage(ex.Message, "Information",
                                        MessageBoxButtons.OK, MessageBoxIcon.Information, null);
                }
        }

        /// <summary>
        /// Returns the cached schema for a table, or queries it through the currently selected
        /// connection and caches the result under that exact name.
        /// </summary>
        private List<ExternalMetadataColumnCopy> GetExternalMetaDataColumnCopyList(string tableName)
        {
            List<ExternalMetadataColumnCopy> columns;
            if (_schemaColumns.ContainsKey(tableName))
            {
                columns = _schemaColumns[tableName];
            }
            else
            {
                columns = GetDestinationSchemaTableColumns(tableName, DestinationConnectionManagerComboBox.SelectedItem.ToString(), _connections);
                _schemaColumns.Add(tableName, columns);
            }
            return columns;
        }

        /// <summary>
        /// Rebuilds the filter control's columns from a table schema, one per column, so conditions
        /// can only refer to columns of the lookup's table.
        /// </summary>
        private void LoadFilterColumns(List<ExternalMetadataColumnCopy> columns)
        {
            FilterControl1.FilterColumns.Clear();
            bool didTruncation = false;
            var filterColumns = new FilterColumnCollection();

            foreach (var col in columns)
            {
                // Each column's type passes from the buffer type to a managed type and then to a
                // record type; the truncation flag is only required by the converter and is not
                // read afterwards.
                filterColumns.Add(new UnboundFilterColumn(col.Name,col.Name,Common.BufferTypeToDataRecordType(Common.ConvertBufferDataTypeToFitManaged(col.DataType,ref didTruncation ) ),_filterComboBox,GetFilterColumnClause(col.DataType)));
            }

            FilterControl1.SetFilterColumnsCollection(filterColumns);

        }

        /// <summary>
        /// String clause set for DT_STR, DT_WSTR, DT_TEXT, DT_NTEXT, DT_GUID, DT_DATE and
        /// DT_DBDATE; every other type, such as DT_I4, gets the generic set.
        /// </summary>
        private FilterColumnClauseClass GetFilterColumnClause(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType dataType)
        {
            switch (dataType)
            {
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DATE:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_GUID:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_STR:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBDATE:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_TEXT:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT:
                    {
                        return FilterColumnClauseClass.String;
                    }
                default:
                    {
                        return FilterColumnClauseClass.Generic;
                    }
            }
        }

        /// <summary>
        /// Copies only the column name; alias and default value start empty.
        /// </summary>
        private List<DimensionColumn> CopyExternalColumnsToDimensionColumns(List<ExternalMetadataColumnCopy> columns)
        {
            return columns.Select(column => new DimensionColumn(column.Name, string.Empty, string.Empty)).ToList();
        }

        /// <summary>
        /// A new lookup starts with the placeholder name and an empty column list, and fails the load
        /// on a failed lookup by default (the runtime has no no-match output). It is selected immediately so that it can be edited.
        /// </summary>
        private void AddLookupButton_Click(object sender, EventArgs e)
        {
            try
            {
                var newLookup = new DimensionLookup(DefaultLookup, string.Empty, string.Empty, new List<DimensionColumn>(), DimensionLookup.LookupFailureActionEnum.Fail);
                // The new lookup goes to the end, and SelectedIndex on the last position loads it
                // through LoadLookupUI, which first saves the previous lookup's filter and failure
                // action.
                _lookups.Add(newLookup);
                // Cleared so LoadLookupUI does not try to match the placeholder name against
                // tables from another lookup.
                LookupDimensionTableCombobox.Properties.Items.Clear();
                LookupColumnsListBox.DataSource = _lookups;
                LookupColumnsListBox.SelectedIndex = _lookups.Count - 1;
                // Starts the new lookup with an empty column grid and empty filter.
                LookupColumnsGridControl.DataSource = null;
                FilterControl1.FilterString = string.Empty;
                LookupDimensionTableCombobox.SelectedIndex = 0;
            }
            catch (Exception exc)
            {
                MessageHandler.ShowMessage(exc.Message, "Information",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information, null);
            }
        }

        /// <summary>
        /// Loads the chosen lookup into the shared controls; it has no _isLoading guard, so it also
        /// runs for the selection made while loading saved properties.
        /// </summary>
        private void LookupColumnsListBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {



                var selectedLookup = (DimensionLookup)LookupColumnsListBox.SelectedItem;
                LoadLookupUI(selectedLookup);

            }
            catch (Exception exc)
            {
                MessageHandler.ShowMessage(exc.Message, "Information",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information, null);
            }
        }


        /// <summary>
        /// Loads one lookup into the shared editing controls after saving the edits of the previous
        /// lookup; the order of steps keeps each lookup's settings separate.
        /// </summary>
        private void LoadLookupUI(DimensionLookup selectedLookup)
        {

            // Enables the lookup editing groups, which start disabled until a lookup is shown.
            SetLookupEnabledFlag(true);

            //if something was being edited previously, before we change, save it in the lookup object
            if (_currentLookup != null)
            {
               _currentLookup.LookupCriteria = FilterControl1.FilterString;
                _currentLookup.LookupFailureAction =
                    (DimensionLookup.LookupFailureActionEnum)LookupFailureActionLookupEdit.EditValue;
            }

            //set our combobox to the table name since we are in design mode, the combos are only populated
            //when they are clicked because of the extra time it takes to load, so we have to 
            //check each time
            if (LookupDimensionTableCombobox.Properties.Items.Count == 0 && selectedLookup.DimensionTableName != DefaultLookup)
            {
                LookupDimensionTableCombobox.Properties.Items.Add(DbFunctions.FixTableName(selectedLookup.DimensionTableName));
                LookupDimensionTableCombobox.SelectedIndex = 0;
            }
            else
                //check if we have dimension table name defined for the existing lookup loaded into the UI
                if (LookupDimensionTableCombobox.Properties.Items.Count > 0)
                {

                    //no table selected yet, go to default lookup
                    if (selectedLookup.DimensionTableName == DefaultLookup)
                    {
                        //clear the items so they get refreshed for the next time the combobox is clicked
                        if (LookupDimensionTableCombobox.Properties.Items.Count == 1)
                        {
                            LookupDimensionTableCombobox.Properties.Items.Clear();
                        }
                        LookupDimensionTableCombobox.SelectedIndex = 0;
                    }
                    else if (LookupDimensionTableCombobox.Properties.Items.Contains(DbFunctions.FixTableName(selectedLookup.DimensionTableName)))
                    {
                        LookupDimensionTableCombobox.SelectedItem = DbFunctions.FixTableName(selectedLookup.DimensionTableName);
                    }
                    else
                    {
                        // The table is missing from the current items, so the full list is
                        // reloaded with the placeholder first before selecting it.
                        LoadTablesFromConnectionManagerIntoCombobox(GetSelectedConnectionManager(DestinationConnectionManagerComboBox.SelectedItem.ToString(), _connections), LookupDimensionTableCombobox, true);
                        LookupDimensionTableCombobox.Properties.Items.Insert(0, SelectTable);
                        LookupDimensionTableCombobox.SelectedItem = DbFunctions.FixTableName(selectedLookup.DimensionTableName);
                    }
                }

            //load alias if defined
            DimensionTableLookupAliasTextbox.Text = selectedLookup.DimensionTableAlias;

            //load selected columns
            LookupColumnsGridControl.DataSource = selectedLookup.DimensionColumns;

            //load filter criteria
            if (selectedLookup.DimensionTableName != DefaultLookup && selectedLookup.DimensionTableName != SelectTable)
            {
                LoadFilterColumns(GetExternalMetaDataColumnCopyList(DbFunctions.FixTableName(selectedLookup.DimensionTableName)));
            }
            FilterControl1.FilterString = selectedLookup.LookupCriteria;

            // Assigned before the failure action below, because setting that editor raises
            // LookupFailureActionLookupEdit_EditValueChanged, which writes into _currentLookup.
            _currentLookup = selectedLookup;

            //set filter action 
            LookupFailureActionLookupEdit.EditValue = selectedLookup.LookupFailureAction;
        }
        
        /// <summary>
        /// Turns the lookup editing controls on or off together.
        /// </summary>
        private void SetLookupEnabledFlag(bool status)
        {
            LookupConditionsGroupControl.Enabled = status;
            ColumnsLookupGroup.Enabled = status;
            LookupDimensionTableCombobox.Enabled = status;
            DimensionTableLabel.Enabled = status;
        }


        /// <summary>
        /// Rebuilds all mappings when the user picks a fact table; an index of -1 clears them.
        /// </summary>
        private void DestinationTableNameComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Ignores the saved table being selected during load, so saved mappings are not
            // replaced.
            if (_isLoading)
            {
                return;
            }

            if (DestinationTableNameComboBox.SelectedIndex > -1)
            {
                MainTabControl.Enabled = true;
            }
            else
            {
                _mappings = null;
                DestinationColumnGridControl.DataSource = _mappings;
                return;
            }

            // Replaces any earlier mappings, so choosing a table again discards mapping edits made
            // so far.
            BuildInitialColumnMappings();
            DestinationColumnGridControl.DataSource = _mappings;
        }

        /// <summary>
        /// Reads a table's columns without reading rows: "where 1=0" returns no data, and
        /// SchemaOnly with KeyInfo still gives a schema table with type, read-only and key details.
        /// </summary>
        private List<ExternalMetadataColumnCopy> GetDestinationSchemaTableColumns(string tableName, string connectionManagerName, Connections connections)
        {
            var manager = GetSelectedConnectionManager(connectionManagerName, connections);
            var destinationSchemaColumnsList = new List<ExternalMetadataColumnCopy>();
            var sql = string.Format("select * from {0} where 1=0", DbFunctions.FixTableName(tableName));
            // The last argument 0 is passed to the command helper along with the manager, the SQL
            // text and a SqlConnection.
            var cmd = Common.GetCommand(manager, sql, GetSqlConnectionFromConnectionManager(manager), 0);
            var schemaTable = cmd.ExecuteReader(CommandBehavior.SchemaOnly | CommandBehavior.KeyInfo).GetSchemaTable();
            // The identity column name is looked up from the schema table so each row's identity
            // flag can be read below.
            var identityColumnName = Common.GetIdentityColumnName(schemaTable);
            if (schemaTable != null)
            {
                foreach (DataRow row in schemaTable.Rows)
                {
                    Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType type = 0;
                    int ciLength = 0, ciPrecision = 0, ciScale = 0, ciCodePage = 0;
                    // Converts each schema row to DTS type, length, precision, scale and code page
                    // through the shared helper.
                    Common.GetDtsTypeFromDataRecord(row, false, ref type, ref ciLength, ref ciPrecision, ref ciScale, ref ciCodePage);

                    // Key information comes from the "IsKey" column that KeyInfo fills in;
                    // identity comes from the column found above.
                    var column = new ExternalMetadataColumnCopy(row["ColumnName"].ToString(), type, ciLength, ciPrecision, ciScale, ciCodePage, Convert.ToBoolean(row["IsReadOnly"]), Convert.ToBoolean(row["IsKey"])) { IsIdentity = Convert.ToBoolean(row[identityColumnName]) };
                    destinationSchemaColumnsList.Add(column);
                }
            }
            return destinationSchemaColumnsList;
        }

        /// <summary>
        /// Loads the destination tab's data each time it is entered, before the page shows.
        /// </summary>
        private void MainTabControl_SelectedPageChanging(object sender, DevExpress.XtraTab.TabPageChangingEventArgs e)
        {
            if (e.Page == DestinationTab)
            {
                LoadDestinationTab();
            }
        }

        /// <summary>
        /// Builds mappings only when none exist, but always reloads the input dropdown so lookups
        /// added since the last visit appear.
        /// </summary>
        private void LoadDestinationTab()
        {
            if (_mappings == null)
            {
                BuildInitialColumnMappings();
            }
            LoadColumnsIntoLookupEdit(InputColumnsLookupEdit);

            DestinationColumnGridControl.DataSource = _mappings;
        }

        /// <summary>
        /// Creates one mapping per destination table column and auto-maps it to a virtual input
        /// column with exactly the same name.
        /// </summary>
        private void BuildInitialColumnMappings()
        {
            //create the destination schema column list
            var destinationSchemaColumnsList = GetExternalMetaDataColumnCopyList(DestinationTableNameComboBox.SelectedItem.ToString());

            _mappings = new List<ColumnMapping>();

            var list = _metaData.InputCollection[0].GetVirtualInput().VirtualInputColumnCollection.OfType<IDTSVirtualInputColumn100>().ToList();

            foreach (var column in destinationSchemaColumnsList)
            {
                var mapping = new ColumnMapping();
                mapping.DestinationColumn = column.Name;

                // Name matching is exact and case-sensitive. Example: destination "OrderID" with
                // input "OrderID" of lineage 57 gives InputColumnID "57"; an input named "orderid"
                // stays unmapped.
                var inputColumn = list.FirstOrDefault(x => x.Name == column.Name);
                if (inputColumn != null)
                {
                    mapping.InputColumnID = inputColumn.LineageID.ToString();
                }
                _mappings.Add(mapping);
            }
        }



        /// <summary>
        /// Validates, writes the connection, table, actions, scripts, mappings and lookups into the
        /// metadata, and closes with OK; any error keeps the dialog open.
        /// </summary>
        private void btnSave_Click(object sender, EventArgs e)
        {
            try
            {
                var error = ValidateSettings();
                // All validation messages are joined into one text, so the user sees every problem
                // at once.
                if (!string.IsNullOrEmpty(error))
                {
                    MessageHandler.ShowMessage(error, @"Information", MessageBoxButtons.OK, MessageBoxIcon.Information, null);
                    return;
                }

                // Both the connection interface and the manager ID are set on the runtime
                // connection.
                _metaData.RuntimeConnectionCollection["FactTableDestinationConnection"].ConnectionManager =
                    DtsConvert.GetExtendedInterface(_connections[DestinationConnectionManagerComboBox.SelectedItem.ToString()]);

                _metaData.RuntimeConnectionCollection["FactTableDestinationConnection"].ConnectionManagerID =
                    _connections[DestinationConnectionManagerComboBox.SelectedItem.ToString()].ID;

                _metaData.CustomPropertyCollection["DestinationTableName"].Value =
                    DestinationTableNameComboBox.SelectedItem.ToString();

                _metaData.CustomPropertyCollection["Execute Inserts"].Value = InsertActionCheckbox.Checked;
                _metaData.CustomPropertyCollection["Execute Updates"].Value = UpdateActionCheckbox.Checked;

                _metaData.CustomPropertyCollection["Fail Component If After Script Throws Exception"].Value = FailAfterScriptCheckbox.Checked;
                _metaData.CustomPropertyCollection["Fail Component If Before Script Throws Exception"].Value = FailBeforeScriptCheckbox.Checked;

                _metaData.CustomPropertyCollection["Before Script"].Value = BeforeScriptTextbox.Document.Text;
                _metaData.CustomPropertyCollection["After Script"].Value = AfterScriptTextBox.Document.Text;

                //strip the letter suffixes after numeric values in the filter criteria
                foreach (var lookup in _lookups)
                {
                    // Example: "[Amount] = 10.5m" becomes "[Amount] = 10.5" and "[Qty] = 5L"
                    // becomes "[Qty] = 5"; spaces are required on both sides of '='.
                    // ValidateLookups has already rejected empty criteria.
                    var regEx = new Regex(@"(\s+=\s+[0-9]+(\.[0-9]+)?)[a-zA-Z]{1}");
                    lookup.LookupCriteria = regEx.Replace(lookup.LookupCriteria, "$1");
                }

                // Its exceptions for a missing key or no mapping reach the catch and keep the
                // dialog open, though the properties written above are already changed.
                SaveColumnMappings();

                // Must run after the criteria cleanup and before serializing, so the stored
                // criteria hold #lineageId tokens and the referenced columns are marked as inputs.
                SetVirtualColumnsToUsed(ref _lookups);
                _metaData.CustomPropertyCollection["Lookups"].Value = ListToXmlSerializer.SerializeListObject(_lookups);

                Hide();
                // Hidden first, then the OK result is set for the caller.
                DialogResult = DialogResult.OK;
            }
            catch (Exception exc)
            {
                MessageHandler.ShowMessage(exc.Message, "Information",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information, null);
            }
        }

        /// <summary>
        /// Inverse of FixLookupCriteria: each "[upstream].[column]" reference that matches a
        /// virtual column becomes "#lineageId", and that column is made a read-only input marked
        /// "Column Used In Lookup". Example: "[Src].[CustKey]" with lineage 12 becomes "#12".
        /// </summary>
        private void SetVirtualColumnsToUsed(ref List<DimensionLookup> lookups)
        {
            // Group 1 is the upstream component and group 2 the column name; the column part
            // allows letters, digits, dash, underscore, whitespace, dot and dollar only.
            var regEx = new Regex(@"\[([^\]]+)\].\[([a-zA-Z0-9\-_\s\.\$]+)\]", RegexOptions.IgnoreCase);
            var input = _metaData.InputCollection[0];
            var virtualInput = _metaData.InputCollection[0].GetVirtualInput();
            var vColumns = virtualInput.VirtualInputColumnCollection;

            foreach (var lookup in lookups)
            {
                var matches = regEx.Matches(lookup.LookupCriteria);
                if (matches.Count > 0)
                {
                    foreach (Match match in matches)
                    {
                        var columnName = match.Groups[2].Value;
                        var upstreamName = match.Groups[1].Value;
                        // Both the column name and the upstream component must match; references
                        // that match no virtual column stay as text.
                        var column =
                            vColumns.OfType<IDTSVirtualInputColumn100>().FirstOrDefault(x => x.Name == columnName && x.UpstreamComponentName == upstreamName);
                        if (column != null)
                        {
                            var ic = _designTimeComponent.SetUsageType(input.ID, virtualInput, column.LineageID, DTSUsageType.UT_READONLY);
                            var stringToReplace = string.Format("[{0}].[{1}]", upstreamName, columnName);
                            lookup.LookupCriteria = lookup.LookupCriteria.Replace(stringToReplace, string.Format("#{0}", column.LineageID));
                            AddOrUpdateColumnProperty(true, ic, "Column Used In Lookup", string.Empty);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Rebuilds the input's external metadata from _mappings: old links and properties are
        /// removed, then each mapping whose destination still exists gets a new external column
        /// and, when mapped, a link or lookup reference.
        /// </summary>
        private void SaveColumnMappings()
        {
            // Clearing existing links and properties first means columns no longer mapped are left
            // without stale links.
            RemoveExternalMetadataColumnIDFromInputColumns(_metaData.InputCollection[0]);
            RemovePropertiesFromInputColumns(_metaData.InputCollection[0]);


            var isKeySet = false;
            var wasMappedSet = false;

            if (_mappings == null)
            {
                return;
            }

            var input = _metaData.InputCollection[0];
            var virtualInput = input.GetVirtualInput();

            // All external columns are recreated, so their IDs change on every save.
            input.ExternalMetadataColumnCollection.RemoveAll();

            var schemaColumns = GetExternalMetaDataColumnCopyList(DestinationTableNameComboBox.SelectedItem.ToString());

            foreach (var mapping in _mappings)
            {
                var column =
                    schemaColumns.FirstOrDefault(x => x.Name == mapping.DestinationColumn);

                // Mappings whose destination column is no longer in the table are skipped and get
                // no external column.
                if (column != null)
                {
                    // The identity flag is refreshed from the current schema before it is saved.
                    mapping.IsDestinationIdentity = column.IsIdentity;
                    var externalColumn = CreateExternalMetaDataColumn(input, mapping.DestinationColumn, column);
                    if (!string.IsNullOrEmpty(mapping.InputColumnID))
                    {
                        //check if this is mapped to a lookup dimenion table. if so just set it as a custom property
                        //with the unique ID that will be used when we run the full implementation of the destination
                        int lineageId = 0;
                        // A value that is not an int came from a lookup column, so only properties
                        // on the external column record it.
                        if (!int.TryParse(mapping.InputColumnID, out lineageId))
                        {
                            AddOrUpdateColumnProperty(mapping.InputColumnID, externalColumn, "ColumnLookup", string.Empty);

                            AddOrUpdateColumnProperty(mapping.IsKey, externalColumn, "IsKeyColumn",
                                                      @"Is Column A Key Column");

                            AddOrUpdateColumnProperty(mapping.IsDestinationIdentity, externalColumn, "IsIdentityColumn",
                                                      @"Is Column An Identity Column");
                        }
                        else
                        {
                            //we have a column in the a virtual buffer, so set it
                            var vColumn =
                                virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(
                                    Convert.ToInt32(mapping.InputColumnID));

                            // An int value is a lineage ID: that virtual column becomes a
                            // read-only input linked to the external column by ID.
                            var regularColumn = _designTimeComponent.SetUsageType(input.ID, virtualInput,
                                                      vColumn.LineageID, DTSUsageType.UT_READONLY);
                            regularColumn.ExternalMetadataColumnID = externalColumn.ID;

                            //set the mapping property to the destination column
                            AddOrUpdateMappingProperty(mapping.DestinationColumn, regularColumn);

                            AddOrUpdateColumnProperty(mapping.IsKey, regularColumn, "IsKeyColumn",
                                                      @"Is Column A Key Column");

                            AddOrUpdateColumnProperty(mapping.IsDestinationIdentity, regularColumn, "IsIdentityColumn",
                                                      @"Is Column An Identity Column");
                        }
                    }

                    // Set for every mapping whose destination exists, mapped or not, so the check
                    // below fails only when no mapping matches the table.
                    wasMappedSet = true;
                    if (mapping.IsKey)
                    {
                        isKeySet = true;
                    }
                }
            }
            //check if key is set
            if (!isKeySet && UpdateActionCheckbox.Checked)
            {
                throw new Exception(@"The mappings do not have a key selected for the destination table. A key must be selected.");
            }

            if (!wasMappedSet)
            {
                throw new Exception(@"You must map at least one column before saving.");
            }
        }

        /// <summary>
        /// Returns an empty string when everything is valid; each message ends with a line break so
        /// they can be joined.
        /// </summary>
        private string ValidateSettings()
        {
            string message = string.Empty;
            if (DestinationConnectionManagerComboBox.SelectedItem == null || DestinationConnectionManagerComboBox.SelectedItem.ToString() == SelectConnectionManager)
            {
                message += "Select a connection manager.\r\n";
            }

            if (DestinationTableNameComboBox.SelectedItem == null || string.IsNullOrEmpty(DestinationTableNameComboBox.SelectedItem.ToString()))
            {
                message += "Select a destination table.\r\n";
            }

            if (!InsertActionCheckbox.Checked && !UpdateActionCheckbox.Checked)
            {
                message += "Both the Insert and Update actions are unchecked. You must choose at least one action to peform.\r\n";
            }

            message += ValidateLookups();
            message += ValidateColumnMappings();

            return message;
        }

        /// <summary>
        /// Reports no mappings when the list is null or every ID is "0", then lists input columns
        /// used by more than one destination.
        /// </summary>
        private string ValidateColumnMappings()
        {
            if (_mappings == null || _mappings.All(x => x.InputColumnID == "0"))
            {
                return "There are no columns mapped to the destination columns.\r\n";
            }

            var error = string.Empty;
            var existingIds = new List<string>();
            foreach (var mapping in _mappings)
            {
                // Empty and "0" IDs are unmapped rows and are not counted as duplicates.
                if (string.IsNullOrEmpty(mapping.InputColumnID) || mapping.InputColumnID == "0") continue;
                // The first use of an ID is recorded and each later use is reported. Example:
                // three rows mapped to "57" report that input column twice, separated by a comma.
                if (existingIds.Contains(mapping.InputColumnID))
                {
                    if (!string.IsNullOrEmpty(error))
                    {
                        error = error + ",";
                    }
                    error += mapping.InputColumn;
                }
                else existingIds.Add(mapping.InputColumnID);
            }

            if (!string.IsNullOrEmpty(error))
            {
                return string.Format(
                    "The column(s) are mapped more than once. {0}. An input column can only be mapped one time.", error);
            }
            return string.Empty;
        }

        /// <summary>
        /// Checks every lookup for a real table, at least one included column, a filter, and an
        /// alias not used by an earlier lookup.
        /// </summary>
        private string ValidateLookups()
        {
            string message = string.Empty;

            var aliases = new List<string>();
            foreach (var lookup in _lookups)
            {
                if (lookup.DimensionTableName == SelectTable || lookup.DimensionTableName == DefaultLookup)
                {
                    message += "A table name must be selected for the lookup.\r\n";
                }
                if (!lookup.DimensionColumns.Any(x => x.Include))
                {
                    message += string.Format("Lookup '{0}' does not have any columns selected to be included.\r\n",
                                             lookup.DimensionTableName);
                }

                if (string.IsNullOrEmpty(lookup.LookupCriteria))
                {
                    message += string.Format("Lookup '{0}' does not have a filter defined. \r\n",
                                             lookup.DimensionTableName);
                }

                //check for duplicate aliases
                if (!string.IsNullOrEmpty(lookup.DimensionTableAlias))
                {
                    // Alias comparison uses List.Contains, so it is case-sensitive.
                    if (aliases.Contains(lookup.DimensionTableAlias))
                    {
                        message +=
                            string.Format(
                                "Dimension table alias '{0}' is used more than one time. Please use unique alias names. \r\n", lookup.DimensionTableAlias);
                    }
                    else
                    {
                        aliases.Add(lookup.DimensionTableAlias);
                    }
                }

            }
            return message;
        }



        /// <summary>
        /// Saves the filter into the current lookup when focus leaves the filter control, unless a
        /// condition lacks criteria.
        /// </summary>
        private void FilterControl1_Leave(object sender, EventArgs e)
        {
            try
            {
                //make sure its fine to save the filter if the lookup defined does not have criteria
                if (_currentLookup == null) return;

                if (CheckForMissingFilterCriteria(FilterControl1.FilterCriteria))
                {
                    // The incomplete filter is not saved and focus returns to the filter control.
                    MessageHandler.ShowMessage("All Lookup Conditions must have criteria defined.", @"Information", MessageBoxButtons.OK, MessageBoxIcon.Information, null);
                    FilterControl1.Focus();
                }
                else
                    _currentLookup.LookupCriteria = FilterControl1.FilterString;
            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(ex.Message, "Information",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information, null);
            }
        }

        /// <summary>
        /// Stores the alias on Leave, which happens before Validating, so the validation count
        /// below already includes this lookup.
        /// </summary>
        private void DimensionTableLookupAliasTextbox_Leave(object sender, EventArgs e)
        {
            if (_currentLookup != null)
            {
                _currentLookup.DimensionTableAlias = DimensionTableLookupAliasTextbox.Text;
            }
        }

        /// <summary>
        /// Removes the selected lookup and shows its predecessor, or the new first lookup when the
        /// first one was removed. Example: removing index 3 selects index 2.
        /// </summary>
        private void RemoveLookupButton_Click(object sender, EventArgs e)
        {
            try
            {
                if (LookupColumnsListBox.SelectedItem == null)
                {
                    return;
                }
                var selectedLookup = (DimensionLookup)LookupColumnsListBox.SelectedItem;
                var selectedIndex = LookupColumnsListBox.SelectedIndex;
                _lookups.Remove(selectedLookup);
                if (LookupColumnsListBox.ItemCount == 0)
                {
                    // With no lookups left the shared controls are cleared, so nothing from the
                    // removed lookup stays on screen.
                    FilterControl1.FilterCriteria = null;
                    LookupColumnsGridControl.DataSource = null;
                    LookupDimensionTableCombobox.SelectedIndex = 0;
                }
                else
                {

                    var newItemIndex = 0;
                    if (selectedIndex == 0)
                    {
                        newItemIndex = 0;
                    }
                    else
                    {
                        newItemIndex = selectedIndex - 1;
                    }
                    LookupColumnsListBox.SelectedIndex = newItemIndex;
                    selectedLookup = (DimensionLookup)LookupColumnsListBox.SelectedItem;
                    // Called directly so the shared controls show the newly selected lookup.
                    LoadLookupUI(selectedLookup);
                }
                LookupColumnsListBox.Refresh();
            }
            catch (Exception exc)
            {
                MessageHandler.ShowMessage(exc.Message, "Information",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information, null);
            }
        }

        private void UpdateActionCheckbox_CheckedChanged(object sender, EventArgs e)
        {
            

        }

        private void DestinationColumnGridView_RowCellStyle(object sender, RowCellStyleEventArgs e)
        {
            
        }

        private void LookupColumnsGridView_ShowingEditor(object sender, CancelEventArgs e)
        {
        }

        private void DestinationColumnGridView_CustomRowCellEdit(object sender, CustomRowCellEditEventArgs e)
        {
            
        }

        /// <summary>
        /// Exact caption match against six filter menu captions.
        /// </summary>
        private bool ShouldItemBeExcludedFromClauseMenu(DXMenuItem item)
        {
            var bannedItemList = new List<string> { "Is not between", "Is not like", "Is like", "Does not contain", "Not And", "Not Or" };
            foreach (var bannedItem in bannedItemList)
            {
                if (bannedItem == item.Caption)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Removes banned entries from the filter control's group and clause menus and renames the
        /// blank tests to null tests.
        /// </summary>
        private void FilterControl1_ShowFilterControlMenu(object sender, ShowFilterControlMenuEventArgs e)
        {
            try
            {
                //to remove unwanted menu options
                if (e.MenuType == FilterControlMenuType.Group)
                {
                    // ToList takes a copy first, so items can be removed without changing the
                    // collection being enumerated.
                    foreach (var item in e.Menu.Items.Cast<DXMenuItem>().Where(item => ShouldItemBeExcludedFromClauseMenu(item)).ToList())
                    {
                        e.Menu.Items.Remove(item);
                    }
                }
                //to remove unwanted menu options
                if (e.MenuType == FilterControlMenuType.Clause)
                {
                    var removeList = new List<DXMenuItem>();
                    foreach (DXMenuItem item in e.Menu.Items)
                    {
                        if (item.Caption == "Is blank")
                        {
                            // The tag is changed together with the caption, so the item creates an
                            // IsNull clause.
                            item.Caption = "Is null";
                            item.Tag = ClauseType.IsNull;
                        }

                        if (item.Caption == "Is not blank")
                        {
                            item.Caption = "Is not null";
                            item.Tag = ClauseType.IsNotNull;
                        }

                        if (ShouldItemBeExcludedFromClauseMenu(item))
                        {
                            removeList.Add(item);
                        }
                    }

                    // Removal waits until the loop ends, so the menu collection is not changed
                    // while it is enumerated.
                    foreach (var item in removeList)
                    {
                        e.Menu.Items.Remove(item);
                    }
                }
            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(ex.Message, "Information",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information, null);
            }
        }

        /// <summary>
        /// Writes the chosen failure action into the current lookup at once, so it survives a
        /// switch to another lookup.
        /// </summary>
        private void LookupFailureActionLookupEdit_EditValueChanged(object sender, EventArgs e)
        {
            if (_currentLookup != null)
            {
                _currentLookup.LookupFailureAction =
                    (DimensionLookup.LookupFailureActionEnum)LookupFailureActionLookupEdit.EditValue;
            }
        }

        /// <summary>
        /// An empty alias is allowed; otherwise it must pass IsValidAlias and be used by only one
        /// lookup.
        /// </summary>
        private void DimensionTableLookupAliasTextbox_Validating(object sender, CancelEventArgs e)
        {
            if (string.IsNullOrEmpty(DimensionTableLookupAliasTextbox.Text))
            {
                return;
            }

            if (!IsValidAlias(DimensionTableLookupAliasTextbox.Text))
            {
                MessageHandler.ShowMessage(string.Format("'{0}' is an invalid alias. Please use numbers, letters, underscores and dashes only.", DimensionTableLookupAliasTextbox.Text), "Information",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information, null);
                e.Cancel = true;
            }

            // The count is over _lookups, where Leave has already stored this text on the current
            // lookup, so more than one means another lookup has the same alias.
            if (_lookups.Count(x => x.DimensionTableAlias == DimensionTableLookupAliasTextbox.Text) > 1)
            {
                MessageHandler.ShowMessage(string.Format("Dimension table alias '{0}' is already in use. Please use unique alias names. \r\n", DimensionTableLookupAliasTextbox.Text), "Information",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information, null);
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Allows only letters, digits, underscores and dashes; "*" also accepts the empty string.
        /// Example: "Order_Date-1" passes, "Order Date" fails.
        /// </summary>
        public static bool IsValidAlias(string valueToCheck)
        {
            var valRegex = new Regex("^[a-zA-Z0-9_\\-]*$");
            return valRegex.IsMatch(valueToCheck);
        }

        #endregion

        #region Helpers

        /// <summary>
        /// Paints the first visible column's header with a select-all check box: the caption is
        /// drawn first, moved right to make room, then the box is drawn over it.
        /// </summary>
        private void LookupColumnsGridView_CustomDrawColumnHeader(object sender, ColumnHeaderCustomDrawEventArgs e)
        {
            try
            {
                if (e.Column != null && e.Column.VisibleIndex == 0)
                {
                    Rectangle rect = new Rectangle(e.Bounds.Left + 3, e.Bounds.Top + 3, 12, 12);
                    var info = e.Info;

                    //shift the text on the column to fit the check box
                    if (info.CaptionRect.Left < 30)
                    {
                        info.CaptionRect = new Rectangle(new Point(info.CaptionRect.Left + 15, info.CaptionRect.Top),
                                                         info.CaptionRect.Size);
                    }
                    e.Painter.DrawObject(info);

                    // The box is checked only when IsAllSelected finds every row included.
                    ZENMEFEN.TaskFactory.ControlsHelper.DrawCheckBox(e.Graphics, mCheckEdit, rect, IsAllSelected(LookupColumnsGridView));
                    // Handled stops the grid from drawing the header again over the custom
                    // drawing.
                    e.Handled = true;
                }
            }
            catch (Exception exc)
            {
                
                MessageHandler.ShowErrorMessage(exc.Message, "Error", null, false);
            }
        }

        /// <summary>
        /// Check or uncheck rows when clicking on the check box header and refresh the grid
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void LookupColumnsGridView_MouseUp(object sender, MouseEventArgs e)
        {
            // Without bound lookup columns there is nothing to toggle.
            if (LookupColumnsGridControl.DataSource == null)
            {
                return;
            }

            var position = new Point(e.X, e.Y);
            var hitTest = LookupColumnsGridView.CalcHitInfo(position);
            if (hitTest.Column != null && hitTest.HitTest == GridHitTest.Column)
            {
                GridViewInfo viewInfo = (GridViewInfo)LookupColumnsGridView.GetViewInfo();

                GridColumnInfoArgs cInfo = viewInfo.ColumnsInfo[hitTest.Column];
                if (cInfo != null)
                {


                    // Uses the same 12x12 box placed 3 pixels in from the header's left edge as
                    // the drawing code, so clicks line up with the painted box.
                    Rectangle CheckBoxRect = new Rectangle(cInfo.Bounds.Left + 3, viewInfo.Bounds.Top + 3, 12, 12);

                    if (CheckBoxRect.Contains(position))
                    {
                        var isAllSelected = IsAllSelected(LookupColumnsGridView);
                        // All included means uncheck all; otherwise every row is checked.
                        CheckOrUncheckRows(!isAllSelected);
                        LookupColumnsGridView.RefreshData();
                    }

                }
            }
        }

        /// <summary>
        /// Sets Include on every row of the bound list that differs from the wanted state.
        /// </summary>
        private void CheckOrUncheckRows(bool shouldCheck)
        {
            foreach (var row in ((List<DimensionColumn>)LookupColumnsGridControl.DataSource).Where(row => row.Include != shouldCheck))
            {
                row.Include = shouldCheck;
            }
        }

        /// <summary>
        /// False for no data source or an empty list; true only when every row is included.
        /// Example: three rows with two included gives false.
        /// </summary>
        private bool IsAllSelected(GridView grid)
        {
            if (LookupColumnsGridControl.DataSource == null)
            {
                return false;
            }
            var tableList = (List<DimensionColumn>)LookupColumnsGridControl.DataSource;
            var selectedColumns = tableList.OfType<DimensionColumn>().Where(item => item.Include);
            if (selectedColumns.Any() && selectedColumns.Count() == tableList.Count)
                return true;

            return false;
        }

        #endregion

        #region Designer

        private System.ComponentModel.IContainer components;
        private DevExpress.XtraTab.XtraTabControl MainTabControl;
        private DevExpress.XtraTab.XtraTabPage LookupTab;
        private DevExpress.XtraTab.XtraTabPage DestinationTab;
        internal DevExpress.XtraEditors.SimpleButton btnCancelNew;
        internal DevExpress.XtraEditors.SimpleButton btnSave;
        private DevExpress.XtraEditors.GroupControl groupControl1;
        private DevExpress.XtraEditors.ListBoxControl LookupColumnsListBox;
        private DevExpress.XtraEditors.GroupControl ColumnsLookupGroup;
        private DevExpress.XtraGrid.GridControl LookupColumnsGridControl;
        private DevExpress.XtraGrid.Views.Grid.GridView LookupColumnsGridView;
        private DevExpress.XtraGrid.Columns.GridColumn IncludeGridColumn;
        private DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit IncludeInOutputCheckbox;
        private DevExpress.XtraGrid.Columns.GridColumn ColumnNameGridColumn;
        private DevExpress.XtraGrid.Columns.GridColumn ColumnAliasGridColumn;
        internal System.Windows.Forms.Label DimensionTableLabel;
        private DevExpress.XtraEditors.SimpleButton AddLookupButton;
        private DevExpress.XtraEditors.SimpleButton RemoveLookupButton;
        private DevExpress.XtraEditors.ComboBoxEdit DestinationConnectionManagerComboBox;
        internal System.Windows.Forms.Label label1;
        internal DevExpress.XtraEditors.GroupControl LookupConditionsGroupControl;
        private DevExpress.XtraEditors.LookUpEdit LookupFailureActionLookupEdit;
        internal System.Windows.Forms.Label label3;
        internal DevExpress.XtraEditors.FilterControl FilterControl1;
        private DevExpress.XtraEditors.ComboBoxEdit DestinationTableNameComboBox;
        internal System.Windows.Forms.Label lblDestinationTableName;
        internal DevExpress.XtraEditors.GroupControl MappingsGroup;
        internal DevExpress.XtraGrid.GridControl DestinationColumnGridControl;
        internal DevExpress.XtraGrid.Views.Grid.GridView DestinationColumnGridView;
        internal DevExpress.XtraGrid.Columns.GridColumn KeyColumn;
        internal DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit RepositoryItemCheckEdit2;
        internal DevExpress.XtraGrid.Columns.GridColumn InputColumn;
        internal DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit InputColumnsLookupEdit;
        internal DevExpress.XtraGrid.Columns.GridColumn DestinationColumn;
        internal DevExpress.XtraEditors.Repository.RepositoryItemComboBox RepositoryItemComboBox1;
        private DevExpress.XtraEditors.ComboBoxEdit LookupDimensionTableCombobox;
        private DevExpress.XtraGrid.Columns.GridColumn DefaultValueGridColumn;
        internal System.Windows.Forms.Label label2;
        internal System.Windows.Forms.TextBox DimensionTableLookupAliasTextbox;
        private DevExpress.XtraEditors.CheckEdit InsertActionCheckbox;
        private DevExpress.XtraEditors.CheckEdit UpdateActionCheckbox;
        internal System.Windows.Forms.Label label4;
        internal System.Windows.Forms.Label label5;
        private DevExpress.XtraTab.XtraTabPage ScriptsTabPage;
        internal Alsing.SourceCode.SyntaxDocument AfterScriptDocument;
        internal Alsing.SourceCode.SyntaxDocument BeforeScriptDocument;
        internal DevExpress.XtraEditors.GroupControl GroupControl7;
        internal DevExpress.XtraEditors.LabelControl labelControl20;
        internal Alsing.Windows.Forms.SyntaxBoxControl BeforeScriptTextbox;
        internal DevExpress.XtraEditors.CheckEdit FailBeforeScriptCheckbox;
        internal DevExpress.XtraEditors.GroupControl GroupControl8;
        internal DevExpress.XtraEditors.LabelControl LabelControl19;
        internal Alsing.Windows.Forms.SyntaxBoxControl AfterScriptTextBox;
        internal DevExpress.XtraEditors.CheckEdit FailAfterScriptCheckbox;
        private DevExpress.XtraEditors.SplitContainerControl splitContainerControl1;

        /// <summary>
        /// Disposes the designer component container along with the base form.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the control tree and wires every event handler used above; the tab control and
        /// lookup groups start disabled until a table or lookup enables them, and the mapping grid
        /// allows no added or deleted rows, so rows come only from the table schema.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FactTableDestinationForm));
            this.MainTabControl = new DevExpress.XtraTab.XtraTabControl();
            this.LookupTab = new DevExpress.XtraTab.XtraTabPage();
            this.DimensionTableLookupAliasTextbox = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.LookupDimensionTableCombobox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.LookupConditionsGroupControl = new DevExpress.XtraEditors.GroupControl();
            this.LookupFailureActionLookupEdit = new DevExpress.XtraEditors.LookUpEdit();
            this.label3 = new System.Windows.Forms.Label();
            this.FilterControl1 = new DevExpress.XtraEditors.FilterControl();
            this.ColumnsLookupGroup = new DevExpress.XtraEditors.GroupControl();
            this.LookupColumnsGridControl = new DevExpress.XtraGrid.GridControl();
            this.LookupColumnsGridView = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.IncludeGridColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.IncludeInOutputCheckbox = new DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit();
            this.ColumnNameGridColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.ColumnAliasGridColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.DefaultValueGridColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.DimensionTableLabel = new System.Windows.Forms.Label();
            this.AddLookupButton = new DevExpress.XtraEditors.SimpleButton();
            this.RemoveLookupButton = new DevExpress.XtraEditors.SimpleButton();
            this.groupControl1 = new DevExpress.XtraEditors.GroupControl();
            this.LookupColumnsListBox = new DevExpress.XtraEditors.ListBoxControl();
            this.DestinationTab = new DevExpress.XtraTab.XtraTabPage();
            this.MappingsGroup = new DevExpress.XtraEditors.GroupControl();
            this.DestinationColumnGridControl = new DevExpress.XtraGrid.GridControl();
            this.DestinationColumnGridView = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.KeyColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.RepositoryItemCheckEdit2 = new DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit();
            this.InputColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.InputColumnsLookupEdit = new DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit();
            this.DestinationColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.RepositoryItemComboBox1 = new DevExpress.XtraEditors.Repository.RepositoryItemComboBox();
            this.ScriptsTabPage = new DevExpress.XtraTab.XtraTabPage();
            this.splitContainerControl1 = new DevExpress.XtraEditors.SplitContainerControl();
            this.GroupControl7 = new DevExpress.XtraEditors.GroupControl();
            this.labelControl20 = new DevExpress.XtraEditors.LabelControl();
            this.BeforeScriptTextbox = new Alsing.Windows.Forms.SyntaxBoxControl();
            this.BeforeScriptDocument = new Alsing.SourceCode.SyntaxDocument();
            this.FailBeforeScriptCheckbox = new DevExpress.XtraEditors.CheckEdit();
            this.GroupControl8 = new DevExpress.XtraEditors.GroupControl();
            this.LabelControl19 = new DevExpress.XtraEditors.LabelControl();
            this.AfterScriptTextBox = new Alsing.Windows.Forms.SyntaxBoxControl();
            this.AfterScriptDocument = new Alsing.SourceCode.SyntaxDocument();
            this.FailAfterScriptCheckbox = new DevExpress.XtraEditors.CheckEdit();
            this.btnCancelNew = new DevExpress.XtraEditors.SimpleButton();
            this.btnSave = new DevExpress.XtraEditors.SimpleButton();
            this.DestinationConnectionManagerComboBox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.label1 = new System.Windows.Forms.Label();
            this.DestinationTableNameComboBox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.lblDestinationTableName = new System.Windows.Forms.Label();
            this.InsertActionCheckbox = new DevExpress.XtraEditors.CheckEdit();
            this.UpdateActionCheckbox = new DevExpress.XtraEditors.CheckEdit();
            this.label4 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.PanelControl1)).BeginInit();
            this.PanelControl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.IconPictureBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.MainTabControl)).BeginInit();
            this.MainTabControl.SuspendLayout();
            this.LookupTab.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.LookupDimensionTableCombobox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.LookupConditionsGroupControl)).BeginInit();
            this.LookupConditionsGroupControl.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.LookupFailureActionLookupEdit.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ColumnsLookupGroup)).BeginInit();
            this.ColumnsLookupGroup.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.LookupColumnsGridControl)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.LookupColumnsGridView)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.IncludeInOutputCheckbox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupControl1)).BeginInit();
            this.groupControl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.LookupColumnsListBox)).BeginInit();
            this.DestinationTab.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.MappingsGroup)).BeginInit();
            this.MappingsGroup.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DestinationColumnGridControl)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DestinationColumnGridView)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.RepositoryItemCheckEdit2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.InputColumnsLookupEdit)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.RepositoryItemComboBox1)).BeginInit();
            this.ScriptsTabPage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerControl1)).BeginInit();
            this.splitContainerControl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.GroupControl7)).BeginInit();
            this.GroupControl7.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.FailBeforeScriptCheckbox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.GroupControl8)).BeginInit();
            this.GroupControl8.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.FailAfterScriptCheckbox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DestinationConnectionManagerComboBox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DestinationTableNameComboBox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.InsertActionCheckbox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.UpdateActionCheckbox.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // PanelControl1
            // 
            this.PanelControl1.Appearance.BackColor = System.Drawing.Color.White;
            this.PanelControl1.Appearance.Options.UseBackColor = true;
            this.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat;
            this.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = false;
            this.PanelControl1.Margin = new System.Windows.Forms.Padding(4);
            this.PanelControl1.Size = new System.Drawing.Size(863, 59);
            this.PanelControl1.TabIndex = 0;
            // 
            // IconPictureBox
            // 
            this.IconPictureBox.Location = new System.Drawing.Point(8841, 5);
            this.IconPictureBox.Margin = new System.Windows.Forms.Padding(4);
            this.IconPictureBox.Size = new System.Drawing.Size(33, 34);
            // 
            // TaskDescriptionLabel
            // 
            this.TaskDescriptionLabel.Margin = new System.Windows.Forms.Padding(4);
            // 
            // TaskNameLabel
            // 
            this.TaskNameLabel.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.TaskNameLabel.Appearance.Options.UseFont = true;
            this.TaskNameLabel.Margin = new System.Windows.Forms.Padding(4);
            // 
            // MainTabControl
            // 
            this.MainTabControl.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.MainTabControl.Enabled = false;
            this.MainTabControl.Location = new System.Drawing.Point(16, 118);
            this.MainTabControl.Name = "MainTabControl";
            this.MainTabControl.SelectedTabPage = this.LookupTab;
            this.MainTabControl.Size = new System.Drawing.Size(835, 405);
            this.MainTabControl.TabIndex = 8;
            this.MainTabControl.TabPages.AddRange(new DevExpress.XtraTab.XtraTabPage[] {
            this.LookupTab,
            this.DestinationTab,
            this.ScriptsTabPage});
            this.MainTabControl.SelectedPageChanging += new DevExpress.XtraTab.TabPageChangingEventHandler(this.MainTabControl_SelectedPageChanging);
            // 
            // LookupTab
            // 
            this.LookupTab.Controls.Add(this.DimensionTableLookupAliasTextbox);
            this.LookupTab.Controls.Add(this.label2);
            this.LookupTab.Controls.Add(this.LookupDimensionTableCombobox);
            this.LookupTab.Controls.Add(this.LookupConditionsGroupControl);
            this.LookupTab.Controls.Add(this.ColumnsLookupGroup);
            this.LookupTab.Controls.Add(this.DimensionTableLabel);
            this.LookupTab.Controls.Add(this.AddLookupButton);
            this.LookupTab.Controls.Add(this.RemoveLookupButton);
            this.LookupTab.Controls.Add(this.groupControl1);
            this.LookupTab.Name = "LookupTab";
            this.LookupTab.Size = new System.Drawing.Size(828, 377);
            this.LookupTab.Text = "Lookups";
            // 
            // DimensionTableLookupAliasTextbox
            // 
            this.DimensionTableLookupAliasTextbox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.DimensionTableLookupAliasTextbox.Location = new System.Drawing.Point(702, 3);
            this.DimensionTableLookupAliasTextbox.Name = "DimensionTableLookupAliasTextbox";
            this.DimensionTableLookupAliasTextbox.Size = new System.Drawing.Size(123, 21);
            this.DimensionTableLookupAliasTextbox.TabIndex = 6;
            this.DimensionTableLookupAliasTextbox.Tag = "Give this lookup an alias if you\'re using the same table multiple times (e.g. Date Dimensions)";
            this.DimensionTableLookupAliasTextbox.Leave += new System.EventHandler(this.DimensionTableLookupAliasTextbox_Leave);
            this.DimensionTableLookupAliasTextbox.Validating += new System.ComponentModel.CancelEventHandler(this.DimensionTableLookupAliasTextbox_Validating);
            // 
            // label2
            // 
            this.label2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(663, 6);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(33, 13);
            this.label2.TabIndex = 5;
            this.label2.Tag = "";
            this.label2.Text = "Alias:";
            // 
            // LookupDimensionTableCombobox
            // 
            this.LookupDimensionTableCombobox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.LookupDimensionTableCombobox.Enabled = false;
            this.LookupDimensionTableCombobox.Location = new System.Drawing.Point(380, 3);
            this.LookupDimensionTableCombobox.Name = "LookupDimensionTableCombobox";
            this.LookupDimensionTableCombobox.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.LookupDimensionTableCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.LookupDimensionTableCombobox.Size = new System.Drawing.Size(275, 20);
            this.LookupDimensionTableCombobox.TabIndex = 4;
            this.LookupDimensionTableCombobox.Tag = "Choose a dimension table to perform a lookup";
            this.LookupDimensionTableCombobox.SelectedIndexChanged += new System.EventHandler(this.LookupDimensionTableCombobox_SelectedIndexChanged);
            this.LookupDimensionTableCombobox.Click += new System.EventHandler(this.LookupDimensionTableCombobox_Click);
            // 
            // LookupConditionsGroupControl
            // 
            this.LookupConditionsGroupControl.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.LookupConditionsGroupControl.Controls.Add(this.LookupFailureActionLookupEdit);
            this.LookupConditionsGroupControl.Controls.Add(this.label3);
            this.LookupConditionsGroupControl.Controls.Add(this.FilterControl1);
            this.LookupConditionsGroupControl.Enabled = false;
            this.LookupConditionsGroupControl.Location = new System.Drawing.Point(205, 199);
            this.LookupConditionsGroupControl.Name = "LookupConditionsGroupControl";
            this.LookupConditionsGroupControl.Size = new System.Drawing.Size(618, 175);
            this.LookupConditionsGroupControl.TabIndex = 8;
            this.LookupConditionsGroupControl.Text = "Configure Dimension Table Join Conditions To Source Data (e.g. Key Lookups Using Alternate Key)";
            // 
            // LookupFailureActionLookupEdit
            // 
            this.LookupFailureActionLookupEdit.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.LookupFailureActionLookupEdit.Location = new System.Drawing.Point(126, 149);
            this.LookupFailureActionLookupEdit.Name = "LookupFailureActionLookupEdit";
            this.LookupFailureActionLookupEdit.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.LookupFailureActionLookupEdit.Properties.NullText = "[Choose Action]";
            this.LookupFailureActionLookupEdit.Size = new System.Drawing.Size(487, 20);
            this.LookupFailureActionLookupEdit.TabIndex = 2;
            this.LookupFailureActionLookupEdit.Tag = "Choose an action to peform if the lookup fails to location the dimension data. Set To Default will replace null data with the \'Default Value\'.";
            this.LookupFailureActionLookupEdit.EditValueChanged += new System.EventHandler(this.LookupFailureActionLookupEdit_EditValueChanged);
            // 
            // label3
            // 
            this.label3.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(7, 152);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(113, 13);
            this.label3.TabIndex = 1;
            this.label3.Tag = "";
            this.label3.Text = "Lookup Failure Action:";
            // 
            // FilterControl1
            // 
            this.FilterControl1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.FilterControl1.Cursor = System.Windows.Forms.Cursors.Arrow;
            this.FilterControl1.Location = new System.Drawing.Point(2, 22);
            this.FilterControl1.Name = "FilterControl1";
            this.FilterControl1.Size = new System.Drawing.Size(611, 122);
            this.FilterControl1.TabIndex = 0;
            this.FilterControl1.Tag = "Configure how to locate data in the dimension table using static data, variable or data from the input source buffer";
            this.FilterControl1.Text = "FilterControl1";
            this.FilterControl1.ShowFilterControlMenu += new DevExpress.XtraEditors.Filtering.ShowFilterControlMenuEventHandler(this.FilterControl1_ShowFilterControlMenu);
            this.FilterControl1.Leave += new System.EventHandler(this.FilterControl1_Leave);
            // 
            // ColumnsLookupGroup
            // 
            this.ColumnsLookupGroup.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.ColumnsLookupGroup.Controls.Add(this.LookupColumnsGridControl);
            this.ColumnsLookupGroup.Enabled = false;
            this.ColumnsLookupGroup.Location = new System.Drawing.Point(207, 29);
            this.ColumnsLookupGroup.Name = "ColumnsLookupGroup";
            this.ColumnsLookupGroup.Size = new System.Drawing.Size(618, 164);
            this.ColumnsLookupGroup.TabIndex = 7;
            this.ColumnsLookupGroup.Text = "Columns From Lookup";
            // 
            // LookupColumnsGridControl
            // 
            this.LookupColumnsGridControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.LookupColumnsGridControl.Location = new System.Drawing.Point(2, 22);
            this.LookupColumnsGridControl.MainView = this.LookupColumnsGridView;
            this.LookupColumnsGridControl.Name = "LookupColumnsGridControl";
            this.LookupColumnsGridControl.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[] {
            this.IncludeInOutputCheckbox});
            this.LookupColumnsGridControl.Size = new System.Drawing.Size(614, 140);
            this.LookupColumnsGridControl.TabIndex = 0;
            this.LookupColumnsGridControl.Tag = "Choose columns to be returned from the lookup to be used in the Destination Column Mappings";
            this.LookupColumnsGridControl.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.LookupColumnsGridView});
            // 
            // LookupColumnsGridView
            // 
            this.LookupColumnsGridView.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.IncludeGridColumn,
            this.ColumnNameGridColumn,
            this.ColumnAliasGridColumn,
            this.DefaultValueGridColumn});
            this.LookupColumnsGridView.GridControl = this.LookupColumnsGridControl;
            this.LookupColumnsGridView.Name = "LookupColumnsGridView";
            this.LookupColumnsGridView.OptionsView.ShowDetailButtons = false;
            this.LookupColumnsGridView.OptionsView.ShowGroupPanel = false;
            this.LookupColumnsGridView.OptionsView.ShowIndicator = false;
            this.LookupColumnsGridView.CustomDrawColumnHeader += new DevExpress.XtraGrid.Views.Grid.ColumnHeaderCustomDrawEventHandler(this.LookupColumnsGridView_CustomDrawColumnHeader);
            this.LookupColumnsGridView.ShowingEditor += new System.ComponentModel.CancelEventHandler(this.LookupColumnsGridView_ShowingEditor);
            this.LookupColumnsGridView.MouseUp += new System.Windows.Forms.MouseEventHandler(this.LookupColumnsGridView_MouseUp);
            // 
            // IncludeGridColumn
            // 
            this.IncludeGridColumn.ColumnEdit = this.IncludeInOutputCheckbox;
            this.IncludeGridColumn.FieldName = "Include";
            this.IncludeGridColumn.Name = "IncludeGridColumn";
            this.IncludeGridColumn.Visible = true;
            this.IncludeGridColumn.VisibleIndex = 0;
            // 
            // IncludeInOutputCheckbox
            // 
            this.IncludeInOutputCheckbox.AutoHeight = false;
            this.IncludeInOutputCheckbox.Name = "IncludeInOutputCheckbox";
            // 
            // ColumnNameGridColumn
            // 
            this.ColumnNameGridColumn.Caption = "Column";
            this.ColumnNameGridColumn.FieldName = "ColumnName";
            this.ColumnNameGridColumn.Name = "ColumnNameGridColumn";
            this.ColumnNameGridColumn.Visible = true;
            this.ColumnNameGridColumn.VisibleIndex = 1;
            // 
            // ColumnAliasGridColumn
            // 
            this.ColumnAliasGridColumn.Caption = "Column Alias";
            this.ColumnAliasGridColumn.FieldName = "Alias";
            this.ColumnAliasGridColumn.Name = "ColumnAliasGridColumn";
            this.ColumnAliasGridColumn.Visible = true;
            this.ColumnAliasGridColumn.VisibleIndex = 2;
            // 
            // DefaultValueGridColumn
            // 
            this.DefaultValueGridColumn.Caption = "Default Value";
            this.DefaultValueGridColumn.FieldName = "DefaultValue";
            this.DefaultValueGridColumn.Name = "DefaultValueGridColumn";
            this.DefaultValueGridColumn.Visible = true;
            this.DefaultValueGridColumn.VisibleIndex = 3;
            // 
            // DimensionTableLabel
            // 
            this.DimensionTableLabel.AutoSize = true;
            this.DimensionTableLabel.Enabled = false;
            this.DimensionTableLabel.Location = new System.Drawing.Point(209, 6);
            this.DimensionTableLabel.Name = "DimensionTableLabel";
            this.DimensionTableLabel.Size = new System.Drawing.Size(165, 13);
            this.DimensionTableLabel.TabIndex = 3;
            this.DimensionTableLabel.Tag = "";
            this.DimensionTableLabel.Text = "Dimension Table For Key Lookup:";
            // 
            // AddLookupButton
            // 
            this.AddLookupButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.AddLookupButton.Location = new System.Drawing.Point(5, 351);
            this.AddLookupButton.Name = "AddLookupButton";
            this.AddLookupButton.Size = new System.Drawing.Size(95, 23);
            this.AddLookupButton.TabIndex = 1;
            this.AddLookupButton.Tag = "Add a new lookup";
            this.AddLookupButton.Text = "Add Lookup";
            this.AddLookupButton.Click += new System.EventHandler(this.AddLookupButton_Click);
            // 
            // RemoveLookupButton
            // 
            this.RemoveLookupButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.RemoveLookupButton.Location = new System.Drawing.Point(104, 351);
            this.RemoveLookupButton.Name = "RemoveLookupButton";
            this.RemoveLookupButton.Size = new System.Drawing.Size(95, 23);
            this.RemoveLookupButton.TabIndex = 2;
            this.RemoveLookupButton.Text = "Remove Lookup";
            this.RemoveLookupButton.Click += new System.EventHandler(this.RemoveLookupButton_Click);
            // 
            // groupControl1
            // 
            this.groupControl1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.groupControl1.Controls.Add(this.LookupColumnsListBox);
            this.groupControl1.Location = new System.Drawing.Point(3, 3);
            this.groupControl1.Name = "groupControl1";
            this.groupControl1.Size = new System.Drawing.Size(200, 342);
            this.groupControl1.TabIndex = 0;
            this.groupControl1.Text = "Dimension Lookups";
            // 
            // LookupColumnsListBox
            // 
            this.LookupColumnsListBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.LookupColumnsListBox.Location = new System.Drawing.Point(2, 22);
            this.LookupColumnsListBox.Name = "LookupColumnsListBox";
            this.LookupColumnsListBox.Size = new System.Drawing.Size(196, 318);
            this.LookupColumnsListBox.TabIndex = 0;
            this.LookupColumnsListBox.Tag = "Choose a lookup to edit";
            this.LookupColumnsListBox.SelectedIndexChanged += new System.EventHandler(this.LookupColumnsListBox_SelectedIndexChanged);
            // 
            // DestinationTab
            // 
            this.DestinationTab.Controls.Add(this.MappingsGroup);
            this.DestinationTab.Name = "DestinationTab";
            this.DestinationTab.Size = new System.Drawing.Size(828, 377);
            this.DestinationTab.Text = "Destination Column Mappings";
            // 
            // MappingsGroup
            // 
            this.MappingsGroup.AppearanceCaption.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.MappingsGroup.AppearanceCaption.Options.UseFont = true;
            this.MappingsGroup.Controls.Add(this.DestinationColumnGridControl);
            this.MappingsGroup.Dock = System.Windows.Forms.DockStyle.Fill;
            this.MappingsGroup.Location = new System.Drawing.Point(0, 0);
            this.MappingsGroup.Name = "MappingsGroup";
            this.MappingsGroup.Size = new System.Drawing.Size(828, 377);
            this.MappingsGroup.TabIndex = 2;
            this.MappingsGroup.Tag = "Map the columns from the source to the columns in the destination.";
            this.MappingsGroup.Text = "Column Mappings";
            // 
            // DestinationColumnGridControl
            // 
            this.DestinationColumnGridControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.DestinationColumnGridControl.Location = new System.Drawing.Point(2, 22);
            this.DestinationColumnGridControl.MainView = this.DestinationColumnGridView;
            this.DestinationColumnGridControl.Name = "DestinationColumnGridControl";
            this.DestinationColumnGridControl.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[] {
            this.RepositoryItemCheckEdit2,
            this.RepositoryItemComboBox1,
            this.InputColumnsLookupEdit});
            this.DestinationColumnGridControl.Size = new System.Drawing.Size(824, 353);
            this.DestinationColumnGridControl.TabIndex = 22;
            this.DestinationColumnGridControl.Tag = "Configure how the source and lookup data should be inserted / updated into the destination column.";
            this.DestinationColumnGridControl.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.DestinationColumnGridView});
            // 
            // DestinationColumnGridView
            // 
            this.DestinationColumnGridView.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.KeyColumn,
            this.InputColumn,
            this.DestinationColumn});
            this.DestinationColumnGridView.GridControl = this.DestinationColumnGridControl;
            this.DestinationColumnGridView.Name = "DestinationColumnGridView";
            this.DestinationColumnGridView.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.False;
            this.DestinationColumnGridView.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False;
            this.DestinationColumnGridView.OptionsCustomization.AllowColumnMoving = false;
            this.DestinationColumnGridView.OptionsCustomization.AllowFilter = false;
            this.DestinationColumnGridView.OptionsCustomization.AllowGroup = false;
            this.DestinationColumnGridView.OptionsCustomization.AllowQuickHideColumns = false;
            this.DestinationColumnGridView.OptionsFilter.AllowFilterEditor = false;
            this.DestinationColumnGridView.OptionsView.ShowGroupPanel = false;
            this.DestinationColumnGridView.RowCellStyle += new DevExpress.XtraGrid.Views.Grid.RowCellStyleEventHandler(this.DestinationColumnGridView_RowCellStyle);
            this.DestinationColumnGridView.CustomRowCellEdit += new DevExpress.XtraGrid.Views.Grid.CustomRowCellEditEventHandler(this.DestinationColumnGridView_CustomRowCellEdit);
            // 
            // KeyColumn
            // 
            this.KeyColumn.Caption = "Key";
            this.KeyColumn.ColumnEdit = this.RepositoryItemCheckEdit2;
            this.KeyColumn.FieldName = "IsKey";
            this.KeyColumn.Name = "KeyColumn";
            this.KeyColumn.Visible = true;
            this.KeyColumn.VisibleIndex = 0;
            this.KeyColumn.Width = 25;
            // 
            // RepositoryItemCheckEdit2
            // 
            this.RepositoryItemCheckEdit2.AutoHeight = false;
            this.RepositoryItemCheckEdit2.Name = "RepositoryItemCheckEdit2";
            // 
            // InputColumn
            // 
            this.InputColumn.Caption = "Input Column";
            this.InputColumn.ColumnEdit = this.InputColumnsLookupEdit;
            this.InputColumn.FieldName = "InputColumnID";
            this.InputColumn.Name = "InputColumn";
            this.InputColumn.Visible = true;
            this.InputColumn.VisibleIndex = 1;
            // 
            // InputColumnsLookupEdit
            // 
            this.InputColumnsLookupEdit.AutoHeight = false;
            this.InputColumnsLookupEdit.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.InputColumnsLookupEdit.DisplayMember = "DisplayName";
            this.InputColumnsLookupEdit.Name = "InputColumnsLookupEdit";
            this.InputColumnsLookupEdit.NullText = "";
            // 
            // DestinationColumn
            // 
            this.DestinationColumn.Caption = "Destination Column";
            this.DestinationColumn.FieldName = "DestinationColumn";
            this.DestinationColumn.Name = "DestinationColumn";
            this.DestinationColumn.OptionsColumn.AllowEdit = false;
            this.DestinationColumn.OptionsColumn.ReadOnly = true;
            this.DestinationColumn.Visible = true;
            this.DestinationColumn.VisibleIndex = 2;
            // 
            // RepositoryItemComboBox1
            // 
            this.RepositoryItemComboBox1.AutoHeight = false;
            this.RepositoryItemComboBox1.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.RepositoryItemComboBox1.Name = "RepositoryItemComboBox1";
            this.RepositoryItemComboBox1.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            // 
            // ScriptsTabPage
            // 
            this.ScriptsTabPage.Controls.Add(this.splitContainerControl1);
            this.ScriptsTabPage.Name = "ScriptsTabPage";
            this.ScriptsTabPage.Size = new System.Drawing.Size(828, 377);
            this.ScriptsTabPage.Text = "Scripts";
            // 
            // splitContainerControl1
            // 
            this.splitContainerControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainerControl1.Horizontal = false;
            this.splitContainerControl1.Location = new System.Drawing.Point(0, 0);
            this.splitContainerControl1.Name = "splitContainerControl1";
            this.splitContainerControl1.Panel1.Controls.Add(this.GroupControl7);
            this.splitContainerControl1.Panel1.Text = "Panel1";
            this.splitContainerControl1.Panel2.Controls.Add(this.GroupControl8);
            this.splitContainerControl1.Panel2.Text = "Panel2";
            this.splitContainerControl1.Size = new System.Drawing.Size(828, 377);
            this.splitContainerControl1.SplitterPosition = 180;
            this.splitContainerControl1.TabIndex = 7;
            this.splitContainerControl1.Text = "splitContainerControl1";
            // 
            // GroupControl7
            // 
            this.GroupControl7.AppearanceCaption.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.GroupControl7.AppearanceCaption.Options.UseFont = true;
            this.GroupControl7.Controls.Add(this.labelControl20);
            this.GroupControl7.Controls.Add(this.BeforeScriptTextbox);
            this.GroupControl7.Controls.Add(this.FailBeforeScriptCheckbox);
            this.GroupControl7.Dock = System.Windows.Forms.DockStyle.Fill;
            this.GroupControl7.Location = new System.Drawing.Point(0, 0);
            this.GroupControl7.Name = "GroupControl7";
            this.GroupControl7.Size = new System.Drawing.Size(828, 180);
            this.GroupControl7.TabIndex = 5;
            this.GroupControl7.Text = "Before Script";
            // 
            // labelControl20
            // 
            this.labelControl20.AllowHtmlString = true;
            this.labelControl20.Appearance.Options.UseTextOptions = true;
            this.labelControl20.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            this.labelControl20.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None;
            this.labelControl20.Location = new System.Drawing.Point(5, 23);
            this.labelControl20.Name = "labelControl20";
            this.labelControl20.Size = new System.Drawing.Size(650, 32);
            this.labelControl20.TabIndex = 3;
            this.labelControl20.Text = "Use to define a SQL script to execute before each buffer of data is sent to the destination";
            // 
            // BeforeScriptTextbox
            // 
            this.BeforeScriptTextbox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.BeforeScriptTextbox.AutoListPosition = null;
            this.BeforeScriptTextbox.AutoListSelectedText = "a123";
            this.BeforeScriptTextbox.AutoListVisible = false;
            this.BeforeScriptTextbox.BackColor = System.Drawing.Color.White;
            this.BeforeScriptTextbox.CopyAsRTF = false;
            this.BeforeScriptTextbox.Document = this.BeforeScriptDocument;
            this.BeforeScriptTextbox.FontName = "Courier new";
            this.BeforeScriptTextbox.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.BeforeScriptTextbox.InfoTipCount = 1;
            this.BeforeScriptTextbox.InfoTipPosition = null;
            this.BeforeScriptTextbox.InfoTipSelectedIndex = 1;
            this.BeforeScriptTextbox.InfoTipVisible = false;
            this.BeforeScriptTextbox.Location = new System.Drawing.Point(5, 60);
            this.BeforeScriptTextbox.LockCursorUpdate = false;
            this.BeforeScriptTextbox.Name = "BeforeScriptTextbox";
            this.BeforeScriptTextbox.ShowScopeIndicator = false;
            this.BeforeScriptTextbox.Size = new System.Drawing.Size(818, 94);
            this.BeforeScriptTextbox.SmoothScroll = false;
            this.BeforeScriptTextbox.SplitviewH = -4;
            this.BeforeScriptTextbox.SplitviewV = -4;
            this.BeforeScriptTextbox.TabGuideColor = System.Drawing.Color.FromArgb(((int)(((byte)(233)))), ((int)(((byte)(233)))), ((int)(((byte)(233)))));
            this.BeforeScriptTextbox.TabIndex = 1;
            this.BeforeScriptTextbox.Text = "SyntaxBoxControl1";
            this.BeforeScriptTextbox.WhitespaceColor = System.Drawing.SystemColors.ControlDark;
            // 
            // BeforeScriptDocument
            // 
            this.BeforeScriptDocument.Lines = new string[] {
        ""};
            this.BeforeScriptDocument.MaxUndoBufferSize = 1000;
            this.BeforeScriptDocument.Modified = false;
            this.BeforeScriptDocument.UndoStep = 0;
            // 
            // FailBeforeScriptCheckbox
            // 
            this.FailBeforeScriptCheckbox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.FailBeforeScriptCheckbox.Location = new System.Drawing.Point(622, 159);
            this.FailBeforeScriptCheckbox.Name = "FailBeforeScriptCheckbox";
            this.FailBeforeScriptCheckbox.Properties.Caption = "Fail Component If Before Script Fails";
            this.FailBeforeScriptCheckbox.Size = new System.Drawing.Size(203, 18);
            this.FailBeforeScriptCheckbox.TabIndex = 0;
            // 
            // GroupControl8
            // 
            this.GroupControl8.AppearanceCaption.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.GroupControl8.AppearanceCaption.Options.UseFont = true;
            this.GroupControl8.Controls.Add(this.LabelControl19);
            this.GroupControl8.Controls.Add(this.AfterScriptTextBox);
            this.GroupControl8.Controls.Add(this.FailAfterScriptCheckbox);
            this.GroupControl8.Dock = System.Windows.Forms.DockStyle.Fill;
            this.GroupControl8.Location = new System.Drawing.Point(0, 0);
            this.GroupControl8.Name = "GroupControl8";
            this.GroupControl8.Size = new System.Drawing.Size(828, 191);
            this.GroupControl8.TabIndex = 6;
            this.GroupControl8.Text = "After Script";
            // 
            // LabelControl19
            // 
            this.LabelControl19.AllowHtmlString = true;
            this.LabelControl19.Appearance.Options.UseTextOptions = true;
            this.LabelControl19.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap;
            this.LabelControl19.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None;
            this.LabelControl19.Location = new System.Drawing.Point(4, 23);
            this.LabelControl19.Name = "LabelControl19";
            this.LabelControl19.Size = new System.Drawing.Size(650, 32);
            this.LabelControl19.TabIndex = 3;
            this.LabelControl19.Text = "Use to define a SQL script to execute after each buffer of data is sent to the destination";
            // 
            // AfterScriptTextBox
            // 
            this.AfterScriptTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.AfterScriptTextBox.AutoListPosition = null;
            this.AfterScriptTextBox.AutoListSelectedText = "a123";
            this.AfterScriptTextBox.AutoListVisible = false;
            this.AfterScriptTextBox.BackColor = System.Drawing.Color.White;
            this.AfterScriptTextBox.CopyAsRTF = false;
            this.AfterScriptTextBox.Document = this.AfterScriptDocument;
            this.AfterScriptTextBox.FontName = "Courier new";
            this.AfterScriptTextBox.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.AfterScriptTextBox.InfoTipCount = 1;
            this.AfterScriptTextBox.InfoTipPosition = null;
            this.AfterScriptTextBox.InfoTipSelectedIndex = 1;
            this.AfterScriptTextBox.InfoTipVisible = false;
            this.AfterScriptTextBox.Location = new System.Drawing.Point(5, 60);
            this.AfterScriptTextBox.LockCursorUpdate = false;
            this.AfterScriptTextBox.Name = "AfterScriptTextBox";
            this.AfterScriptTextBox.ShowScopeIndicator = false;
            this.AfterScriptTextBox.Size = new System.Drawing.Size(818, 105);
            this.AfterScriptTextBox.SmoothScroll = false;
            this.AfterScriptTextBox.SplitviewH = -4;
            this.AfterScriptTextBox.SplitviewV = -4;
            this.AfterScriptTextBox.TabGuideColor = System.Drawing.Color.FromArgb(((int)(((byte)(233)))), ((int)(((byte)(233)))), ((int)(((byte)(233)))));
            this.AfterScriptTextBox.TabIndex = 1;
            this.AfterScriptTextBox.Text = "SyntaxBoxControl2";
            this.AfterScriptTextBox.WhitespaceColor = System.Drawing.SystemColors.ControlDark;
            // 
            // AfterScriptDocument
            // 
            this.AfterScriptDocument.Lines = new string[] {
        ""};
            this.AfterScriptDocument.MaxUndoBufferSize = 1000;
            this.AfterScriptDocument.Modified = false;
            this.AfterScriptDocument.UndoStep = 0;
            // 
            // FailAfterScriptCheckbox
            // 
            this.FailAfterScriptCheckbox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.FailAfterScriptCheckbox.Location = new System.Drawing.Point(621, 171);
            this.FailAfterScriptCheckbox.Name = "FailAfterScriptCheckbox";
            this.FailAfterScriptCheckbox.Properties.Caption = "Fail Component If After Script Fails";
            this.FailAfterScriptCheckbox.Size = new System.Drawing.Size(203, 18);
            this.FailAfterScriptCheckbox.TabIndex = 0;
            // 
            // btnCancelNew
            // 
            this.btnCancelNew.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancelNew.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancelNew.Location = new System.Drawing.Point(776, 529);
            this.btnCancelNew.Name = "btnCancelNew";
            this.btnCancelNew.Size = new System.Drawing.Size(75, 23);
            this.btnCancelNew.TabIndex = 26;
            this.btnCancelNew.Tag = "Cancel!";
            this.btnCancelNew.Text = "&Cancel";
            // 
            // btnSave
            // 
            this.btnSave.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSave.Location = new System.Drawing.Point(694, 529);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(75, 23);
            this.btnSave.TabIndex = 25;
            this.btnSave.Tag = "Let\'s Save!";
            this.btnSave.Text = "&OK";
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // DestinationConnectionManagerComboBox
            // 
            this.DestinationConnectionManagerComboBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.DestinationConnectionManagerComboBox.Location = new System.Drawing.Point(183, 65);
            this.DestinationConnectionManagerComboBox.Name = "DestinationConnectionManagerComboBox";
            this.DestinationConnectionManagerComboBox.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.DestinationConnectionManagerComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.DestinationConnectionManagerComboBox.Size = new System.Drawing.Size(554, 20);
            this.DestinationConnectionManagerComboBox.TabIndex = 2;
            this.DestinationConnectionManagerComboBox.Tag = "Choose the connection manager where the fact destination table resides. ";
            this.DestinationConnectionManagerComboBox.SelectedIndexChanged += new System.EventHandler(this.DestinationConnectionManagerComboBox_SelectedIndexChanged);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(12, 68);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(167, 13);
            this.label1.TabIndex = 1;
            this.label1.Tag = "Choose the connection manager where the fact destination table resides. ";
            this.label1.Text = "Destination Connection Manager:";
            // 
            // DestinationTableNameComboBox
            // 
            this.DestinationTableNameComboBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.DestinationTableNameComboBox.Location = new System.Drawing.Point(183, 91);
            this.DestinationTableNameComboBox.Name = "DestinationTableNameComboBox";
            this.DestinationTableNameComboBox.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.DestinationTableNameComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.DestinationTableNameComboBox.Size = new System.Drawing.Size(446, 20);
            this.DestinationTableNameComboBox.TabIndex = 4;
            this.DestinationTableNameComboBox.Tag = "Choose the fact table to send data to";
            this.DestinationTableNameComboBox.SelectedIndexChanged += new System.EventHandler(this.DestinationTableNameComboBox_SelectedIndexChanged);
            this.DestinationTableNameComboBox.Click += new System.EventHandler(this.DestinationTableNameComboBox_Click);
            // 
            // lblDestinationTableName
            // 
            this.lblDestinationTableName.AutoSize = true;
            this.lblDestinationTableName.Location = new System.Drawing.Point(12, 94);
            this.lblDestinationTableName.Name = "lblDestinationTableName";
            this.lblDestinationTableName.Size = new System.Drawing.Size(91, 13);
            this.lblDestinationTableName.TabIndex = 3;
            this.lblDestinationTableName.Tag = "Select the fact table to send data to";
            this.lblDestinationTableName.Text = "Fact Table Name:";
            // 
            // InsertActionCheckbox
            // 
            this.InsertActionCheckbox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.InsertActionCheckbox.Location = new System.Drawing.Point(742, 92);
            this.InsertActionCheckbox.Name = "InsertActionCheckbox";
            this.InsertActionCheckbox.Properties.Caption = "Insert";
            this.InsertActionCheckbox.Size = new System.Drawing.Size(49, 18);
            this.InsertActionCheckbox.TabIndex = 6;
            this.InsertActionCheckbox.Tag = "Choose this option if you would like Inserts to be executed during processing";
            // 
            // UpdateActionCheckbox
            // 
            this.UpdateActionCheckbox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.UpdateActionCheckbox.Location = new System.Drawing.Point(797, 92);
            this.UpdateActionCheckbox.Name = "UpdateActionCheckbox";
            this.UpdateActionCheckbox.Properties.Caption = "Update";
            this.UpdateActionCheckbox.Size = new System.Drawing.Size(54, 18);
            this.UpdateActionCheckbox.TabIndex = 7;
            this.UpdateActionCheckbox.Tag = "Choose this option if you would like Updates to be executed during processing";
            this.UpdateActionCheckbox.CheckedChanged += new System.EventHandler(this.UpdateActionCheckbox_CheckedChanged);
            // 
            // label4
            // 
            this.label4.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(635, 94);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(103, 13);
            this.label4.TabIndex = 5;
            this.label4.Tag = "";
            this.label4.Text = "Destination Actions:";
            // 
            // label5
            // 
            this.label5.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(743, 66);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(107, 13);
            this.label5.TabIndex = 27;
            this.label5.Tag = "";
            this.label5.Text = "(SQL 2008 or above)";
            // 
            // FactTableDestinationForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(863, 632);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.UpdateActionCheckbox);
            this.Controls.Add(this.InsertActionCheckbox);
            this.Controls.Add(this.DestinationTableNameComboBox);
            this.Controls.Add(this.lblDestinationTableName);
            this.Controls.Add(this.DestinationConnectionManagerComboBox);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.btnCancelNew);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.MainTabControl);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Margin = new System.Windows.Forms.Padding(4);
            this.MinimumSize = new System.Drawing.Size(595, 417);
            this.Name = "FactTableDestinationForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Fact Table Destination";
            this.Load += new System.EventHandler(this.FactTableDestinationForm_Load);
            this.Controls.SetChildIndex(this.MainTabControl, 0);
            this.Controls.SetChildIndex(this.btnSave, 0);
            this.Controls.SetChildIndex(this.btnCancelNew, 0);
            this.Controls.SetChildIndex(this.label1, 0);
            this.Controls.SetChildIndex(this.DestinationConnectionManagerComboBox, 0);
            this.Controls.SetChildIndex(this.lblDestinationTableName, 0);
            this.Controls.SetChildIndex(this.DestinationTableNameComboBox, 0);
            this.Controls.SetChildIndex(this.InsertActionCheckbox, 0);
            this.Controls.SetChildIndex(this.UpdateActionCheckbox, 0);
            this.Controls.SetChildIndex(this.label4, 0);
            this.Controls.SetChildIndex(this.label5, 0);
            this.Controls.SetChildIndex(this.PanelControl1, 0);
            ((System.ComponentModel.ISupportInitialize)(this.PanelControl1)).EndInit();
            this.PanelControl1.ResumeLayout(false);
            this.PanelControl1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.IconPictureBox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.MainTabControl)).EndInit();
            this.MainTabControl.ResumeLayout(false);
            this.LookupTab.ResumeLayout(false);
            this.LookupTab.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.LookupDimensionTableCombobox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.LookupConditionsGroupControl)).EndInit();
            this.LookupConditionsGroupControl.ResumeLayout(false);
            this.LookupConditionsGroupControl.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.LookupFailureActionLookupEdit.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ColumnsLookupGroup)).EndInit();
            this.ColumnsLookupGroup.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.LookupColumnsGridControl)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.LookupColumnsGridView)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.IncludeInOutputCheckbox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupControl1)).EndInit();
            this.groupControl1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.LookupColumnsListBox)).EndInit();
            this.DestinationTab.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.MappingsGroup)).EndInit();
            this.MappingsGroup.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.DestinationColumnGridControl)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DestinationColumnGridView)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.RepositoryItemCheckEdit2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.InputColumnsLookupEdit)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.RepositoryItemComboBox1)).EndInit();
            this.ScriptsTabPage.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerControl1)).EndInit();
            this.splitContainerControl1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.GroupControl7)).EndInit();
            this.GroupControl7.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.FailBeforeScriptCheckbox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.GroupControl8)).EndInit();
            this.GroupControl8.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.FailAfterScriptCheckbox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DestinationConnectionManagerComboBox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DestinationTableNameComboBox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.InsertActionCheckbox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.UpdateActionCheckbox.Properties)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
