/*
 * Backs the Azure ML destination dialog by reading the component's metadata into bindable
 * properties and writing the edited values back. The constructor loads the stored container, file
 * name, metadata URL, header flag and Azure storage connection, then builds one
 * ExternalColumnMapping per external metadata column. RefreshMetadata writes the URL and
 * connection into the metadata, reinitializes the component through its design-time wrapper and
 * rebuilds the mappings, keeping earlier input-column choices by external column name. Save
 * validates the dialog, rewrites the input column usages, links and numbers the mapped columns,
 * stores the custom properties and raises RequestClose.
 */
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Design;
using GarbeNix.TaskFactory.Models;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Input;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.AzureML.ViewModels
{
    public class AzureMLDestinationFormViewModel : TfViewModelBase    
    {
        private readonly IDTSComponentMetaData100 _metaData;
        private readonly ITfDialogService _dialogService;
        private readonly IServiceProvider _serviceProvider;
        /// <summary>
        /// Design-time wrapper created once in the constructor; all usage changes and metadata
        /// reinitialization in RefreshMetadata and Save go through it rather than through the raw
        /// metadata.
        /// </summary>
        private readonly CManagedComponentWrapper _designTimeComponent;
        
        private RelayCommand _closeCommand;

        private ObservableCollection<ConnectionManagerWrapper> _internalConnections;
        private ConnectionManagerWrapper _selectedConnectionManager;
        /// <summary>
        /// Set while CreateConnectionManager runs; the SelectedConnectionManager setter ignores
        /// every assignment made during that time, so adding the new manager to the bound list
        /// cannot start a second creation.
        /// </summary>
        private bool _isCreatingConnection;
        private readonly IList<VirtualInputColumn> _virtualInputColumns;
        private ObservableCollection<ExternalColumnMapping> _externalColumnMappings;
        private List<ListItem> _errorHandlingTypes;

        /// <summary>
        /// Only a starting value: the constructor replaces it with the first input's stored
        /// ErrorRowDisposition, and Save writes it back.
        /// </summary>
        private DTSRowDisposition _errorHandlingDisposition = DTSRowDisposition.RD_IgnoreFailure;
        private string _storageContainer = String.Empty;
        private string _fileName = String.Empty;
        private string _metadataUrl = String.Empty;
        private bool _includeHeader;

        public event EventHandler RequestClose;

        public AzureMLDestinationFormViewModel(IDTSComponentMetaData100 metaData, IServiceProvider serviceProvider, ITfDialogService dialogService, IEnumerable<ConnectionManagerWrapper> connections)
        {
            if(metaData == null) throw new ArgumentNullException("metaData");
            if(serviceProvider == null) throw new ArgumentNullException("serviceProvider");
            if(dialogService == null) throw new ArgumentNullException("dialogService");
            if(connections == null ) throw new ArgumentNullException("connections");

            _metaData = metaData;
            _dialogService = dialogService;
            _serviceProvider = serviceProvider;
            // Wraps the package connections through the base-class helper, passing the same
            // AzureStorageConnectionTF type name that CreateConnectionManager uses.
            _internalConnections = BuildConnectionManagersCollection(connections, "AzureStorageConnectionTF");


            SaveCommand = new RelayCommand(Save);
            RefreshMetadataCommand = new RelayCommand(RefreshMetadata);
            // Reads InputCollection[0] without a check, so the component must have at least one
            // input.
            _virtualInputColumns = GetVirtualInputColumns(metaData.InputCollection[0].GetVirtualInput().VirtualInputColumnCollection);
            
            _designTimeComponent = metaData.Instantiate();
            _errorHandlingDisposition = _metaData.InputCollection[0].ErrorRowDisposition;

            // LoadProperties must run before the mappings are built, because
            // CreateColumnMappingsFromMetadata reads StorageContainer and FileName. Those stay
            // empty until the stored values are loaded, and with both empty it would return no
            // mappings.
            LoadProperties();
                                                
            _externalColumnMappings = new ObservableCollection<ExternalColumnMapping>(CreateColumnMappingsFromMetadata(metaData));
        }

        private IList<VirtualInputColumn> GetVirtualInputColumns(IDTSVirtualInputColumnCollection100 virtualInputColumns)
        {
            var columns =
                virtualInputColumns.OfType<IDTSVirtualInputColumn100>()
                    .Select(x =>
                    {
                        return new VirtualInputColumn(x );
                    })
                    .ToList();

            columns.Sort();
            // Inserted after sorting so the placeholder stays first. Its LineageID of 0 is what
            // Validate and Save treat as unmapped, since both act only on an InputColumnID above
            // 0.
            columns.Insert(0, new VirtualInputColumn {LineageID = 0, Name = "<ignore>"});
                        
            return columns;
        }

        private List<ExternalColumnMapping> CreateColumnMappingsFromMetadata(IDTSComponentMetaData100 metaData)
        {
            var mappings = new List<ExternalColumnMapping>();

            // Returns an empty list only when both the container and the file name are empty;
            // either one alone is enough to read the mappings. The check also applies after
            // RefreshMetadata, so a refresh with both fields blank shows no mappings.
            if (string.IsNullOrEmpty(StorageContainer) && (string.IsNullOrEmpty(FileName))) return mappings;
            
            try
            {
                IDTSInput100 input = metaData.InputCollection[0];
                foreach (IDTSExternalMetadataColumn100 column in input.ExternalMetadataColumnCollection)
                {
                    // An input column belongs to this external column when its
                    // ExternalMetadataColumnID matches, which is the link Save creates. With no
                    // match, the mapping keeps no input column.
                    IDTSInputColumn100 inputColumn = input.InputColumnCollection.OfType<IDTSInputColumn100>().FirstOrDefault(x => x.ExternalMetadataColumnID == column.ID);
                    var mapping = new ExternalColumnMapping
                    {
                        ExternalColumnID = column.ID,
                        ExternalColumnName = column.Name,
                    };
                    if (inputColumn != null)
                    {
                        mapping.InputColumnName = inputColumn.Name;
                        // The input column's LineageID is stored as InputColumnID because Save
                        // hands it to SetUsageType as a lineage ID.
                        mapping.InputColumnID = inputColumn.LineageID;
                    }
                    mappings.Add(mapping);
                }    
            }
            catch (Exception ex)
            {

                // On failure the mappings built so far are still returned, so the list can be
                // partial.
                _dialogService.ShowMessage(ex.Message, "Could to get metadata");
            }              

            return mappings;
        }

        private void LoadProperties()
        {
            _storageContainer = MetadataHelpers.GetCustomPropertyValueInCollection(
                                    _metaData.CustomPropertyCollection,
                                    "Container Name",
                                    string.Empty);

            _fileName = MetadataHelpers.GetCustomPropertyValueInCollection(
                                _metaData.CustomPropertyCollection,
                                "Blob File Name",
                                string.Empty);

            _metadataUrl = MetadataHelpers.GetCustomPropertyValueInCollection(
                                _metaData.CustomPropertyCollection,
                                "Metadata Url",
                                string.Empty);

            // Include Header defaults to false when absent and is converted from whatever type the
            // property holds.
            _includeHeader = Convert.ToBoolean(MetadataHelpers.GetCustomPropertyValueInCollection(_metaData.CustomPropertyCollection,
                          "Include Header",
                          false));

            var connection = _metaData.RuntimeConnectionCollection["AZURESTORAGECONNECTION"];
            string connectionManagerId = connection == null ? string.Empty : connection.ConnectionManagerID;

            if (!string.IsNullOrEmpty(connectionManagerId))
            {                
                // Matched by connection manager ID; if no wrapped connection has that ID, the
                // selection stays null. The field is set directly, so loading neither writes the
                // connection back nor enters the setter's creation path.
                _selectedConnectionManager = _internalConnections.FirstOrDefault(x => x.ID == connectionManagerId);
            }
        }

        public bool IncludeHeader
        {
            get
            {
                return _includeHeader;
            }
            set
            {
                _includeHeader = value;
                RaisePropertyChanged(() => IncludeHeader);
            }
        }
        public List<ListItem> ErrorHandlingTypes
        {
            get
            {
                // Built once from the DTSRowDisposition values and cached for later reads.
                if (_errorHandlingTypes != null) return _errorHandlingTypes;

                _errorHandlingTypes = GetListOfItemsFromEnum(typeof(DTSRowDisposition), null);
                return _errorHandlingTypes;
            }
        }

        public DTSRowDisposition ErrorHandlingType
        {
            get
            {
                return _errorHandlingDisposition;
            }
            set
            {
                _errorHandlingDisposition = value;
            }
        }

        public ObservableCollection<ExternalColumnMapping> ExternalColumnMappings
        {
            get { return _externalColumnMappings; }
            set
            {
                _externalColumnMappings = value;
                RaisePropertyChanged(() => ExternalColumnMappings);
            }
        }

        public IList<VirtualInputColumn> VirtualInputColumns
        {
            get { return _virtualInputColumns; }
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
                // Returning here also skips the metadata write and the change notification, which
                // leaves in place the selection that CreateConnectionManager chose.
                if (_isCreatingConnection) return;

                // Choosing the entry named CreateNewConnectionManager starts connection creation
                // instead of selecting that entry. The result is the new manager or, when none was
                // created, the placeholder entry.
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
                // The choice is written into the AZURESTORAGECONNECTION runtime connection at
                // once, so the component metadata is updated before Save runs.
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
                // Falls back to the placeholder when there is no connection service, no manager is
                // created or an exception occurs; the exception is caught without a message.
                var connectionSvc = _serviceProvider.GetService(typeof(IDtsConnectionService)) as IDtsConnectionService;
                if (connectionSvc != null)
                {
                    // The connection service creates connections of the AzureStorageConnectionTF
                    // type and returns the managers it made. Only the first of them is used.
                    var cmColl = connectionSvc.CreateConnection("AzureStorageConnectionTF");
                    if (cmColl != null && cmColl.Count > 0)
                    {
                        var manager = cmColl[0] as Microsoft.SqlServer.Dts.Runtime.ConnectionManager;
                        _internalConnections.Add(new ConnectionManagerWrapper(manager));
                        RaisePropertyChanged(() => ConnectionManagersList);
                        SaveConnectionManager(manager, "AZURESTORAGECONNECTION", _metaData);
                        // The wrapper is looked up again by ID so the returned object is the one
                        // held in the bound list.
                        return _internalConnections.FirstOrDefault(x => x.ID == manager.ID);
                    }
                    return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
                }
            }
            catch (Exception )
            {
            }
            finally
            {
                _isCreatingConnection = false;
            }
            // Returns null if the list holds no entry named <Select Connection Manager>.
            return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
        }

        public RelayCommand RefreshMetadataCommand { get; private set; }
        private void RefreshMetadata()
        {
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

            // The old mappings are copied before reinitializing so the user's input-column choices
            // can be carried over afterwards.
            var previousColumnMappings = ExternalColumnMappings.ToList();

            // The dialog's URL and connection are written into the metadata before the component
            // is reinitialized.
            _metaData.CustomPropertyCollection["Metadata Url"].Value = MetadataUrl;
            SaveConnectionManager(SelectedConnectionManager.Connection, "AZURESTORAGECONNECTION", _metaData);

            try
            {
                // Connections are acquired only for the reinitialization and are released in the
                // finally block even when it fails. On failure the current mappings are left
                // unchanged.
                _designTimeComponent.AcquireConnections(null);
                _designTimeComponent.ReinitializeMetaData();
            }
            catch (Exception ex)
            {
                _dialogService.ShowErrorMessage(ex.Message, "Error Occurred");
                return;
            }
            finally
            {
                _designTimeComponent.ReleaseConnections();
            }
            var columnMappingsFromMetadata = CreateColumnMappingsFromMetadata(_metaData);
            foreach (ExternalColumnMapping mapping in previousColumnMappings)
            {
                // Old and new mappings are matched by external column name, not by ID. For
                // example, if Age was mapped to lineage 17 and still exists, it stays mapped to
                // 17, while columns that disappeared are dropped. Old values are copied even when
                // unmapped, so an earlier <ignore> choice replaces a link read from the metadata.
                ExternalColumnMapping newMapping = columnMappingsFromMetadata.FirstOrDefault(x => x.ExternalColumnName == mapping.ExternalColumnName);

                if (newMapping != null)
                {
                    newMapping.InputColumnID = mapping.InputColumnID;
                    newMapping.InputColumnName = mapping.InputColumnName;
                    continue;
                }
            }
            // Assigning through the property replaces the whole collection and raises the change
            // notification for bindings.
            ExternalColumnMappings = new ObservableCollection<ExternalColumnMapping>(columnMappingsFromMetadata);
        }

        public RelayCommand<string> ViewApiDocumentCommand { get; private set; }

        public RelayCommand SaveCommand { get; private set; }

        public ICommand CloseCommand
        {
            get { return _closeCommand ?? (_closeCommand = new RelayCommand(Close, CanClose)); }
        }

        public virtual void Close()
        {
            if (RequestClose != null)
            {
                RequestClose(this, EventArgs.Empty);
            }
        }

        public virtual bool CanClose()
        {
            return true;
        }

        private string Validate()
        {
            // Collects every problem into one newline-separated message, and an empty string means
            // the dialog is valid. For example, with no connection chosen and every mapping on
            // <ignore>, it returns both the connection message and the column-mapping message.
            string validationMessage = string.Empty;
            if (SelectedConnectionManager == null || SelectedConnectionManager.Name == "<Select Connection Manager>")
            {
                validationMessage += "Select a connection manager.\n";
            }

            if (string.IsNullOrEmpty(StorageContainer))
            {
                validationMessage += "Enter a storage container.\n";
            }

            if (string.IsNullOrEmpty(FileName))
            {
                validationMessage += "Enter a file name.\n";
            }


            // A mapping counts only when its InputColumnID is above 0, so the <ignore> entry with
            // LineageID 0 never satisfies this check.
            if (ExternalColumnMappings.Any(x => x.InputColumnID > 0) == false)
            {
                validationMessage += "You must map at least one column.\n";
            }
            return validationMessage;
        }

        private void Save()
        {
            try
            {
                string validationMessage = Validate();
                if (!string.IsNullOrEmpty(validationMessage))
                {
                    _dialogService.ShowMessage(validationMessage, "Validation Failed");
                    return;
                }

                var input = _metaData.InputCollection[0];
                var virtualInput = input.GetVirtualInput();

                foreach (IDTSVirtualInputColumn100 col in virtualInput.VirtualInputColumnCollection)
                {
                    // Every virtual column is first reset to ignored, so columns left unmapped in
                    // this session are removed from the input before the mapped ones are added
                    // back.
                    _designTimeComponent.SetUsageType(input.ID, virtualInput, col.LineageID, DTSUsageType.UT_IGNORED);
                }

                int position = 0;
                foreach (ExternalColumnMapping mapping in _externalColumnMappings)
                {

                    if (mapping.InputColumnID > 0)
                    {
                        // Setting read-only usage returns the input column, which is then tied to
                        // its external column. This is the link CreateColumnMappingsFromMetadata
                        // reads when the dialog reopens.
                        IDTSInputColumn100 input100 = _designTimeComponent.SetUsageType(input.ID, virtualInput, mapping.InputColumnID, DTSUsageType.UT_READONLY);
                        
                        input100.ExternalMetadataColumnID = mapping.ExternalColumnID;

                        // Position counts only mapped columns, in mapping order. For mappings A to
                        // 5, B to <ignore> and C to 9, A gets 0 and C gets 1.
                        MetadataHelpers.CreateCustomPropertyInCollection<int>(input100.CustomPropertyCollection,
                            "Column Position",
                            "Column position in the file",
                            position,
                            string.Empty, true);

                        position++;
                    }
                }


                // These writes assume the four custom properties and the runtime connection
                // already exist in the metadata.
                _metaData.CustomPropertyCollection["Container Name"].Value = StorageContainer;
                _metaData.CustomPropertyCollection["Blob File Name"].Value = FileName;
                _metaData.CustomPropertyCollection["Metadata Url"].Value = MetadataUrl;
                _metaData.CustomPropertyCollection["Include Header"].Value = IncludeHeader;
                _metaData.InputCollection[0].ErrorRowDisposition = _errorHandlingDisposition;
                SaveConnectionManager(SelectedConnectionManager.Connection, "AZURESTORAGECONNECTION", _metaData);

                // An exception here or earlier is shown and the dialog stays open, but usage and
                // property changes already made to the metadata are not undone.
                RequestClose(this, EventArgs.Empty);

            }
            catch (Exception ex)
            {
                _dialogService.ShowErrorMessage(ex.Message, "Error Occurred");
            }
        }
    }
}
