/*
 * Runs a design-time editing form for a data-flow source component that reads a blob file whose
 * columns come from a metadata URL. The constructor copies the component metadata into fields:
 * custom properties, the error row disposition and the selected runtime connection. It also builds
 * one list entry per external column, showing whether that column maps to an output column. The
 * form edits these copies; Save validates them, rebuilds the output columns from the list, writes
 * the properties back and raises RequestClose. Connection choices and metadata refreshes are
 * written to the metadata at once rather than waiting for Save.
 */
using System;
using System.Linq;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Input;
using GalaSoft.MvvmLight.Command;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace GarbeNix.TaskFactory.Components.UI.Sources.AzureML.ViewModels
{
    public class AzureMLSourceFormViewModel : TfViewModelBase
    {
        /// <summary>
        /// Component metadata that the form reads at load and writes to directly on Save,
        /// RefreshMetadata and connection selection.
        /// </summary>
        private readonly IDTSComponentMetaData100 _metaData;
        private readonly ITfDialogService _dialogService;
        private readonly IServiceProvider _serviceProvider;
        /// <summary>
        /// Design-time instance created from the metadata; only RefreshMetadata uses it, to acquire
        /// connections and reinitialize the metadata.
        /// </summary>
        private readonly CManagedComponentWrapper _designTimeComponent;


        private RelayCommand _closeCommand;
        private ObservableCollection<ConnectionManagerWrapper> _internalConnections;
        private ConnectionManagerWrapper _selectedConnectionManager;
        /// <summary>
        /// Re-entrancy guard: while it is true, the SelectedConnectionManager setter ignores every
        /// assignment, so a selection made during connection creation does not start another one.
        /// </summary>
        private bool _isCreatingConnection;

        /// <summary>
        /// One entry per external metadata column of the first output, holding whether it is
        /// included and which output column (name and lineage ID) it maps to.
        /// </summary>
        private ObservableCollection<SourceOutputExternalColumn> _sourceOutputColumns;

        /// <summary>
        /// This default is overwritten in the constructor with the first output's stored
        /// disposition.
        /// </summary>
        private DTSRowDisposition _errorHandlingDisposition = DTSRowDisposition.RD_FailComponent;
        /// <summary>
        /// Built on first read of ErrorHandlingTypes and cached afterwards.
        /// </summary>
        private List<ListItem> _errorHandlingTypes;

        private bool _skipFirstRow = false;
        private string _storageContainer = string.Empty;
        private string _fileName = string.Empty;
        private string _metadataUrl = string.Empty;

        /// <summary>
        /// Constructor
        /// </summary>
        public AzureMLSourceFormViewModel(IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider, ITfDialogService dialogService,
            IEnumerable<ConnectionManagerWrapper> connections)
        {
            //Check that all parameters are set, otherwise throw exception.
            if (metaData == null) { throw new ArgumentNullException("metaData"); }
            // All four arguments are required; each null one throws before any state is set.
            if (serviceProvider == null) { throw new ArgumentNullException("serviceProvider"); }
            if (dialogService == null) { throw new ArgumentNullException("dialogService"); }
            if (connections == null) { throw new ArgumentNullException("connections"); }

            //set local properties
            _metaData = metaData;
            _dialogService = dialogService;
            _serviceProvider = serviceProvider;

            //Get the connection managers.
            _internalConnections = BuildConnectionManagersCollection(connections, "AzureStorageConnectionTF");

            //Create commands
            SaveCommand = new RelayCommand(Save);
            // Commands are created before any metadata is read, so the bindings exist even if
            // loading shows an error.
            RefreshMetadataCommand = new RelayCommand(RefreshMetadata);

            //Instantiate the component
            _designTimeComponent = metaData.Instantiate();

            //Set the internal properties to the metadata values.
            _errorHandlingDisposition = _metaData.OutputCollection[0].ErrorRowDisposition;

            //Load other properties
            LoadProperties();

            //Layout the available columns.
            _sourceOutputColumns = new ObservableCollection<SourceOutputExternalColumn>(CreateColumnMappingsFromMetadata(metaData));
        }

        /// <summary>
        /// Generates a list of column mappings between a source column and the external metadata column based upon
        /// the values already in the metadata.  This is called at the beginning of the UI load after LoadProperties
        /// is called and also when refreshing the metadata after a url change.
        /// </summary>
        private List<SourceOutputExternalColumn> CreateColumnMappingsFromMetadata(IDTSComponentMetaData100 metaData)
        {
            // Returned even when reading fails, so callers always get a list, possibly empty or
            // partial.
            var columns = new List<SourceOutputExternalColumn>();
            try
            {
                var output = metaData.OutputCollection[0];
                // Each external column yields exactly one entry, whether or not an output column
                // uses it.
                foreach (IDTSExternalMetadataColumn100 column in output.ExternalMetadataColumnCollection)
                {
                    // An output column counts as mapped when its ExternalMetadataColumnID equals
                    // the external column's ID; for example, external columns with IDs 5 and 6 and
                    // one output column pointing at 5 give entry 5 included with that column's
                    // name and lineage ID, and entry 6 excluded.
                    var outputColumn = output.OutputColumnCollection.OfType<IDTSOutputColumn100>().FirstOrDefault(x => x.ExternalMetadataColumnID == column.ID);

                    var newColumn = new SourceOutputExternalColumn { ExternalColumnId = column.ID, ExternalColumnName = column.Name };
                    if (outputColumn != null)
                    {
                        // Unmatched entries stay excluded and keep the default lineage ID, which
                        // Save later uses to decide whether to create a new output column.
                        newColumn.IncludeInOutput = true;
                        newColumn.OutputColumnName = outputColumn.Name;
                        newColumn.OutputColumnLineageId = outputColumn.LineageID;
                    }

                    columns.Add(newColumn);
                }
            }
            catch (Exception ex)
            {
                // Entries added before the exception remain in the returned list; the error is
                // only shown, not rethrown.
                _dialogService.ShowMessage(ex.Message, "An error occurred while creating the column metadata.");
            }
            return columns;
        }

        /// <summary>
        /// Load the internal properties from the metadata values.  These are set in the constructor before CreateColumnMappingsFromMetadata is called.
        /// </summary>
        private void LoadProperties()
        {
            // The three text properties and the skip flag are read from the component's custom
            // properties; the form only edits these copies until Save.
            _storageContainer = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Container Name", string.Empty);
            _fileName = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Blob File Name", string.Empty);
            _metadataUrl = MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Metadata Url", string.Empty);
            // The stored value is turned into a bool with Convert.ToBoolean.
            _skipFirstRow = Convert.ToBoolean(MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection, "Skip First Row", false));

            //Set the selected connection manager
            var azureStorageConnection = _metaData.RuntimeConnectionCollection["AZURESTORAGECONNECTION"];
            // A missing runtime connection yields an empty ID, which leaves no connection
            // selected.
            var connectionManagerId = azureStorageConnection == null ? string.Empty : azureStorageConnection.ConnectionManagerID;
            if (!string.IsNullOrEmpty(connectionManagerId))
            {
                // If the stored ID matches no listed connection, the selection is null, and
                // Validate then asks the user to pick one.
                _selectedConnectionManager = _internalConnections.FirstOrDefault(x => x.ID == connectionManagerId);
            }
        }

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
        /// Computed on each read; change notification for it is raised only by CheckUnCheckAll, not
        /// when a single column is toggled.
        /// </summary>
        public bool AreAnyOutputColumnsSelected
        {
            get { return _sourceOutputColumns.Any(x => x.IncludeInOutput); }
        }

        /// <summary>
        /// Get a list of ListItems with the error handling types.
        /// </summary>
        public List<ListItem> ErrorHandlingTypes
        {
            get
            {
                // The enum is turned into list items once; later reads return the same list.
                if (_errorHandlingTypes != null) { return _errorHandlingTypes; }

                _errorHandlingTypes = GetListOfItemsFromEnum(typeof(DTSRowDisposition), null);
                return _errorHandlingTypes;
            }
        }

        /// <summary>
        /// No change notification is raised here; the value only reaches the metadata on Save.
        /// </summary>
        public DTSRowDisposition ErrorHandlingType
        {
            get { return _errorHandlingDisposition; }
            set { _errorHandlingDisposition = value; }
        }

        public ObservableCollection<SourceOutputExternalColumn> SourceOutputColumns
        {
            get { return _sourceOutputColumns; }
            set
            {
                _sourceOutputColumns = value;
                RaisePropertyChanged(() => SourceOutputColumns);
            }
        }

        public string StorageContainer
        {
            get { return _storageContainer; }
            set
            {
                _storageContainer = value;
                RaisePropertyChanged(() => StorageContainer);
            }
        }

        public string FileName
        {
            get { return _fileName; }
            set
            {
                _fileName = value;
                RaisePropertyChanged(() => FileName);
            }
        }

        public string MetadataUrl
        {
            get { return _metadataUrl; }
            set
            {
                _metadataUrl = value;
                RaisePropertyChanged(() => MetadataUrl);
            }
        }

        public ConnectionManagerWrapper SelectedConnectionManager
        {
            get { return _selectedConnectionManager; }
            set
            {
                // Ignores every assignment while a new connection is being created, including the
                // one the creation itself may cause.
                if (_isCreatingConnection)
                {
                    return;
                }

                // Choosing the entry named CreateNewConnectionManager does not select that entry;
                // the wrapper returned by CreateConnectionManager, either the new connection or
                // the placeholder, is selected instead.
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

                //Save the connection here.
                SaveConnectionManager(_selectedConnectionManager.Connection, "AZURESTORAGECONNECTION", _metaData);

                RaisePropertyChanged(() => SelectedConnectionManager);
            }
        }

        public ObservableCollection<ConnectionManagerWrapper> ConnectionManagersList
        {
            get { return _internalConnections; }
            set
            {
                _internalConnections = value;
                RaisePropertyChanged(() => ConnectionManagersList);
            }
        }

        private ConnectionManagerWrapper CreateConnectionManager()
        {
            try
            {
                _isCreatingConnection = true;
                // The connection service comes from the designer's service provider; if it is
                // unavailable the placeholder entry is returned.
                var srv = _serviceProvider.GetService(typeof(IDtsConnectionService)) as IDtsConnectionService;

                if (srv != null)
                {
                    // The service returns a list of created connections; an empty or null list
                    // (nothing created) also falls back to the placeholder entry.
                    var l = srv.CreateConnection("AzureStorageConnectionTF");
                    if (l != null && l.Count > 0)
                    {
                        var connection = l[0] as Microsoft.SqlServer.Dts.Runtime.ConnectionManager;
                        // Only the first created connection is used; it is wrapped and added to
                        // the shared list before being selected.
                        _internalConnections.Add(new ConnectionManagerWrapper(connection));

                        RaisePropertyChanged(() => ConnectionManagersList);

                        //Save the connection here.
                        SaveConnectionManager(connection, "AZURESTORAGECONNECTION", _metaData);

                        //Get the wrapper here.
                        return _internalConnections.FirstOrDefault(x => x.ID == connection.ID);
                    }
                    // The placeholder entry is looked up by its display name; if the list has no
                    // such entry, null is returned.
                    return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                // The guard is cleared on every path, including when an exception was swallowed
                // above.
                _isCreatingConnection = false;
            }
            return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
        }

        public RelayCommand RefreshMetadataCommand { get; private set; }

        private void RefreshMetadata()
        {
            // The URL and the connection are written into the metadata before reinitializing. The
            // form's values are otherwise only stored on Save. A connection must already be
            // selected, otherwise a message is shown and nothing is refreshed.
            if (string.IsNullOrEmpty(MetadataUrl))
            {
                _dialogService.ShowMessage("You must enter the web service metadata url.", "Enter metadata url.");
                return;
            }
            if (SelectedConnectionManager == null)
            {
                _dialogService.ShowMessage("Select a connection manager.", "Select connection manager.");
                return;
            }

            //Save the new metadata url.
            _metaData.CustomPropertyCollection["Metadata Url"].Value = MetadataUrl;
            SaveConnectionManager(SelectedConnectionManager.Connection, "AZURESTORAGECONNECTION", _metaData);

            //Reinitialize the metadata for the component
            // Connections are acquired before the metadata is rebuilt and released afterwards.
            try
            {
                // ReleaseConnections in the finally block runs whether reinitialization succeeds
                // or fails.
                _designTimeComponent.AcquireConnections(null);
                _designTimeComponent.ReinitializeMetaData();
            }
            catch (Exception ex)
            {
                _dialogService.ShowErrorMessage(ex.Message, "Error Occurred");
                // On failure the column list is left as it was and no mappings are rebuilt.
                return;
            }
            finally
            {
                _designTimeComponent.ReleaseConnections();
            }

            //Match up the source columns (again) with the new metadata.
            var columns = CreateColumnMappingsFromMetadata(_metaData);

            //Reset the source columns.
            SourceOutputColumns = new ObservableCollection<SourceOutputExternalColumn>(columns);
        }

        public void CheckUnCheckAll()
        {
            // Any and All together decide the toggle direction.
            var isAnyChecked = _sourceOutputColumns.Any(x => x.IncludeInOutput);
            var isAllChecked = _sourceOutputColumns.All(x => x.IncludeInOutput);

            // Only when every column is checked does this uncheck all; otherwise all get checked.
            // For example, 2 of 3 checked gives any true, all false, so all 3 become checked. An
            // empty list gives any false, all true, so the value is true but nothing changes.
            var modifyTo = !(isAnyChecked & isAllChecked);
            foreach (var column in _sourceOutputColumns)
            {
                column.IncludeInOutput = modifyTo;
            }
            // Raised here because the setters of the individual columns do not update this derived
            // property.
            RaisePropertyChanged(() => AreAnyOutputColumnsSelected);
        }

        public RelayCommand<string> ViewApiDocumentCommand { get; private set; }

        public RelayCommand SaveCommand { get; private set; }

        #region " Close Members "

        public ICommand CloseCommand
        {
            // Created on first access and reused; CanClose always allows closing.
            get { return _closeCommand ?? (_closeCommand = new RelayCommand(Close, CanClose)); }
        }

        public event EventHandler RequestClose;

        /// <summary>
        /// Notifies the attached View that the user has initiated the closing of that View.
        /// </summary>
        public virtual void Close()
        {
            // With no listener attached, closing does nothing.
            if (RequestClose != null)
            {
                RequestClose.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Determines and indicates whether or not the current UI can be closed
        /// </summary>
        /// <returns>True if the current UI can be closed</returns>
        public virtual bool CanClose()
        {
            return true;
        }

        #endregion

        #region " Validation and Save "

        private string Validate()
        {
            // Every failed check appends its own line, so the user sees all problems at once; an
            // empty result means the form is valid.
            var output = string.Empty;

            // The placeholder entry counts the same as having no connection selected.
            if (SelectedConnectionManager == null || SelectedConnectionManager.Name == "<Select Connection Manager>") { output += "Select a connection manager.\n"; }
            if (string.IsNullOrEmpty(StorageContainer)) { output += "Enter a storage container.\n"; }
            if (string.IsNullOrEmpty(FileName)) { output += "Enter a file name.\n"; }

            // At least one column must be included, otherwise the component would have no output.
            if (!SourceOutputColumns.Any(x => x.IncludeInOutput))
            {
                output += "You must choose at least one column to output.\n";
            }

            return output;
        }

        private void Save()
        {
            try
            {
                //Validate
                var messages = Validate();
                // Nothing is written to the metadata when validation fails, and the form stays
                // open.
                if (!string.IsNullOrEmpty(messages))
                {
                    _dialogService.ShowMessage(messages, "Validation Failed");
                    return;
                }

                //Get the output
                var output = _metaData.OutputCollection[0];

                //Set mappings.
                foreach (IDTSOutputColumn100 outputColumn in output.OutputColumnCollection)
                {
                    // Every mapping is cleared first, so only columns included in the list end up
                    // mapped to an external column.
                    outputColumn.ExternalMetadataColumnID = 0;
                }
                foreach (var column in _sourceOutputColumns)
                {
                    if (column.IncludeInOutput)
                    {
                        // The external column supplies the name, data type and position for the
                        // output column.
                        var externalColumn = output.ExternalMetadataColumnCollection.GetObjectByID(column.ExternalColumnId);
                        IDTSOutputColumn100 outputColumn = null;
                        try
                        {
                            // An included column that was excluded at load has the default lineage
                            // ID; when this lookup throws, a new output column is created instead.
                            outputColumn = output.OutputColumnCollection.GetOutputColumnByLineageID(column.OutputColumnLineageId);
                        }
                        catch
                        {
                            //Create a new column for this one with the metadata properties
                            outputColumn = output.OutputColumnCollection.New();
                            outputColumn.Name = externalColumn.Name;
                            // The new column takes its data type, length, precision, scale and
                            // code page from the external column.
                            outputColumn.SetDataTypeProperties(externalColumn.DataType, externalColumn.Length, externalColumn.Precision, externalColumn.Scale, externalColumn.CodePage);
                        }
                        outputColumn.ExternalMetadataColumnID = column.ExternalColumnId;
                        
                        // The external column's position in the file is copied onto the output
                        // column as its own custom property.
                        var position = Convert.ToInt32(externalColumn.CustomPropertyCollection["Column Position"].Value);
                        MetadataHelpers.CreateCustomPropertyInCollection(outputColumn.CustomPropertyCollection, "Column Position",
                            "Column position in the file", position, string.Empty, true);
                    }
                    else
                    {
                        try
                        {
                            // Excluded columns that still have an output column are removed; a
                            // failed lookup means there is nothing to remove, so the exception is
                            // ignored.
                            var outputColumn = output.OutputColumnCollection.GetOutputColumnByLineageID(column.OutputColumnLineageId);
                            if (outputColumn != null)
                            {
                                output.OutputColumnCollection.RemoveObjectByID(outputColumn.ID);
                            }
                        }
                        catch
                        {
                        }
                    }
                }

                //Set metadata properties
                _metaData.CustomPropertyCollection["Container Name"].Value = StorageContainer;
                // The edited values reach the component's custom properties only at this point.
                _metaData.CustomPropertyCollection["Blob File Name"].Value = FileName;
                _metaData.CustomPropertyCollection["Metadata Url"].Value = MetadataUrl;
                _metaData.CustomPropertyCollection["Skip First Row"].Value = SkipFirstRow;

                //Set the output properties
                _metaData.OutputCollection[0].ErrorRowDisposition = _errorHandlingDisposition;

                //Set the connnection managers
                SaveConnectionManager(SelectedConnectionManager.Connection, "AZURESTORAGECONNECTION", _metaData);

                //Close
                RequestClose(this, EventArgs.Empty);
            }
            catch (Exception ex)
            {
                // Any failure while writing is shown as an error, and the form stays open.
                _dialogService.ShowErrorMessage(ex.Message, "Error Occurred");
            }
        }
        #endregion

    }
}
