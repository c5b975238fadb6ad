/*
 * Backs the edit dialog of an SSIS task. On construction it reads the task's stored properties
 * from the TaskHost into fields and exposes them as change-notifying properties for binding. On
 * Save it validates them and writes them back. Connection choices come from the passed wrappers,
 * filtered to the requested connection type and placed behind two placeholder rows; picking the
 * create row calls the connection service and selects the new manager. Batch parameters live in an
 * observable collection that is XML-serialized into one string property, and closing is signalled
 * through RequestClose, which the owner must subscribe to before Save runs.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GarbeNix.TaskFactory.Tasks.AzureMLBatchExecution;
using Microsoft.SqlServer.Dts.Runtime;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Runtime.Design;
using System.Windows.Input;

namespace GarbeNix.TaskFactory.Tasks.UI.AzureMLBatchExecution.ViewModels
{
    public class AzureMLBatchExecutionViewModel : ViewModelBase
    {
        #region Private Members

        /// <summary>
        /// Source and destination of every persisted setting; the property names used below must
        /// match the names the task exposes.
        /// </summary>
        private TaskHost _taskHost;
        private readonly ITfDialogService _dialogService;
        private readonly IDtsConnectionService _connectionService;

        /// <summary>
        /// Holds the two placeholder rows first, then the matching managers, and also receives
        /// managers created from this dialog.
        /// </summary>
        private ObservableCollection<ConnectionManagerWrapper> _internalConnections;
        protected const string CreateNewConnectionManager = "<Create New Connection...>";

        private ConnectionManagerWrapper _selectedConnectionManager;
        private string _connectionManagerId;
        private string _storageContainer;
        private string _inputFile;
        private string _outputFile;
        private string _outputName;
        private ObservableCollection<BatchParameter> _parameters;
        private string _webServiceApiKey;
        private string _baseWebServiceUrl;
        private int _jobTimeout;
        private RelayCommand _closeCommand;
        /// <summary>
        /// True only while the connection service's create call runs, so that
        /// SelectedConnectionManager drops assignments made meanwhile.
        /// </summary>
        private bool _isCreatingConnection;

        /// <summary>
        /// Keeps only wrappers whose CreationName contains connectionType as a case-sensitive
        /// substring, after two fixed rows; null CreationNames are skipped. Example: with
        /// CreationNames "AzureStorageConnectionTF" and "OLEDB" and that first type requested, the
        /// result has three entries: the select row, the create row, then the Azure one.
        /// </summary>
        protected ObservableCollection<ConnectionManagerWrapper> BuildConnectionManagersCollection(IEnumerable<ConnectionManagerWrapper> connections, string connectionType)
        {
            var newConnectionsCollection = new ObservableCollection<ConnectionManagerWrapper>
                {
                    new ConnectionManagerWrapper("<Select Connection Manager>", string.Empty),
                    new ConnectionManagerWrapper(CreateNewConnectionManager, string.Empty)
                };

            foreach (var connectionMgr in connections)
            {
                if (connectionMgr.CreationName != null && connectionMgr.CreationName.Contains(connectionType))
                {
                    newConnectionsCollection.Add(connectionMgr);
                }
            }

            return newConnectionsCollection;
        }

        #endregion

        #region Constructor

        /// <summary>
        /// Commands are created before any property is loaded.
        /// </summary>
        public AzureMLBatchExecutionViewModel(TaskHost taskHost, ITfDialogService dialogService, IEnumerable<ConnectionManagerWrapper> connections, IDtsConnectionService connectionService)
        {
            _taskHost = taskHost;
            _dialogService = dialogService;
            _connectionService = connectionService;

            // Handle commands
            SaveCommand = new RelayCommand(Save);
            AddParameterCommand = new RelayCommand(AddParameter);
            RemoveParameterCommand = new RelayCommand<BatchParameter>(RemoveParameter);
            
            // Must run before LoadProperties, which looks up the stored connection ID in this
            // collection.
            _internalConnections = BuildConnectionManagersCollection(connections, "AzureStorageConnectionTF");
            LoadProperties();
        }

        /// <summary>
        /// Writes each stored value straight into its backing field, so no change notifications
        /// fire during construction.
        /// </summary>
        private void LoadProperties()
        {
            _baseWebServiceUrl = (string)_taskHost.Properties["BaseWebServiceUrl"].GetValue(_taskHost);
            _connectionManagerId = (string)_taskHost.Properties["ConnectionManagerId"].GetValue(_taskHost);
            // An empty stored ID leaves no selection, and an ID not found among the filtered
            // wrappers also yields null from FirstOrDefault.
            if (!string.IsNullOrEmpty(_connectionManagerId))
                _selectedConnectionManager = _internalConnections.FirstOrDefault(x => x.ID == _connectionManagerId);

            _inputFile = (string)_taskHost.Properties["InputFile"].GetValue(_taskHost);
            // Convert.ToInt32 turns a null stored value into 0.
            _jobTimeout = Convert.ToInt32(_taskHost.Properties["JobTimeout"].GetValue(_taskHost));
            _outputFile = (string)_taskHost.Properties["OutputFile"].GetValue(_taskHost);
            _outputName = (string)_taskHost.Properties["OutputName"].GetValue(_taskHost);

            // The parameter list is stored as one XML string; empty or null means no parameters,
            // and Save writes the same format back.
            var serializedParameters = (string)_taskHost.Properties["Parameters"].GetValue(_taskHost);
            if (string.IsNullOrEmpty(serializedParameters))
                _parameters = new ObservableCollection<BatchParameter>();
            else
                _parameters =
                    new ObservableCollection<BatchParameter>(
                        ListToXmlSerializer.DeserializeListObject<BatchParameter>(
                            serializedParameters));
            
            _storageContainer = (string)_taskHost.Properties["StorageContainer"].GetValue(_taskHost);
            _webServiceApiKey = (string)_taskHost.Properties["WebServiceApiKey"].GetValue(_taskHost);
        }

        #endregion

        #region Commands

        public RelayCommand SaveCommand { get; private set; }

        public ICommand CloseCommand
        {
            get
            {
                // Created on first access and reused afterwards.
                return _closeCommand ?? (_closeCommand = new RelayCommand(() => Close(), () => CanClose()));
            }
        }

        public event Action RequestClose;

        /// <summary>
        /// Raises RequestClose only when something has subscribed; derived classes may override
        /// Close or CanClose.
        /// </summary>
        public virtual void Close()
        {
            if (RequestClose != null)
            {
                RequestClose();
            }
        }

        public virtual bool CanClose()
        {
            return true;
        }

        public RelayCommand AddParameterCommand { get; private set; }
        public RelayCommand<BatchParameter> RemoveParameterCommand { get; private set; }

        private void AddParameter()
        {
            // New rows start with fixed text that the user edits in place.
            Parameters.Add(new BatchParameter
                {
                    ParameterName = "Name",
                    ParameterValue = "Value"
                });

            // The collection already announces the add; this also re-raises the Parameters
            // property itself.
            RaisePropertyChanged(() => Parameters);
        }

        private void RemoveParameter(BatchParameter batchParameter)
        {
            if (batchParameter == null) return;
            // Only an explicit Yes removes the row; any other answer leaves the list unchanged.
            if (_dialogService.ShowMessage("Are you sure you want to remove this parameter?", "Remove parameter?", MessageBoxButtons.YesNo) != DialogResult.Yes) return;
            Parameters.Remove(batchParameter);
            RaisePropertyChanged(() => Parameters);
        }

        private void Save()
        {
            try
            {
                // Nothing is written when any check fails, so the task keeps its previous values.
                var errors = Validate();
                if (!string.IsNullOrEmpty(errors))
                {
                    _dialogService.ShowMessage(errors, "Validation failed.");
                    return;
                }
                // Properties are written one at a time; if a SetValue throws, the ones already
                // written keep their new values and the dialog stays open showing the error.
                _taskHost.Properties["BaseWebServiceUrl"].SetValue(_taskHost, _baseWebServiceUrl);
                // Validate has rejected a null selection and the placeholder entries, so a
                // non-empty ID is stored.
                _taskHost.Properties["ConnectionManagerId"].SetValue(_taskHost, SelectedConnectionManager.ID);
                _taskHost.Properties["InputFile"].SetValue(_taskHost, _inputFile);
                _taskHost.Properties["JobTimeout"].SetValue(_taskHost, _jobTimeout);
                _taskHost.Properties["OutputFile"].SetValue(_taskHost, _outputFile);
                _taskHost.Properties["OutputName"].SetValue(_taskHost, _outputName);
                _taskHost.Properties["StorageContainer"].SetValue(_taskHost, _storageContainer);
                _taskHost.Properties["WebServiceApiKey"].SetValue(_taskHost, _webServiceApiKey);
                // Copies the observable collection into a List for the serializer; LoadProperties
                // reads this string back.
                var serializeParameters = ListToXmlSerializer.SerializeListObject(new List<BatchParameter>(Parameters));
                _taskHost.Properties["Parameters"].SetValue(_taskHost, serializeParameters);
                // Closes only after every property has been written.
                RequestClose();
            }
            catch (Exception exc)
            {
                _dialogService.ShowMessage(string.Format("Could not save. Error was '{0}'", exc.Message), "Error saving.");
            }
        }
        /// <summary>
        /// Collects every failure instead of stopping at the first, one newline-terminated line
        /// each; for example, an empty container and an empty input file give two lines. An empty
        /// result means valid.
        /// </summary>
        private string Validate()
        {
            var errors = string.Empty;

            if (SelectedConnectionManager == null || string.IsNullOrEmpty(SelectedConnectionManager.ID))
            {
                errors += "A connection manager must be selected.\n";
            }

            if (string.IsNullOrEmpty(StorageContainer))
            {
                errors += "You must enter the Storage Container.\n";
            }

            if (string.IsNullOrEmpty(InputFile))
            {
                errors += "You must enter the Input File.\n";
            }

            if (string.IsNullOrEmpty(OutputFile))
            {
                errors += "You must enter the Output File.\n";
            }

            if (string.IsNullOrEmpty(OutputName))
            {
                errors += "You must enter the Output Name.\n";
            }

            if (string.IsNullOrEmpty(WebServiceApiKey))
            {
                errors += "You must enter the Web Service Api Key.\n";
            }

            if (string.IsNullOrEmpty(BaseWebServiceUrl))
            {
                errors += "You must enter the Base Web Service Url.\n";
            }

            return errors;
        }
        #endregion

        #region Public Properties

        public ObservableCollection<ConnectionManagerWrapper> ConnectionManagersList
        {
            get
            {
                return _internalConnections;
            }
            set
            {
                _internalConnections = value;
                RaisePropertyChanged(() => ConnectionManagersList);
            }
        }

        /// <summary>
        /// Asks the connection service to create a manager of connectionType, wraps the first one
        /// created, and returns that wrapper looked up by ID. If nothing is created, the service is
        /// null, or the call throws, it returns the select placeholder row instead.
        /// </summary>
        private ConnectionManagerWrapper CreateConnectionManager(string connectionType)
        {
            try
            {
                // Set before the service call and cleared in finally, so the guard is lifted even
                // when creation throws.
                _isCreatingConnection = true;
                if (_connectionService != null)
                {
                    var newConnections = _connectionService.CreateConnection(connectionType);

                    if (newConnections != null && newConnections.Count > 0)
                    {
                        var newConnection = newConnections[0] as ConnectionManager;
                        _internalConnections.Add(new ConnectionManagerWrapper(newConnection));
                        RaisePropertyChanged(() => ConnectionManagersList);
                        // Looked up in the collection so the selection is the same instance the
                        // bound list holds.
                        return _internalConnections.FirstOrDefault(x => x.ID == newConnection.ID);
                    }

                    return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
                }
            }
            catch (System.Exception)
            {
                // ignore
            }
            finally
            {
                _isCreatingConnection = false;
            }

            
            return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
        }

        public ConnectionManagerWrapper SelectedConnectionManager
        {
            get { return _selectedConnectionManager; }
            set
            {
                // Assignments arriving while a connection is being created are dropped, keeping
                // the value CreateConnectionManager returns.
                if (_isCreatingConnection)
                    return;
                // The create row itself is never stored as the selection; it is replaced by the
                // new manager or by the select row.
                if (value.Name == CreateNewConnectionManager)
                    _selectedConnectionManager = CreateConnectionManager("AzureStorageConnectionTF");
                else
                    _selectedConnectionManager = value;

                RaisePropertyChanged(() => SelectedConnectionManager);
            }
        }
        
        /// <summary>
        /// Filled only by LoadProperties; Save writes the selected wrapper's ID rather than this
        /// value.
        /// </summary>
        public string ConnectionManagerId
        {
            get { return _connectionManagerId; }
            set
            {
                _connectionManagerId = value;
                RaisePropertyChanged(() => ConnectionManagerId);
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
        
        public string InputFile
        {
            get { return _inputFile; }
            set
            {
                _inputFile = value;
                RaisePropertyChanged(() => InputFile);
            }
        }

        public string OutputFile
        {
            get { return _outputFile; }
            set
            {
                _outputFile = value;
                RaisePropertyChanged(() => OutputFile);
            }
        }

        public string OutputName
        {
            get { return _outputName; }
            set
            {
                _outputName = value;
                RaisePropertyChanged(() => OutputName);
            }
        }

        public ObservableCollection<BatchParameter> Parameters
        {
            get { return _parameters; }
            set
            {
                _parameters = value;
                RaisePropertyChanged(() => Parameters);
            }
        }

        public string WebServiceApiKey
        {
            get { return _webServiceApiKey; }
            set
            {
                _webServiceApiKey = value;
                RaisePropertyChanged(() => WebServiceApiKey);
            }
        }

        public string BaseWebServiceUrl
        {
            get { return _baseWebServiceUrl; }
            set
            {
                _baseWebServiceUrl = value;
                RaisePropertyChanged(() => BaseWebServiceUrl);
            }
        }

        public int JobTimeout
        {
            get { return _jobTimeout; }
            set
            {
                _jobTimeout = value;
                RaisePropertyChanged(() => JobTimeout);
            }
        }
        #endregion
    }
}
