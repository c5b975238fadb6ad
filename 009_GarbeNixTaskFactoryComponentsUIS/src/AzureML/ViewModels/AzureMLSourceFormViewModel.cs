/*
 * Backs the Azure ML source editor dialog. On construction it reads the component's custom
 * properties, its runtime connection, the error row disposition and the columns of output 0 into
 * bindable state, and Save writes them all back. Each external metadata column becomes one
 * SourceOutputExternalColumn row, marked as included when an output column links to it.
 * RefreshMetadata pushes the URL and connection into the component and has the design-time
 * instance rebuild its metadata before the rows are rebuilt. Both Save and Close end by raising
 * RequestClose, which the view handles.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows.Input;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using GarbeNix.TaskFactory.Components.UI.TFClasses;

namespace GarbeNix.TaskFactory.Components.UI.Sources.AzureML.ViewModels
{
    /// <summary>
    /// BuildConnectionManagersCollection, SaveConnectionManager, GetListOfItemsFromEnum and
    /// CreateNewConnectionManager are not declared here, so they come from TfViewModelBase.
    /// </summary>
    public class AzureMLSourceFormViewModel : TfViewModelBase
    {

        #region Fields

        readonly IDTSComponentMetaData100 _metaData;
        readonly ITfDialogService _dialogService;
        readonly IServiceProvider _serviceProvider;
        /// <summary>
        /// Design-time instance of the component, created by Instantiate in the constructor;
        /// RefreshMetadata uses it to run the component's own metadata rebuild.
        /// </summary>
        readonly CManagedComponentWrapper _designTimeComponent;

        /// <summary>
        /// Raised by Close and at the end of a successful Save; the form subscribes its Close
        /// method to it.
        /// </summary>
        public event EventHandler RequestClose;
        RelayCommand _closeCommand;

        ObservableCollection<ConnectionManagerWrapper> _internalConnections;
        ConnectionManagerWrapper _selectedConnectionManager;
        /// <summary>
        /// Reentrancy guard while a new connection manager is being created; the
        /// SelectedConnectionManager setter ignores assignments while it is set.
        /// </summary>
        bool _isCreatingConnection;

        /// <summary>
        /// One row per external metadata column of output 0, rebuilt by
        /// CreateColumnMappingsFromMetadata.
        /// </summary>
        ObservableCollection<SourceOutputExternalColumn> _sourceOutputColumns;
        List<ListItem> _errorHandlingTypes;
        /// <summary>
        /// The constructor overwrites this default with the disposition stored on output 0.
        /// </summary>
        DTSRowDisposition _errorHandlingDisposition = DTSRowDisposition.RD_IgnoreFailure;

        string _storageContainer = string.Empty;
        string _fileName = string.Empty;
        string _metadataUrl = string.Empty;
        bool _skipFirstRow;

        #endregion

        #region Public Properties

        ///<summary>
        /// Gets or Sets a value indicating if the first row should be skipped when outputing the data
        ///</summary>
        public bool SkipFirstRow
        {
            get { return _skipFirstRow; }
            set
            {
                _skipFirstRow = value;
                RaisePropertyChanged(() => SkipFirstRow);
            }
        }

        /// <summary>
        /// Returns a boolean value indicating if any output columns are selected
        /// </summary>
        public bool AreAnyOutputColumnsSelected
        {
            get
            {
                // Computed from the current rows on every read; this class raises its change
                // notification only from CheckUnCheckAll.
                return _sourceOutputColumns.Any(x => x.IncludeInOutput);
            }
        }

        /// <summary>
        /// Get the available error handling types
        /// </summary>
        public List<ListItem> ErrorHandlingTypes
        {
            get
            {
                // Builds the list from the DTSRowDisposition values once, then returns the cached
                // list on later reads.
                if (_errorHandlingTypes != null)
                {
                    return _errorHandlingTypes;
                }
                _errorHandlingTypes = GetListOfItemsFromEnum(typeof(DTSRowDisposition));
                return _errorHandlingTypes;
            }
        }

        /// <summary>
        /// Gets or Sets the currently selected error handling type
        /// </summary>
        public DTSRowDisposition ErrorHandlingType
        {
            get { return _errorHandlingDisposition; }
            set
            {
                // No change notification is raised here; the value reaches the component only when
                // Save writes it to output 0.
                _errorHandlingDisposition = value;
            }
        }


        ///<summary>
        /// Gets or Sets the collection of source output columns
        ///</summary>
        public ObservableCollection<GarbeNix.TaskFactory.Components.UI.Sources.AzureML.ViewModels.SourceOutputExternalColumn> SourceOutputColumns
        {
            get { return _sourceOutputColumns; }
            set
            {
                // Replacing the whole collection, as RefreshMetadata does, raises the notification
                // so the bound column grid picks up the new rows.
                _sourceOutputColumns = value;
                RaisePropertyChanged(() => SourceOutputColumns);
            }
        }

        ///<summary>
        /// Gets or Sets the name of the current storage container
        ///</summary>
        public string StorageContainer
        {
            get { return _storageContainer; }
            set
            {
                _storageContainer = value;
                RaisePropertyChanged(() => StorageContainer);
            }
        }

        ///<summary>
        /// Gets or Sets the name of the blob file
        ///</summary>
        public string FileName
        {
            get { return _fileName; }
            set
            {
                _fileName = value;
                RaisePropertyChanged(() => FileName);
            }
        }

        ///<summary>
        /// Gets or Sets the url of the metadata web service
        ///</summary>
        public string MetadataUrl
        {
            get { return _metadataUrl; }
            set
            {
                _metadataUrl = value;
                RaisePropertyChanged(() => MetadataUrl);
            }
        }

        ///<summary>
        /// Gets or Sets the currently selected connection manager
        ///</summary>
        public ConnectionManagerWrapper SelectedConnectionManager
        {
            get { return _selectedConnectionManager; }
            set
            {
                // Any assignment that arrives while a connection is being created is dropped,
                // including one pushed back by a binding reacting to the list change.
                if (_isCreatingConnection)
                {
                    return;
                }

                // The entry whose name equals CreateNewConnectionManager is a sentinel for
                // creating a connection, not a real connection. It triggers creation, and the
                // result is the new wrapper or the placeholder entry.
                if (value.Name == CreateNewConnectionManager)
                {
                    _isCreatingConnection = true;
                    _selectedConnectionManager = CreateConnectionManager();
                    _isCreatingConnection = false;
                }
                else
                {
                    _selectedConnectionManager = value;
                    
                }
                // Each accepted selection is written to the component's AZURESTORAGECONNECTION
                // runtime connection at once, not deferred until Save.
                SaveConnectionManager(_selectedConnectionManager.Connection,"AZURESTORAGECONNECTION",_metaData);
                RaisePropertyChanged(() => SelectedConnectionManager);
                
            }
        }


        ///<summary>
        /// Gets or Sets the list of connection managers available for this task
        ///</summary>
        public ObservableCollection<ConnectionManagerWrapper> ConnectionManagersList
        {
            get { return _internalConnections; }
            set
            {
                _internalConnections = value;
                RaisePropertyChanged(() => ConnectionManagersList);
            }
        }

        #endregion

        #region Relay Command Properties
        ///<summary>
        /// Gets and sets the refresh metadata command
        ///</summary>
        public RelayCommand RefreshMetadataCommand { get; private set; }


        ///<summary>
        /// Gets or Sets the command for viewing the api documentation
        ///</summary>
        public RelayCommand<String> ViewApiDocumentCommand { get; private set; }

        ///<summary>
        /// Gets or Sets the save command
        ///</summary>
        public RelayCommand SaveCommand { get; private set; }
        #endregion

        #region Constructors
        ///<summary>
        /// Creates an instance of the AzureMLSourceFormViewModel class
        ///</summary>
        ///<exception cref="ArgumentNullException"></exception>
        public AzureMLSourceFormViewModel(IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider,
                                          ITfDialogService dialogService, IEnumerable<ConnectionManagerWrapper> connections)
        {
            // All four arguments are required; each null argument throws with its parameter name.
            if (metaData == null)
            {
                throw new ArgumentNullException("metaData");
            }

            if (serviceProvider == null)
            {
                throw new ArgumentNullException("serviceProvider");
            }

            if (dialogService == null)
            {
                throw new ArgumentNullException("dialogService");
            }
            if (connections == null)
            {
                throw new ArgumentNullException("connections");
            }

            _metaData = metaData;
            _dialogService = dialogService;
            _serviceProvider = serviceProvider;
            // The type name AzureStorageConnectionTF is passed in so the list is built for this
            // source's connection type.
            _internalConnections = BuildConnectionManagersCollection(connections, "AzureStorageConnectionTF");
            SaveCommand = new RelayCommand(Save);

            RefreshMetadataCommand = new RelayCommand(RefreshMetadata);
            _designTimeComponent = metaData.Instantiate();
            // Assumes the component already has at least one output; index 0 is the only output
            // this editor reads or writes.
            _errorHandlingDisposition = _metaData.OutputCollection[0].ErrorRowDisposition;

            // Must run after _internalConnections is built, because it resolves the saved
            // connection ID against that list.
            LoadProperties();

            _sourceOutputColumns = new ObservableCollection<SourceOutputExternalColumn>(CreateColumnMappingsFromMetadata(_metaData));
        }

        /// <summary>
        /// Pairs each external column with the output column whose ExternalMetadataColumnID matches
        /// its ID. For example, external columns with IDs 5 and 6 and one output column linked to 5
        /// give two rows: ID 5 included, with that output column's name and lineage ID, and ID 6
        /// excluded, with lineage ID left at its default.
        /// </summary>
        private List<SourceOutputExternalColumn> CreateColumnMappingsFromMetadata(IDTSComponentMetaData100 metaData)
        {
            var collection = new List<SourceOutputExternalColumn>();
            
            try
            {
                IDTSOutput100 output = metaData.OutputCollection[0];
                foreach (IDTSExternalMetadataColumn100 column in output.ExternalMetadataColumnCollection)
                {
                    var outputColumn =
                        output.OutputColumnCollection.OfType
                            <IDTSOutputColumn100>().FirstOrDefault(x=>x.ExternalMetadataColumnID == column.ID);
                    var sourceOutputExternalColumn = new SourceOutputExternalColumn
                        {
                            ExternalColumnId = column.ID,
                            ExternalColumnName = column.Name
                        };
                    if (outputColumn != null)
                    {
                        sourceOutputExternalColumn.IncludeInOutput = true;
                        sourceOutputExternalColumn.OutputColumnName = outputColumn.Name;
                        sourceOutputExternalColumn.OutputColumnLineageId = outputColumn.LineageID;
                    }
                    collection.Add(sourceOutputExternalColumn);
                }
            }
            catch(Exception ex)
            {
                // On failure the message is shown and the rows built so far are still returned.
                _dialogService.ShowMessage(ex.Message, "An error occurred while creating the column metadata.");
            }
            return collection;
        }

        private void LoadProperties()
        {
            // Writes the backing fields directly, so no change notifications fire and the
            // connection setter's save does not run during construction.
            _storageContainer = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Container Name", string.Empty);
            _fileName = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Blob File Name", string.Empty);
            _metadataUrl = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Metadata Url", string.Empty);
            // The default false is passed in and the result is converted, so a missing property
            // gives false.
            _skipFirstRow = Convert.ToBoolean(MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Skip First Row",false));

            var runtimeConnection = _metaData.RuntimeConnectionCollection["AZURESTORAGECONNECTION"];
            // With no runtime connection or no ID, the selection stays null.
            string conMgrId = runtimeConnection == null ? string.Empty : runtimeConnection.ConnectionManagerID;
            if (!string.IsNullOrEmpty(conMgrId))
            {
                // An ID not present in the list also leaves the selection null.
                _selectedConnectionManager = _internalConnections.FirstOrDefault(x => x.ID == conMgrId);
            }
        }
        #endregion

        #region CheckUncheckCommand
        /// <summary>
        /// Called from the column header click in the view to toggle every row together.
        /// </summary>
        public void CheckUnCheckAll()
        {
            bool anyChecked = _sourceOutputColumns.Any(x => x.IncludeInOutput);
            bool allChecked = _sourceOutputColumns.All(x => x.IncludeInOutput);

            // Unchecks all only when every row is already checked; otherwise checks all. For
            // example, with three rows and one checked, any is true and all is false, so check is
            // true and all three become checked. With no rows nothing changes.
            bool check = !(anyChecked && allChecked);

            foreach (var outputColumn in _sourceOutputColumns)
            {
                outputColumn.IncludeInOutput = check;
            }

            RaisePropertyChanged(() => AreAnyOutputColumnsSelected);
        }
        #endregion

        #region CloseCommand

        ///<summary>
        /// Gets or Sets the close command
        ///</summary>
        public ICommand CloseCommand
        {
            get
            {
                // Created on first access and reused afterward; CanClose always allows it.
                return _closeCommand ?? (_closeCommand = new RelayCommand(Close, CanClose));
            }
        }


        ///<summary>
        /// Closes the dialog
        ///</summary>
        public virtual void Close()
        {
            // Without a subscriber nothing happens.
            if (RequestClose != null)
            {
                RequestClose(this, EventArgs.Empty);
            }
        }


        ///<summary>
        /// Determines if the form can be closed
        ///</summary>
        public virtual bool CanClose()
        {
            return true;
        }
        #endregion

        #region Methods

        /// <summary>
        /// Method for creating a new connection manager of our type
        /// </summary>
        /// <returns></returns>
        ConnectionManagerWrapper CreateConnectionManager()
        {
            // The flag is set here as well as in the setter, so the guard also holds when this
            // method is called outside the setter; finally always clears it.
            try
            {
                _isCreatingConnection = true;
                //Get the service and call create new function.
                var service = _serviceProvider.GetService(typeof(IDtsConnectionService)) as IDtsConnectionService;
                if (service != null)
                {
                    // Asks the designer's connection service to create a connection of the Azure
                    // storage type; only the first connection it returns is used.
                    var connections = service.CreateConnection("AzureStorageConnectionTF");
                    if (connections != null && connections.Count > 0)
                    {
                        var connectionManager = connections[0] as ConnectionManager;
                        _internalConnections.Add(new ConnectionManagerWrapper(connectionManager));
                        RaisePropertyChanged(() => ConnectionManagersList);

                        // The new connection is bound to the component's runtime connection
                        // immediately.
                        SaveConnectionManager(connectionManager, "AZURESTORAGECONNECTION", _metaData);

                        // Returns the wrapper that was just added, matched by connection ID.
                        return _internalConnections.FirstOrDefault(x => x.ID == connectionManager.ID);
                    }
                    // When no connection was created, for example because the user cancelled, the
                    // placeholder entry is returned so the selection does not stay on the create
                    // sentinel.
                    return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
                }
            }
            catch (Exception)
            {
                //Do Nothing
            }
            finally
            {
                _isCreatingConnection = false;
            }

            // Also reached when the service is unavailable or an exception was swallowed.
            return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
        }

        private void RefreshMetadata()
        {
            // Both the URL and a connection are required before the component is asked to rebuild
            // its metadata.
            if (string.IsNullOrEmpty(MetadataUrl))
            {
                _dialogService.ShowMessage("You must enter the web service metadata url.","Enter metadata url.");
                return;
            }
            if (SelectedConnectionManager == null)
            {
                _dialogService.ShowMessage("Select a connection manager.", "Select a connection manager.");
                return;
            }
            // The URL and connection are written to the component now, before Save, so
            // ReinitializeMetaData reads the values currently entered.
            _metaData.CustomPropertyCollection["Metadata Url"].Value = MetadataUrl;
            SaveConnectionManager(SelectedConnectionManager.Connection, "AZURESTORAGECONNECTION", _metaData);
            try
            {
                // The component's connections are acquired only around the rebuild and released in
                // finally, even when the rebuild fails.
                _designTimeComponent.AcquireConnections(null);
                _designTimeComponent.ReinitializeMetaData();
            }
            catch (Exception ex)
            {
                // On failure the existing rows are kept unchanged.
                _dialogService.ShowErrorMessage(ex.Message, "Error Occurred");
                return;
            }
            finally
            {
                _designTimeComponent.ReleaseConnections();
            }
            var cols = CreateColumnMappingsFromMetadata(_metaData);
            // Assigning through the property raises the change notification for the grid.
            SourceOutputColumns = new ObservableCollection<SourceOutputExternalColumn>(cols);
        }

        ///<summary>
        /// Validates the form for the required inputs
        ///</summary>
        ///<returns>Returns an empty string of no errors occurred, otherwise a message to let the user know</returns>
        private string Validate()
        {
            // Collects every problem instead of stopping at the first, each message ending in a
            // newline. For example, an empty container and an empty file name give "Enter a
            // storage container.\nEnter a file name.\n". An empty result means the input is valid.
            string returnString = string.Empty;

            // The placeholder entry counts as no selection.
            if (SelectedConnectionManager == null || SelectedConnectionManager.Name == "<Select Connection Manager>")
            {
                returnString += "Select a connection manager.\n";
            }

            if (string.IsNullOrEmpty(StorageContainer))
            {
                returnString += "Enter a storage container.\n";
            }

            if (string.IsNullOrEmpty(FileName))
            {
                returnString += "Enter a file name.\n";
            }

            if (!_sourceOutputColumns.Any(x => x.IncludeInOutput))
            {
                returnString += "You must choose at least one column to output.\n";
            }

            return returnString;
        }

        /// <summary>
        /// Saves the changes made to the component
        /// </summary>
        void Save()
        {
            try
            {
                // Nothing is written to the component unless validation passes.
                var errors = Validate();
                if (!string.IsNullOrEmpty(errors))
                {
                    _dialogService.ShowMessage(errors, "Validation Failed");
                    return;
                }

                //remove properties from output collection
                IDTSOutput100 output = _metaData.OutputCollection[0];

                foreach (IDTSOutputColumn100 outputColumn in output.OutputColumnCollection)
                {
                    // Unlinks every existing output column first; the loop below relinks only the
                    // columns that are included.
                    outputColumn.ExternalMetadataColumnID = 0;
                }

                foreach (SourceOutputExternalColumn outputColumn in _sourceOutputColumns)
                {
                    if (outputColumn.IncludeInOutput)
                    {
                        // The row's external column ID is resolved against output 0's external
                        // columns.
                        IDTSExternalMetadataColumn100 metaDataCol = output.ExternalMetadataColumnCollection.GetObjectByID(outputColumn.ExternalColumnId);
                        IDTSOutputColumn100 col = null;
                        try
                        {
                            // Rows with no matching output column, such as newly checked ones
                            // whose lineage ID was never set, fail this lookup and fall to the
                            // catch.
                            col = output.OutputColumnCollection.GetOutputColumnByLineageID(outputColumn.OutputColumnLineageId);
                        }
                        catch
                        {
                            // Creates the output column with the external column's name and data
                            // type properties.
                            col = output.OutputColumnCollection.New();
                            col.Name = metaDataCol.Name;
                            col.SetDataTypeProperties(metaDataCol.DataType, metaDataCol.Length, metaDataCol.Precision, metaDataCol.Scale, metaDataCol.CodePage);
                        }

                        // Relinks the column to its external column, replacing the 0 set above.
                        col.ExternalMetadataColumnID = outputColumn.ExternalColumnId;
                        // Copies the external column's Column Position property onto the output
                        // column.
                        var pos = Convert.ToInt32(metaDataCol.CustomPropertyCollection["Column Position"].Value);
                        MetadataHelpers.CreateCustomPropertyInCollection(col.CustomPropertyCollection, "Column Position", "Column position in the file", pos);

                    }
                    else
                    {
                        try
                        {
                            // Unchecked rows lose their output column; a failed lookup means there
                            // is nothing to remove.
                            IDTSOutputColumn100 col = output.OutputColumnCollection.GetOutputColumnByLineageID(outputColumn.OutputColumnLineageId);
                            if (col != null)
                            {
                                output.OutputColumnCollection.RemoveObjectByID(col.ID);
                            }
                        }
                        catch
                        {
                            /*do nothing*/
                        }

                    }
                }

                //save storage container
                _metaData.CustomPropertyCollection["Container Name"].Value = StorageContainer;

                //save file name
                _metaData.CustomPropertyCollection["Blob File Name"].Value = FileName;

                //save metadata url
                _metaData.CustomPropertyCollection["Metadata Url"].Value = MetadataUrl;

                //save skip first row
                _metaData.CustomPropertyCollection["Skip First Row"].Value = SkipFirstRow;

                //save error handling type
                _metaData.OutputCollection[0].ErrorRowDisposition = _errorHandlingDisposition;

                // The connection is saved again so the final selection is stored even if it was
                // never changed in this session.
                SaveConnectionManager(SelectedConnectionManager.Connection, "AZURESTORAGECONNECTION", _metaData);
                // Closes the dialog only after every write above has succeeded.
                RequestClose(this, EventArgs.Empty);
            }

            catch (Exception ex)
            {
                // Any failure during saving is shown and the dialog stays open. Writes made before
                // the failure remain on the component.
                _dialogService.ShowErrorMessage(ex.Message, "Error Occurred");

            }

        }
        #endregion
    }
}
