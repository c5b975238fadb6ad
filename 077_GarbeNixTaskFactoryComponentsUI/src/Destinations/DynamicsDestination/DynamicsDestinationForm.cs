/*
 * Lets a user configure a data-flow destination that writes rows to a Dynamics entity, editing the
 * component's metadata at design time. The constructor wraps the metadata in a design-time
 * component, loads the input-column lookup and the action list, and builds the mapping grid, after
 * which the Load handler selects the saved connection and restores the saved custom properties
 * while _isLoadingForm suppresses the change handlers. Choosing an entity, changing the action or
 * pressing Refresh Metadata each store the choice in a custom property, reinitialize the
 * component's metadata, rebuild the input-column lookup and the grid, and refetch the entity's
 * primary key for row colouring. The OK button validates the inputs, writes every custom property
 * back and rewrites the input columns so that only mapped ones stay in use.
 */
namespace GarbeNix.TaskFactory.Components.UI.Destinations.DynamicsDestination
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Linq;

    using DevExpress.LookAndFeel;
    using DevExpress.XtraEditors.Controls;
    using DevExpress.XtraEditors.Repository;
    using DevExpress.XtraGrid.Views.Grid;


    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
    using Microsoft.SqlServer.Dts.Runtime;
    using Microsoft.SqlServer.Dts.Runtime.Design;

    using GarbeNix.TaskFactory.ConnectionManagers.Dynamics;
    using GarbeNix.TaskFactory.Components.Destinations.Dynamics;
    using GarbeNix.TaskFactory.Components.UI.TFClasses;

    using DevExpress.XtraEditors;

    using GarbeNix.TaskFactory.Components.UI.Properties;

    /// <summary>
    /// The Dynamics destination form.
    /// </summary>
    public partial class DynamicsDestinationForm : BaseForm
    {
        #region Fields
        /// <summary>
        /// Connections for the component.
        /// </summary>
        private readonly Connections _mConnections = null;

        /// <summary>
        /// MetaData for the component.
        /// </summary>
        private readonly IDTSComponentMetaData100 _mMetaData = null;

        /// <summary>
        /// Component.
        /// </summary>
        private readonly CManagedComponentWrapper _mDesignTimeComponent = null;

        /// <summary>
        /// The service provider.
        /// </summary>
        private readonly IServiceProvider _mServiceProvider;

        /// <summary>
        /// Whether or not the component is loading.
        /// </summary>
        private bool _isLoadingForm;

        /// <summary>
        /// Mappings for the component.
        /// </summary>
        private List<ExternalColumnMapping> _mMappings;

        /// <summary>
        /// The primary key column.
        /// </summary>
        private string _mPrimaryKeyColumn = string.Empty;

        /// <summary>
        /// Whether or not the dropdown is loading.
        /// </summary>
        private bool _isLoadingDropdown;

        /// <summary>
        /// The list of columns that are available.
        /// </summary>
        private List<ListItem> _listOfAvailableColumns = new List<ListItem>();

        /// <summary>
        /// The Create Dynamics connection text
        /// </summary>
        private const string CreateDynamicsConnection = "<Create New Dynamics Connection...>"; 
        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the help URL.
        /// </summary>
        protected override string HelpLinkURL
        {
            // The getter always returns the same help key, whatever is assigned.
            get
            {
                return "taskfactory-help-dynamicsdestination";
            }
            // Assignments are ignored, so the help key cannot be changed from outside.
            set
            {
                // do nothing
            }
        }
        #endregion

        #region Constructors and Destructors

        /// <summary>
        /// Initializes a new instance of the <see cref="DynamicsDestinationForm"/> class.
        /// </summary>
        public DynamicsDestinationForm()
        {
            // Parameterless constructor used by the designer: it only builds the controls and sets
            // up no metadata, connections or grid data.
            this.InitializeComponent();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DynamicsDestinationForm"/> class.
        /// </summary>
        /// <param name="connections">
        /// The connections.
        /// </param>
        /// <param name="variables">
        /// The variables.
        /// </param>
        /// <param name="metaData">
        /// The meta data.
        /// </param>
        /// <param name="serviceProvider">
        /// The service provider.
        /// </param>
        public DynamicsDestinationForm(Connections connections, Variables variables, IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider)
        {
            // Skin setup is wrapped in a try whose catch is empty, so a failure to apply the skin
            // never stops the form from opening.
            try
            {
                DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black";
                DevExpress.Skins.SkinManager.EnableFormSkins();
                DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged();
            }
            catch (Exception)
            { }
            // The loading indicator is shown before the controls are built and hidden in the
            // finally below, so it is cleared even when metadata loading throws.
            BaseForm.ShowLoading("DevExpress.XtraGrid", string.Empty);
            this.InitializeComponent();
            try
            {
                this._mConnections = connections;
                this._mMetaData = metaData;
                this._mServiceProvider = serviceProvider;

                // The design-time wrapper created here is the one that later reinitializes
                // metadata and sets column usage types, so every later edit goes through this
                // single instance.
                this._mDesignTimeComponent = this._mMetaData.Instantiate();
                // Input columns are loaded before the grid is bound, so the grid's lookup editor
                // already has a data source when rows first show.
                this.LoadInputColumnsComboBox();
                this.LoadTaskActionComboBox();
                IsProTask = true;

                this.SetupMappingsGrid();
            }
            catch (Exception ex)
            {
                // Any failure while reading metadata is reported and the form still opens, with
                // whatever controls were filled before the error.
                MessageHandler.ShowErrorMessage(ex.Message, "Error", this);
            }
            finally
            {
                BaseForm.HideLoading();
            }
        }
        #endregion

        #region Methods

        /// <summary>
        /// Gets the dynamics connection.
        /// </summary>
        /// <returns>
        /// DynamicsConnection object.
        /// </returns>
        /// <exception cref="Exception">The exception.</exception>
        private DynamicsConnection GetDynamicsConnection()
        {
            // Resolves the connection manager whose ID the component stores under the
            // DYNAMICSCONNECTION reference; null means none is assigned.
            var conn = this._mConnections[GetConnectionManagerID(this._mMetaData, "DYNAMICSCONNECTION")];
            if (conn != null)
            {
                // In offline mode this throws instead of connecting; the message contains the word
                // "offline", which ActionLookupEdit_EditValueChanging checks for to pick its
                // explanatory message.
                if (IsPackageInOfflineMode(
                    this._mConnections[GetConnectionManagerID(this._mMetaData, "DYNAMICSCONNECTION")]))
                {
                    throw new Exception("Package is in offline mode. Cannot create a connection to the Dynamics Server.");
                }

                // The object returned by AcquireConnection is cast to DynamicsConnection, so a
                // connection manager of another type fails here with an invalid cast.
                return (DynamicsConnection)conn.AcquireConnection(null);
            }

            // Null is only returned when no connection manager is referenced; callers use this to
            // tell "no connection chosen" from a connection error, which is thrown.
            return null;
        }

        /// <summary>
        /// Object combo box on click event.
        /// </summary>
        /// <param name="sender">
        /// The sender.
        /// </param>
        /// <param name="e">
        /// The e.
        /// </param>
        private void ObjectComboBox_Click(object sender, EventArgs e)
        {
            // A thrown error from resolving the connection, such as offline mode, is shown as
            // information and the list is not loaded.
            try
            {
                if (this.GetDynamicsConnection() == null)
                {
                    MessageHandler.ShowMessage("Please choose a connection", "Information");
                }
            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(ex.Message, "Information");

                return;
            }

            try
            {
                // At most one item means the box holds only the saved entity added by
                // LoadCustomProperties, or nothing, so the full entity list is fetched on first
                // click; once filled, later clicks reuse it.
                if (ObjectComboBox.Properties.Items.Count <= 1)
                {
                    // The flag keeps ObjectComboBox_EditValueChanged from reinitializing metadata
                    // while the list is refilled and the saved entity is reselected in code.
                    this._isLoadingDropdown = true;
                    this.FillObjectComboBox();

                    // After the refill the previous selection is gone, so the saved entity name is
                    // read back from the component and selected again.
                    var objectSelected = (string)this._mMetaData.CustomPropertyCollection["DestinationEntity"].Value;

                    if (!string.IsNullOrEmpty(objectSelected))
                    {
                        ObjectComboBox.SelectedItem = objectSelected;
                    }

                    ObjectComboBox.ShowPopup();
                    this._isLoadingDropdown = false;
                }
            }
            catch (Exception ex)
            {
                // The flag is cleared here too, otherwise a failed fetch would leave later entity
                // changes permanently ignored.
                this._isLoadingDropdown = false;
                MessageHandler.ShowErrorMessage(ex.Message, "Error");
            }
        }

        /// <summary>
        /// Object combo box edit value changed event.
        /// </summary>
        /// <param name="sender">
        /// The sender.
        /// </param>
        /// <param name="e">
        /// The e.
        /// </param>
        private void ObjectComboBox_EditValueChanged(object sender, EventArgs e)
        {
            // Changes made in code during form load or dropdown refill are ignored; only a user's
            // choice triggers a metadata reload.
            if (this._isLoadingDropdown || this._isLoadingForm)
            {
                return;
            }

            var objectSelected = string.Empty;

            try
            {
                BaseForm.ShowLoading(string.Empty, "Loading Entity...");
                objectSelected = ObjectComboBox.SelectedItem.ToString();
                // The entity is written to the component before ReinitializeMetaData so that the
                // rebuilt external columns belong to the newly chosen entity.
                this._mMetaData.CustomPropertyCollection["DestinationEntity"].Value = ObjectComboBox.SelectedItem.ToString();

                // Re-instantiate the component
                this._mDesignTimeComponent.AcquireConnections(null);
                // Reinitializing needs the connection acquired first and released after, hence the
                // Acquire/Reinitialize/Release order.
                this._mDesignTimeComponent.ReinitializeMetaData();
                this._mDesignTimeComponent.ReleaseConnections();
                
                try
                {
                    // Primary-key lookup failures are swallowed, leaving the previous key in
                    // place; the key only affects row colouring in GridView1_RowStyle.
                    var conn = this.GetDynamicsConnection();
                    conn.Connect();
                    this._mPrimaryKeyColumn = conn.GetEntityPrimaryKey(ObjectComboBox.SelectedItem.ToString());    
                }
                catch (Exception)
                {}               

                // Reload the input columns combo box
                InputColumnsLookupEdit.DataSource = null;
                // LoadInputColumnsComboBox only rebuilds when its data source is null, which is
                // why the line above clears it first; SetupMappingsGrid then rebuilds rows from
                // the new external columns.
                this.LoadInputColumnsComboBox();
                this.SetupMappingsGrid();
            }
            catch (Exception ex)
            {
                MessageHandler.ShowErrorMessage(ex.Message, "Error");
            }
            finally
            {
                BaseForm.HideLoading();
                // The finally writes the captured name again; if reading the selection threw
                // before it was captured, objectSelected is still empty and the property is
                // written as empty.
                this._mMetaData.CustomPropertyCollection["DestinationEntity"].Value = objectSelected;
            }
        }

        /// <summary>
        /// Gets or sets error handling option.
        /// </summary>
        private DTSRowDisposition ErrorHandlingOption
        {
            get
            {
                // Indexes follow the order of the three items added to cmbErrorHandling in the
                // designer: fail, redirect, ignore.
                switch (this.cmbErrorHandling.SelectedIndex)
                {
                    case 0:
                        return DTSRowDisposition.RD_FailComponent;
                    case 1:
                        return DTSRowDisposition.RD_RedirectRow;
                    case 2:
                        return DTSRowDisposition.RD_IgnoreFailure;
                    default:
                        // Any other index, such as -1 when nothing is selected, falls back to
                        // failing the component.
                        return DTSRowDisposition.RD_FailComponent;
                }
            }

            set
            {
                // Inverse of the getter; a disposition outside the three listed selects index 0,
                // the fail option.
                switch (value)
                {
                    case DTSRowDisposition.RD_FailComponent:
                        this.cmbErrorHandling.SelectedIndex = 0;
                        break;
                    case DTSRowDisposition.RD_RedirectRow:
                        this.cmbErrorHandling.SelectedIndex = 1;
                        break;
                    case DTSRowDisposition.RD_IgnoreFailure:
                        this.cmbErrorHandling.SelectedIndex = 2;
                        break;
                    default:
                        this.cmbErrorHandling.SelectedIndex = 0;
                        break;
                }
            }
        }

        /// <summary>
        /// Loads the task action combo box.
        /// </summary>
        private void LoadTaskActionComboBox()
        {
            // The null check makes the method run only once, so the lookup columns are not added
            // twice.
            if (this.ActionLookupEdit.Properties.DataSource == null)
            {
                var dataSource = new List<ListItem>();

                // One item per member of the action enum, with the enum value kept as Value and
                // its name, underscores replaced by spaces, as the display text.
                foreach (var value in Enum.GetValues(typeof(DynamicsDestination.DestinationActionTypeEnum)))
                {
                    dataSource.Add(
                        new ListItem
                            {
                                Value = value, 
                                Text = (Enum.GetName(typeof(DynamicsDestination.DestinationActionTypeEnum), value)).Replace(
                                    "_", " ")
                            });
                }

                // Column 0 holds the enum value and is hidden; column 1 shows the text.
                // SaveButton_Click and its validation read the selected action through Columns[0].
                this.ActionLookupEdit.Properties.Columns.Add(new LookUpColumnInfo("Value"));
                this.ActionLookupEdit.Properties.Columns[0].Visible = false;
                this.ActionLookupEdit.Properties.Columns.Add(new LookUpColumnInfo("Text"));
                this.ActionLookupEdit.Properties.Columns[1].Caption = "Select Action";

                this.ActionLookupEdit.Properties.DisplayMember = "Text";
                this.ActionLookupEdit.Properties.ValueMember = "Value";

                this.ActionLookupEdit.Properties.DataSource = dataSource;
            }
        }

        /// <summary>
        /// Sets up the mappings grid.
        /// </summary>
        private void SetupMappingsGrid()
        {
            // A new list is built on every call, so rows always mirror the component's current
            // external columns rather than earlier edits in the grid.
            this._mMappings = new List<ExternalColumnMapping>();
            // One row per external metadata column of the first input, which are the destination
            // entity's columns after metadata is reinitialized.
            foreach (IDTSExternalMetadataColumn100 externalCol in
                this._mMetaData.InputCollection[0].ExternalMetadataColumnCollection)
            {
                var mapping = new ExternalColumnMapping
                                  {
                                      ExternalColumnID = externalCol.ID, 
                                      ExternalColumnName = externalCol.Name
                                  };

                // A row is pre-filled only when some input column already points at this external
                // column; otherwise InputColumnID keeps the value the grid and other handlers
                // treat as unmapped (not above zero).
                var inputCol = this.FindInputColumnByExternalId(externalCol.ID);
                if (inputCol != null)
                {
                    mapping.InputColumnID = inputCol.LineageID;
                    mapping.InputColumnName = inputCol.Name;
                }

                this._mMappings.Add(mapping);
            }

            // The grid binds directly to this list, so edits in the grid change these mapping
            // objects, which SaveButton_Click and InputColumnsLookupEdit_Enter read back through
            // GridControl1.DataSource.
            GridControl1.DataSource = this._mMappings;
        }

        /// <summary>
        /// Loads the input columns combo box.
        /// </summary>
        protected void LoadInputColumnsComboBox()
        {
            // Runs only when the data source is null; callers that need a refresh set it to null
            // first.
            if (this.InputColumnsLookupEdit.DataSource == null)
            {
                InputColumnsLookupEdit.Columns.Clear();
                var dataSource = new List<ListItem>();
                // Candidates come from the virtual input, i.e. every upstream column, not only
                // those currently used by the component; each is keyed by its lineage ID.
                foreach (IDTSVirtualInputColumn100 virtualColumn in this._mMetaData.InputCollection[0].GetVirtualInput().VirtualInputColumnCollection)
                {
                    dataSource.Add(new ListItem
                    {
                        Value = virtualColumn.LineageID,
                        Text = virtualColumn.Name
                    });
                }

                // Sorted by name so both this list and the per-editor lists built later appear
                // alphabetically.
                dataSource.Sort((x, y) => string.Compare(x.Text, y.Text));
                // The cached copy is taken before the ignore entry is inserted, so
                // _listOfAvailableColumns holds real columns only and ReloadInputColumnsComboBox
                // adds the ignore entry itself.
                this._listOfAvailableColumns = dataSource.ToList();

                // Add the ignore item to the list.
                dataSource.Insert(0, new ListItem { Value = 0, Text = "<ignore>" });

                // Value 0 for the ignore entry matches the InputColumnID > 0 checks elsewhere,
                // which treat 0 as unmapped.
                var repBox = this.InputColumnsLookupEdit;
                repBox.Columns.Add(new LookUpColumnInfo("Value"));
                repBox.Columns[0].Visible = false;
                repBox.Columns.Add(new LookUpColumnInfo("Text"));
                repBox.Columns[1].Caption = "Input Columns";

                repBox.DisplayMember = "Text";
                repBox.ValueMember = "Value";

                repBox.DataSource = dataSource;
            }
        }

        /// <summary>
        /// Finds the input column by external id.
        /// </summary>
        /// <param name="columnId">
        /// The column id.
        /// </param>
        /// <returns>
        /// IDTSInputColumn100 object.
        /// </returns>
        private IDTSInputColumn100 FindInputColumnByExternalId(int columnId)
        {
            // Linear scan that returns the first input column linked to the given external column
            // ID, or null when none is linked.
            foreach (IDTSInputColumn100 inputColumn in this._mMetaData.InputCollection[0].InputColumnCollection)
            {
                if (inputColumn.ExternalMetadataColumnID == columnId)
                {
                    return inputColumn;
                }
            }

            return null;
        }

        /// <summary>
        /// Fills the object combo box.
        /// </summary>
        /// <exception cref="Exception">
        /// The exception.
        /// </exception>
        private void FillObjectComboBox()
        {
            // The loading indicator must be hidden on every path: in the catch below before
            // rethrowing, and in the finally once the list is filled.
            BaseForm.ShowLoading(string.Empty, "Loading Dynamics Entities...");
            DynamicsConnection conn;
            try
            {
                conn = this.GetDynamicsConnection();
                // Connect runs outside the main try, so a connection failure propagates to the caller
                // rather than showing the "Could not load entities" message.
                conn.Connect();
            }
            catch
            {
                BaseForm.HideLoading();
                throw;
            }
            try
            {
                // Items are cleared first so the saved entity added by LoadCustomProperties is not
                // listed twice.
                ObjectComboBox.Properties.Items.Clear();
                var list = conn.GetEntityList(1);
                // Entity names are sorted before they are added, so the dropdown is alphabetical.
                Array.Sort(list);
                foreach (var col in list)
                {
                   ObjectComboBox.Properties.Items.Add(col);
                }
            }
            catch (Exception ex)
            {
                // A failure while listing entities is shown here and not rethrown, so
                // ObjectComboBox_Click continues and reselects the saved entity in whatever list
                // was built.
                MessageHandler.ShowErrorMessage("Could not load entities: " + ex.Message, "Error");
            }
            finally
            {
                // The connection is closed even when listing fails.
                if (conn != null)
                {
                    conn.Close();
                }
                BaseForm.HideLoading();
            }
        }

        /// <summary>
        /// Connection manager combo box on changed event.
        /// </summary>
        /// <param name="sender">
        /// The sender.
        /// </param>
        /// <param name="e">
        /// The e.
        /// </param>
        private void ConnectionComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // A null selection, as while the combo box is being refilled, is ignored.
                if (ConnectionComboBox.SelectedItem != null)
                {
                    // The sentinel entry asks the package's connection service to create a new
                    // connection manager of the Dynamics type.
                    if (ConnectionComboBox.SelectedItem.ToString() == CreateDynamicsConnection)
                    {
                        var svc =
                          this._mServiceProvider.GetService(typeof(IDtsConnectionService)) as IDtsConnectionService;

                        if (svc != null)
                        {
                            var conns = svc.CreateConnection("DynamicsCrmConnectionManager");
                            // When a connection was created, the component references the first
                            // one and the combo box is reloaded with it selected; when creation
                            // was cancelled, the box goes back to its first entry.
                            if (conns != null && conns.Count > 0)
                            {
                                var connection = conns[0] as ConnectionManager;
                                // Save new Dynamics ConnectionManager as reference within component
                                SaveConnectionManager(connection, "DYNAMICSCONNECTION", this._mMetaData);

                                // Reload DYNAMICS Connection Managers in the combo box
                                LoadConnectionManagers("DynamicsCrmConnectionManager", ConnectionComboBox, this._mConnections, connection.ID, CreateDynamicsConnection, false);
                            }
                            else
                            {
                                ConnectionComboBox.SelectedIndex = 0;
                            }

                            // Returns here so the sentinel text is never looked up as a connection
                            // name below.
                            return;
                        }
                    }

                    // Any real connection name, not the placeholder text from the base form, is
                    // resolved by name and stored as the component's DYNAMICSCONNECTION reference
                    // right away, before OK is pressed.
                    if (ConnectionComboBox.SelectedItem.ToString() != SelectConnectionManager)
                    {
                        // Save ConnectionManager as reference within component
                        SaveConnectionManager(
                            GetConnectionManagerByName(ConnectionComboBox.SelectedItem.ToString(), this._mConnections),
                            "DYNAMICSCONNECTION",
                            this._mMetaData);
                    }
                }
            }
            catch (Exception ex)
            {
                MessageHandler.ShowErrorMessage(ex.Message, "Error");
            }
        }

        /// <summary>
        /// Load the custom properties.
        /// </summary>
        private void LoadCustomProperties()
        {
            // Only the saved entity is added, so the box holds one item until ObjectComboBox_Click
            // fetches the full list.
            if (this._mMetaData.CustomPropertyCollection["DestinationEntity"].Value.ToString().Length > 0)
            {
                var entitySelectedFromList = Convert.ToString(this._mMetaData.CustomPropertyCollection["DestinationEntity"].Value);
                ObjectComboBox.Properties.Items.Add(entitySelectedFromList);

                //We show in the UI that only one entity is selected, we don't want multiple entities to be selected through UI.
                ObjectComboBox.SelectedIndex = 0;
            }

            // The saved action is cast to the enum so the lookup, whose Value column holds enum
            // values, can match it; this runs while _isLoadingForm is set, so the change handlers
            // do nothing.
            if (this._mMetaData.CustomPropertyCollection["DestinationAction"].Value != null)
            {
                this.ActionLookupEdit.EditValue = (DynamicsDestination.DestinationActionTypeEnum)this._mMetaData.CustomPropertyCollection["DestinationAction"].Value;
            }

            // The checkbox state comes from the duplicate-detection property, the same one
            // SaveButton_Click writes back.
            this.DisableDataDuplicationRulesCheckbox.Checked = Convert.ToBoolean(this._mMetaData.CustomPropertyCollection["EnableDuplicateDetectionRules"].Value);
            this.ErrorHandlingOption = this._mMetaData.InputCollection[0].ErrorRowDisposition;
            // The batch size is shown as stored; ToString here requires the property to hold a
            // value.
            this.BatchSizeTextbox.Text = this._mMetaData.CustomPropertyCollection["BatchSize"].Value.ToString();
        }

        /// <summary>
        /// Gets configuration data for the dynamics destination.
        /// </summary>
        /// <param name="sender">
        /// The sender.
        /// </param>
        /// <param name="e">
        /// The e.
        /// </param>
        private void DynamicsDestinationForm_Load(object sender, EventArgs e)
        {
            try
            {
                // While set, the entity and action change handlers return early, so restoring
                // saved values does not trigger metadata reinitialization.
                this._isLoadingForm = true;

                // Fill and select the connection combo box
                LoadConnectionManagers("DynamicsCrmConnectionManager", ConnectionComboBox, this._mConnections, GetConnectionManagerID(this._mMetaData, "DYNAMICSCONNECTION"), CreateDynamicsConnection, false);
                // Load the custom properties previously saved
                this.LoadCustomProperties();

                this.TaskNameLabel.Text = "Dynamics CRM Destination";
                this.TaskDescriptionLabel.Text = "Configure the properties below to send data to a Dynamics entity";
                this.IconPictureBox.Image = Resources.DynamicsDestination;
                // Cleared only at the end of the try; the handlers start reacting to user edits
                // from here on.
                this._isLoadingForm = false;
            }
            catch (Exception ex)
            {
                MessageHandler.ShowErrorMessage(ex.Message, "Error");
            }
        }

        /// <summary>
        /// Save button click event.
        /// </summary>
        /// <param name="sender">
        /// The sender.
        /// </param>
        /// <param name="e">
        /// The e.
        /// </param>
        private void SaveButton_Click(object sender, EventArgs e)
        {
            try
            {
                // Validation runs in order: connection, action, batch size present, batch size
                // numeric; the first failure shows a message and leaves the dialog open with
                // nothing saved.
                if (this.ConnectionComboBox.SelectedItem.ToString() == SelectConnectionManager)
                {
                    MessageHandler.ShowMessage("Please select a connection manager.", "Information");
                    return;
                }

                // Reads the hidden Value column of the chosen action; null means no action was
                // picked.
                if (this.ActionLookupEdit.GetColumnValue(this.ActionLookupEdit.Properties.Columns[0]) == null)
                {
                    MessageHandler.ShowMessage("Please select an action for this task.", "Information");
                    return;
                }

                var batchSize = 0;
                // The emptiness check uses trimmed text while TryParse gets the raw text, which
                // int.TryParse accepts with surrounding spaces: " 250 " passes both checks and
                // saves 250, while "abc" fails the second.
                if (string.IsNullOrEmpty(BatchSizeTextbox.Text.Trim()))
                {
                    MessageHandler.ShowMessage("Please enter a Batch Size", "Information");
                    return;
                }
                else if (!int.TryParse(BatchSizeTextbox.Text, out batchSize))
                {
                    MessageHandler.ShowMessage("Please enter a valid value for Batch Size", "Information");
                    return;
                }

                // The entity is only written when one is selected, so a missing choice keeps
                // whatever the component already stored.
                if (this.ObjectComboBox.SelectedItem != null)
                {
                    this._mMetaData.CustomPropertyCollection["DestinationEntity"].Value =
                        ObjectComboBox.SelectedItem.ToString();
                }

                // By setting Connection, we are saving the connection manager
                SaveConnectionManager(
                    this._mConnections[ConnectionComboBox.SelectedItem.ToString()],
                    "DYNAMICSCONNECTION",
                    this._mMetaData);

                // The action saved is the enum value from the hidden lookup column, matching the
                // cast performed in LoadCustomProperties.
                this._mMetaData.CustomPropertyCollection["DestinationAction"].Value =
                    this.ActionLookupEdit.GetColumnValue(this.ActionLookupEdit.Properties.Columns[0]);

                this._mMetaData.CustomPropertyCollection["EnableDuplicateDetectionRules"].Value =
                    this.DisableDataDuplicationRulesCheckbox.Checked;

                this._mMetaData.CustomPropertyCollection["BatchSize"].Value = batchSize;

                var inputId = this._mMetaData.InputCollection[0].ID;
                var inputObj = this._mMetaData.InputCollection[0];
                var virtualInput = inputObj.GetVirtualInput();

                // Every input column is first unlinked from its external column, so the grid rows
                // below become the only source of links.
                foreach (IDTSInputColumn100 inputColumn in this._mMetaData.InputCollection[0].InputColumnCollection)
                {
                    inputColumn.ExternalMetadataColumnID = 0;
                }
                // Each mapped row makes the chosen upstream column a read-only input and links it
                // to the row's external column; rows left at <ignore> (ID 0) add nothing.
                foreach (var mapping in (List<ExternalColumnMapping>)GridControl1.DataSource)
                {
                    if (mapping.InputColumnID > 0)
                    {
                        var virtualColumn = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(mapping.InputColumnID);
                        this._mDesignTimeComponent.SetUsageType(inputId, virtualInput, virtualColumn.LineageID, DTSUsageType.UT_READONLY).ExternalMetadataColumnID =
                            mapping.ExternalColumnID;
                    }
                }


                // The following is additional logic to our algoritm
                // which tries to prevent situations with orphaned external columns 
                var inputColumnsToBeSetAsIgnored = new List<int>();
                // IDs are gathered first and columns ignored in a second loop, because setting
                // UT_IGNORED removes the column from the collection being enumerated. Example: X
                // mapped to A and Y switched to <ignore> leave Y with ID 0 after the reset, so Y
                // is removed.
                foreach (IDTSInputColumn100 inputColumn in this._mMetaData.InputCollection[0].InputColumnCollection)
                {
                    if (inputColumn.ExternalMetadataColumnID == 0)
                    {
                        inputColumnsToBeSetAsIgnored.Add(inputColumn.LineageID);
                    }
                }
                foreach (var inputColumnId in inputColumnsToBeSetAsIgnored)
                {
                    this._mDesignTimeComponent.SetUsageType(inputId, virtualInput, inputColumnId, DTSUsageType.UT_IGNORED); 
                }
                //End of our algorithm

                this._mMetaData.InputCollection[0].ErrorRowDisposition = this.ErrorHandlingOption;

                // Setting DialogResult closes the modal dialog with OK; any exception above is
                // shown instead and the dialog stays open.
                this.DialogResult = System.Windows.Forms.DialogResult.OK;
            }
            catch (Exception ex)
            {
                MessageHandler.ShowErrorMessage(ex.Message, "Error");
            }
        }

        /// <summary>Grid view style event in order to flag the primary key</summary>
        /// <param name="sender">The sender</param>
        /// <param name="e">The event args</param>
        private void GridView1_RowStyle(object sender, RowStyleEventArgs e)
        {
            // Negative row handles belong to special rows that are not bound mappings, so only
            // data rows are coloured.
            GridView View = (GridView)sender;
            if (e.RowHandle >= 0)
            {
                ExternalColumnMapping category = (ExternalColumnMapping)View.GetRow(e.RowHandle);
                // Mapped rows are green; among unmapped rows, the entity's primary-key column is
                // blue and the rest white, so a mapped primary key is shown green.
                if (category.InputColumnID > 0)
                {
                    e.Appearance.BackColor = Color.LightGreen;
                }
                else
                {
                    e.Appearance.BackColor = Color.White;
                    if (category.ExternalColumnName == this._mPrimaryKeyColumn)
                    {
                        e.Appearance.BackColor = Color.LightBlue;
                    }
                }
            }
        }

        /// <summary>Event handler for changing the Action to be implemented by the destination</summary>
        /// <param name="sender">The sender</param>
        /// <param name="e">The event args</param>
        private void ActionLookupEdit_EditValueChanged(object sender, EventArgs e)
        {
            // Same guard as the entity handler: programmatic changes during load or dropdown
            // refill do nothing.
            if (this._isLoadingDropdown || this._isLoadingForm)
            {
                return;
            }

            // The new action is captured before any work so the finally can write it back to the
            // component.
            var destinationAction = (DynamicsDestination.DestinationActionTypeEnum)this.ActionLookupEdit.EditValue;
            try
            {                
                BaseForm.ShowLoading(string.Empty, "Refreshing Columns...");
                // Choosing Delete disables both checkboxes; any other action enables them again.
                if (destinationAction == DynamicsDestination.DestinationActionTypeEnum.Delete)
                {
                    this.DisableDataDuplicationRulesCheckbox.Enabled = false;
                    this.DisregardMissingIdentifierFieldsCheckbox.Enabled = false;
                }
                else
                {
                    this.DisableDataDuplicationRulesCheckbox.Enabled = true;
                    this.DisregardMissingIdentifierFieldsCheckbox.Enabled = true;
                }

                // The action is stored before reinitialization so the metadata is rebuilt with the
                // new action in place.
                this._mMetaData.CustomPropertyCollection["DestinationAction"].Value =
                                  (DynamicsDestination.DestinationActionTypeEnum)this.ActionLookupEdit.EditValue;
                // Without a selected entity there is no metadata to rebuild; the finally still
                // runs and stores the action.
                if (string.IsNullOrEmpty((string)ObjectComboBox.SelectedItem))
                {
                    return;
                }

                // Re-instantiate the component only if we are connected to the Dynamics Server.
                // This is because if the package is in offline mode not connecting means we do not need to reload metadata, etc.
                if (this.ConnectionComboBox.SelectedItem.ToString() != SelectConnectionManager) 
                {
                    // Same Acquire/Reinitialize/Release sequence as an entity change, followed by
                    // a fresh primary key and a rebuilt lookup and grid.
                    this._mDesignTimeComponent.AcquireConnections(null);
                    this._mDesignTimeComponent.ReinitializeMetaData();
                    this._mDesignTimeComponent.ReleaseConnections();


                    // A failed primary-key lookup is swallowed and leaves the previous key.
                    try
                    {
                        var conn = this.GetDynamicsConnection(); 
                        conn.Connect();
                        this._mPrimaryKeyColumn = conn.GetEntityPrimaryKey(ObjectComboBox.SelectedItem.ToString());
                    }
                    catch (Exception)
                    { }
                
                    // Reload the input columns combo box
                    InputColumnsLookupEdit.DataSource = null;
                    this.LoadInputColumnsComboBox();
                    this.SetupMappingsGrid();
                }
            }
            catch (Exception ex)
            {
                MessageHandler.ShowErrorMessage(ex.Message, "Error");
            }
            finally
            {
                BaseForm.HideLoading();
                // Writes the captured action again after the reinitialization, so the property
                // holds the chosen value however the steps above end.
                this._mMetaData.CustomPropertyCollection["DestinationAction"].Value = destinationAction;
            }
        }

        /// <summary>
        /// Refresh metadata button click event.
        /// </summary>
        /// <param name="sender">
        /// The sender.
        /// </param>
        /// <param name="e">
        /// The e.
        /// </param>
        private void RefreshMetadataButton_Click(object sender, EventArgs e)
        {
            var objectSelected = string.Empty;

            // Nothing is refreshed until an entity has been chosen.
            if (ObjectComboBox.SelectedItem == null || ObjectComboBox.SelectedItem.ToString() == string.Empty)
            {
                return;
            }

            DynamicsConnection conn;
            try
            {
                // A missing connection returns silently; a thrown error such as offline mode is
                // shown as information and stops the refresh.
                conn = this.GetDynamicsConnection();
                if (conn == null)
                {
                    return;
                }
            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(ex.Message, "Information");
                return;
            }
            
            try
            {
                BaseForm.ShowLoading(string.Empty, "Refreshing Metadata...");
                objectSelected = ObjectComboBox.SelectedItem.ToString();
                // The entity is written before reinitialization, in the same order as the entity
                // change handler.
                this._mMetaData.CustomPropertyCollection["DestinationEntity"].Value =
                    ObjectComboBox.SelectedItem.ToString();

                // Re-instantiate the component
                this._mDesignTimeComponent.AcquireConnections(null);
                this._mDesignTimeComponent.ReinitializeMetaData();
                this._mDesignTimeComponent.ReleaseConnections();
                
                // Reload the input columns combo box
                InputColumnsLookupEdit.DataSource = null;
                // The lookup and grid are rebuilt before the primary key is fetched, so the new
                // key applies when the rows next repaint.
                this.LoadInputColumnsComboBox();
                this.SetupMappingsGrid();
                try
                {
                    conn.Connect();
                    this._mPrimaryKeyColumn = conn.GetEntityPrimaryKey(ObjectComboBox.SelectedItem.ToString());
                }
                catch (Exception)
                { }
            }
            catch (Exception ex)
            {
                MessageHandler.ShowErrorMessage(ex.Message, "Error");
            }
            finally
            {
                // The captured entity name is written back whatever happened above.
                this._mMetaData.CustomPropertyCollection["DestinationEntity"].Value = objectSelected;
                BaseForm.HideLoading();
            }
        }

        /// <summary>Input Column column edit lookup click</summary>
        /// <param name="sender">The sender</param>
        /// <param name="e">The event args</param>
        private void InputColumnsLookupEdit_Enter(object sender, EventArgs e)
        {
            try
            {
                // The sender is the in-place editor the grid creates from the
                // InputColumnsLookupEdit repository item, so only this cell's editor gets the
                // filtered list.
                var comboBox = (LookUpEdit)sender;
                ListItem itemSelected = null;

                // The cell's current column is kept aside so it remains selectable and displayable
                // after filtering; <ignore> and empty text need no entry.
                if (!string.IsNullOrEmpty(comboBox.Text) && comboBox.Text != "<ignore>")
                {
                    itemSelected = new ListItem(comboBox.Text, comboBox.Properties.GetKeyValueByDisplayText(comboBox.Text));
                }
           
                var mappings = (List<ExternalColumnMapping>)GridControl1.DataSource;
                // Works on a copy so the cached list of all columns is not modified.
                var dataSource = this._listOfAvailableColumns.ToList();
                // Removes each column already mapped in any row. Example: columns A, B, C with
                // rows mapped to A and B; entering the B row removes A and B, then adds B back,
                // giving <ignore>, B, C.
                foreach (var mapping in mappings)
                {
                    if (mapping.InputColumnID > 0)
                    {
                        var mappedItem = dataSource.FirstOrDefault(item => (int)item.Value == mapping.InputColumnID);
                        if (mappedItem != null)
                        {
                            dataSource.Remove(mappedItem);
                        }
                    }
                }

                if (itemSelected != null)
                {
                    dataSource.Add(itemSelected);
                }

                // Any error while filtering is swallowed and the editor keeps its previous list.
                this.ReloadInputColumnsComboBox(comboBox, dataSource);
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Loads the destination columns combo box with the passed data source.
        /// </summary>
        /// <param name="currentEditor">The current editor we are working on</param>
        /// <param name="columns">The list of columns to display</param>
        protected void ReloadInputColumnsComboBox(LookUpEdit currentEditor, List<ListItem> columns)
        {
            // The data source is detached before the columns are rebuilt, then the new list is
            // attached last.
            currentEditor.Properties.DataSource = null;
            currentEditor.Properties.Columns.Clear();

            // Sorts and modifies the list it is given in place, so callers pass a copy, as
            // InputColumnsLookupEdit_Enter does.
            columns.Sort((x, y) => string.Compare(x.Text, y.Text));
            // Add the ignore item to the list.
            columns.Insert(0, new ListItem { Value = 0, Text = "<ignore>" });

            // Same layout as LoadInputColumnsComboBox: hidden Value column with the lineage ID,
            // visible Text column, and <ignore> with value 0 first.
            var repBox = currentEditor.Properties;
            repBox.Columns.Add(new LookUpColumnInfo("Value"));
            repBox.Columns[0].Visible = false;
            repBox.Columns.Add(new LookUpColumnInfo("Text"));
            repBox.Columns[1].Caption = "Input Columns";

            repBox.DisplayMember = "Text";
            repBox.ValueMember = "Value";

            repBox.DataSource = columns;
        }

        private void ActionLookupEdit_EditValueChanging(object sender, ChangingEventArgs e)
        {
            // Runs before the action changes; programmatic changes during load or refill are let
            // through.
            if (this._isLoadingDropdown || this._isLoadingForm)
            {
                return;
            }

            try
            {
                // Only checks that a connection can be reached; the result is discarded. Offline
                // mode makes GetDynamicsConnection throw.
                GetDynamicsConnection();
            }            
            catch (Exception ex)
            {
                // The offline text comes from the exception thrown in GetDynamicsConnection; any
                // other error is shown with its own message.
                if (ex.Message.Contains("offline"))
                {
                    MessageHandler.ShowMessage("The package is in offline mode. When changing the action, the component needs to connect to the Dynamics Server to retrieve metadata. To switch actions please uncheck 'Work Offline'.", "Information");
                }
                else
                {
                    MessageHandler.ShowMessage(ex.Message, "Information");
                }
                // Cancelling keeps the previous action, so no metadata reload is attempted without
                // a reachable server.
                e.Cancel = true;
                return;
            }     
        }
        #endregion
    }
}
