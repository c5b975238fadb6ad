/*
 * Backs the design-time editor of a data-flow source that reads a REST endpoint through an
 * OAuth-style connection manager and turns its JSON into output columns. The constructor checks
 * its dependencies, builds the connection and endpoint lists, then LoadProperties copies the
 * component's stored outputs, custom properties and runtime connection into bindable fields.
 * Choosing a predefined endpoint overwrites the URL, root token path, help link, parameters and
 * sometimes the output columns. Preview fetches the raw text with variables substituted and
 * unpacks it into a DataTable. Save validates, writes everything back into the same metadata
 * wrapper, hands it to the SaveMetaData callback and raises RequestClose.
 */
namespace GarbeNix.TaskFactory.Components.UI.Sources.Facebook.ViewModels
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Data;
    using System.Diagnostics;
    using System.Linq;
    using System.Windows;
    using System.Windows.Input;
    using Components.Transforms.UnpackData.Unpackers;
    using GalaSoft.MvvmLight.Command;
    using Microsoft.SqlServer.Dts.Runtime.Design;
    using GarbeNix.TaskFactory.Models;
    using ConnectionManagerWrapper = GarbeNix.TaskFactory.ConnectionManagerWrapper;
    using SocialBase;
    using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;
    using GraphFacebookConnection = GarbeNix.TaskFactory.ConnectionManagers.SocialOAuth.GraphFacebookConnection;
    using ISocialConnection = GarbeNix.TaskFactory.ConnectionManagers.SocialOAuth.ISocialConnection;
    using SocialEndpointParameterWithValue = GarbeNix.TaskFactory.ConnectionManagers.SocialOAuth.SocialEndpointParameterWithValue;

    /// <summary>
    /// Editable state lives in the private fields; the public properties raise change notifications
    /// so the form's bindings stay in step with them.
    /// </summary>
    public class FacebookSourceFormViewModel : SocialSourceBaseViewModel
    {
        #region Variables

        /// <summary>
        /// Not readonly because Save passes it by reference to the SaveMetaData callback, which may
        /// replace the instance.
        /// </summary>
        private IMetaDataWrapper _metaDataWrapper;
        private readonly ITfDialogService _dialogService;
        private readonly IVariablesWrapper _variables;
        /// <summary>
        /// Callback supplied by the host; Save invokes it once, after validation passes, with the
        /// metadata and every known connection wrapper.
        /// </summary>
        private readonly SaveMetaData _saveMetaData;
        private readonly IServiceProvider _serviceProvider;
        private RelayCommand _closeCommand;
        private DataTable _testResults;
        private string _rawDataResults;
        private ObservableCollection<ConnectionManagerWrapper> _internalConnections;
        private ObservableCollection<OutputColumn> _outputColumns;
        private ObservableCollection<SocialEndpointParameterWithValue> _parameters;
        private ConnectionManagerWrapper _selectedConnectionManager;
        /// <summary>
        /// True only while CreateConnectionManager runs; the SelectedConnectionManager setter drops
        /// any assignment made during that time.
        /// </summary>
        private bool _isCreatingConnection;
        /// <summary>
        /// Built on first read of DataTypes and reused afterwards.
        /// </summary>
        private List<ListItem> _dataTypes;
        private string _endPoint = string.Empty;
        private string _rootTokenPath = string.Empty;
        private string _endPointApiHelpUrl = string.Empty;
        private ObservableCollection<IRestApiEndPoint> _endPoints;
        private IRestApiEndPoint _selectedEndPoint;
        private int _numberOfSecondsBetweenRoundTrips;

        #endregion

        #region Constructors, Delegates and Events
        public FacebookSourceFormViewModel(IMetaDataWrapper metaData, IServiceProvider serviceProvider, ITfDialogService dialogService, 
            IEnumerable<ConnectionManagerWrapper> connections, IRestApiConfiguration socialConfiguration,
            IVariablesWrapper variables, SaveMetaData saveMetaData)
        {
            // Each dependency is required, and a null throws ArgumentNullException before any
            // field is assigned.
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
            if (socialConfiguration == null)
            {
                throw new ArgumentNullException("socialConfiguration");
            }
            if (variables == null)
            {
                throw new ArgumentNullException("variables");
            }
            if (saveMetaData == null)
            {
                throw new ArgumentNullException("saveMetaData");
            }

            _metaDataWrapper = metaData;
            _dialogService = dialogService;
            _variables = variables;
            _saveMetaData = saveMetaData;
            _serviceProvider = serviceProvider;

            // Uses the same connection type name that CreateConnectionManager later asks the
            // designer service to create.
            _internalConnections = BuildConnectionManagersCollection(connections, "SocialOAuthConnectionTF");
            SaveCommand = new RelayCommand(Save);
            // The command stays disabled while EndPoint is empty; ExecutePreview still checks
            // EndPoint itself before fetching.
            PreviewDataCommand = new RelayCommand(ExecutePreview, () => !string.IsNullOrEmpty(EndPoint));
            AddOutputCommand = new RelayCommand(AddOutput);
            RemoveOutputCommand = new RelayCommand<OutputColumn>(RemoveOutput);
            ViewApiDocumentCommand = new RelayCommand<string>(ViewApiDocument);
            // Copies the configured endpoints into a bindable collection that the form can modify
            // without touching the configuration.
            _endPoints = new ObservableCollection<IRestApiEndPoint>(socialConfiguration.EndPoints);

            // Must run last, because it looks up the saved endpoint URL in _endPoints and the
            // saved connection ID in _internalConnections.
            LoadProperties();
        }

        /// <summary>
        /// Loads the properties.
        /// </summary>
        private void LoadProperties()
        {
            // Only the first output is edited. Metadata with no outputs makes First throw, so the
            // constructor fails.
            _outputColumns = CreateOutputColumnsList(_metaDataWrapper.Outputs.First().OutputColumns);

            // The saved selection is matched by exact URL. The fields are assigned directly rather
            // than through SelectedEndPoint, so UpdateEndPointProperties does not run and cannot
            // reset the stored URL, root path and parameters to the endpoint's defaults.
            var selectedEndPointUrl = GetValueFromProperties(
                _metaDataWrapper.CustomProperties,
                "Selected End Point",
                string.Empty);

            if (!string.IsNullOrEmpty(selectedEndPointUrl))
            {
                var selectedEndPoint = EndPoints.FirstOrDefault(x => x.Url == selectedEndPointUrl);

                if (selectedEndPoint != null)
                {
                    _selectedEndPoint = selectedEndPoint;
                    _endPointApiHelpUrl = selectedEndPoint.ApiHelpUrl;
                }
            }

            // End Point is stored apart from Selected End Point, so a URL the user edited after
            // choosing an endpoint is restored as typed.
            _endPoint = GetValueFromProperties(
                _metaDataWrapper.CustomProperties,
                "End Point",
                string.Empty);

            _rootTokenPath = GetValueFromProperties(
                _metaDataWrapper.CustomProperties,
                "Root Token Path",
                string.Empty);

            var parametersString = GetValueFromProperties(
                _metaDataWrapper.CustomProperties,
                "End Point Parameters",
                string.Empty);

            // Parameters are stored as an XML-serialized list. Each one whose name matches a
            // parameter of the restored endpoint gets that endpoint's current description; the
            // others keep what was deserialized.
            if (!string.IsNullOrEmpty(parametersString))
            {
                _parameters = new ObservableCollection<SocialEndpointParameterWithValue>(
                    ListToXmlSerializer.DeserializeListObject<SocialEndpointParameterWithValue>(parametersString));

                if (_selectedEndPoint != null)
                {
                    foreach (var param in _parameters)
                    {
                        var endpointParam = _selectedEndPoint.Parameters.FirstOrDefault(x => x.Name == param.Name);

                        if (endpointParam != null)
                        {
                            param.Description = endpointParam.Description;
                        }
                    }
                }
            }
            else
            {
                // With nothing stored, the list starts empty, so later code can enumerate it
                // without a null check.
                _parameters = new ObservableCollection<SocialEndpointParameterWithValue>();
            }

            // The runtime connection named SOCIALOAUTHCONNECTION carries the chosen manager's ID.
            // If it is missing, or no wrapper has that ID, SelectedConnectionManager stays null
            // and Validate reports it.
            var runtimeConnection = _metaDataWrapper.RuntimeConnections.FirstOrDefault(x => x.Name == "SOCIALOAUTHCONNECTION");
            var selectedConnectionManagerId = runtimeConnection == null ? string.Empty : runtimeConnection.ConnectionManagerID;

            if (!string.IsNullOrEmpty(selectedConnectionManagerId))
            {
                _selectedConnectionManager = _internalConnections.FirstOrDefault(x => x.ID == selectedConnectionManagerId);
            }
        }


        public ObservableCollection<IRestApiEndPoint> EndPoints
        {
            get
            {
                return _endPoints;
            }
            set
            {
                _endPoints = value;
                RaisePropertyChanged(() => EndPointParameters);
            }
        }

        public ObservableCollection<SocialEndpointParameterWithValue> EndPointParameters
        {
            get
            {
                return _parameters;
            }
            set
            {
                _parameters = value;
                RaisePropertyChanged(() => EndPointParameters);
            }
        }

        public string RootTokenPath
        {
            get
            {
                return _rootTokenPath;
            }
            set
            {
                _rootTokenPath = value;
                RaisePropertyChanged(() => RootTokenPath);
            }
        }

        public IRestApiEndPoint SelectedEndPoint
        {
            get
            {
                return _selectedEndPoint;
            }
            set
            {
                _selectedEndPoint = value;
                RaisePropertyChanged(() => SelectedEndPoint);
                // The change is raised first, then the endpoint's defaults are copied into the
                // dependent properties.
                UpdateEndPointProperties(SelectedEndPoint);
            }
        }

        /// <summary>
        /// Copies a predefined endpoint's settings into the editable properties. The endpoint is
        /// looked up again by URL in EndPoints, so one whose URL is not listed changes nothing
        /// beyond the selection.
        /// </summary>
        private void UpdateEndPointProperties(IRestApiEndPoint selectedEndPoint)
        {
            var foundEndpoint = this.EndPoints.FirstOrDefault(x => x.Url == selectedEndPoint.Url);

            if (foundEndpoint == null)
            {
                return;
            }

            // Assigned through the properties rather than the fields, so every bound control
            // refreshes.
            EndPoint = foundEndpoint.Url;
            RootTokenPath = foundEndpoint.RootJsonPath;
            EndPointApiHelpUrl = foundEndpoint.ApiHelpUrl;

            // Each parameter of the endpoint starts with an empty value, so values typed for the
            // previous endpoint are discarded when the user switches.
            var endpointParameters = new ObservableCollection<SocialEndpointParameterWithValue>();

            foreach (var param in foundEndpoint.Parameters)
            {
                endpointParameters.Add(
                    new SocialEndpointParameterWithValue(
                        param.Name,
                        string.Empty)
                {
                    Description = param.Description
                });
            }

            EndPointParameters = new ObservableCollection<SocialEndpointParameterWithValue>(endpointParameters);

            // Output columns are replaced only when the endpoint defines at least one. With zero,
            // the user's existing columns are kept.
            if (foundEndpoint.OutputColumns.Count > 0)
            {
                OutputColumns = new ObservableCollection<OutputColumn>(foundEndpoint.OutputColumns);
            }
        }

        public string EndPointApiHelpUrl
        {
            get
            {
                return _endPointApiHelpUrl;
            }
            set
            {
                _endPointApiHelpUrl = value;
                RaisePropertyChanged(() => EndPointApiHelpUrl);
            }
        }

        public int NumberOfSecondsBetweenRoundTrips
        {
            get
            {
                return _numberOfSecondsBetweenRoundTrips;
            }
            set
            {
                _numberOfSecondsBetweenRoundTrips = value;
                RaisePropertyChanged(() => NumberOfSecondsBetweenRoundTrips);
            }
        }

        public string EndPoint
        {
            get
            {
                return _endPoint;
            }
            set
            {
                _endPoint = value;
                RaisePropertyChanged(() => EndPoint);
            }
        }

        /// <summary>
        /// Gets or sets the selected connection manager.
        /// </summary>
        /// <value>The selected connection manager.</value>
        public ConnectionManagerWrapper SelectedConnectionManager
        {
            get
            {
                return _selectedConnectionManager;
            }
            set
            {
                // The flag is set by CreateConnectionManager. A value pushed in while the
                // connection dialog is open, for example by the SocialConnectionManagers change it
                // raises, is ignored.
                if (_isCreatingConnection)
                {
                    return;
                }

                // Picking the create-new entry opens the designer's create-connection flow and
                // selects its result instead of that entry. The result is the placeholder item, or
                // null, when nothing was created.
                if (value.Name == CreateNewConnectionManager)
                {
                    _selectedConnectionManager = CreateConnectionManager();
                }
                else
                {
                    _selectedConnectionManager = value;
                }

                RaisePropertyChanged(() => SelectedConnectionManager);
            }
        }

        /// <summary>
        /// Gets or sets the social connection managers.
        /// </summary>
        /// <value>The social connection managers.</value>
        public ObservableCollection<ConnectionManagerWrapper> SocialConnectionManagers
        {
            get
            {
                return _internalConnections;
            }
            set
            {
                _internalConnections = value;
                RaisePropertyChanged(() => SocialConnectionManagers);
            }
        }

        /// <summary>
        /// Gets or sets the output columns.
        /// </summary>
        /// <value>The output columns.</value>
        public ObservableCollection<OutputColumn> OutputColumns
        {
            get
            {
                return _outputColumns;
            }
            set
            {
                _outputColumns = value;
                RaisePropertyChanged(() => OutputColumns);
            }
        }

        /// <summary>
        /// Gets or sets the test results.
        /// </summary>
        /// <value>The test results.</value>
        public DataTable TestResults
        {
            get
            {
                return _testResults;
            }
            set
            {
                _testResults = value;
                RaisePropertyChanged(() => TestResults);
            }
        }

        public string RawDataResults
        {
            get
            {
                return _rawDataResults;
            }
            set
            {
                _rawDataResults = value;
                RaisePropertyChanged(() => RawDataResults);
            }
        }

        /// <summary>
        /// Gets the data types.
        /// </summary>
        /// <value>The data types.</value>
        public List<ListItem> DataTypes
        {
            get
            {
                // The first call builds the list from the DataType enum minus the types from
                // GetDataTypesToExclude; later calls return the same list.
                if (_dataTypes != null)
                {
                    return _dataTypes;
                }

                var excludedItems = GetDataTypesToExclude();
                _dataTypes = GetListOfItemsFromEnum(typeof(DataType), excludedItems);

                return _dataTypes;
            }
        }

        #endregion

        #region Connection Manager Methods

        /// <summary>
        /// Creates the connection manager.
        /// </summary>
        /// <returns></returns>
        private ConnectionManagerWrapper CreateConnectionManager()
        {
            try
            {
                _isCreatingConnection = true;

                // Asks the host for the SSIS designer's connection service. When it is
                // unavailable, control falls through to the placeholder return at the end.
                var svc = _serviceProvider.GetService(typeof(IDtsConnectionService)) as IDtsConnectionService;
                if (svc != null)
                {
                    // Requests a new manager of the same type used to build the list. A null or
                    // empty result means nothing was created.
                    var list = svc.CreateConnection("SocialOAuthConnectionTF");

                    if (list != null && list.Count > 0)
                    {
                        // Only the first created manager is used. Its wrapper is appended and the
                        // change is raised so the combo box shows it, then that wrapper is found
                        // again by ID and returned.
                        var connectionManager = list[0] as Microsoft.SqlServer.Dts.Runtime.ConnectionManager;
                        _internalConnections.Add(new ConnectionManagerWrapper(connectionManager));
                        RaisePropertyChanged(() => SocialConnectionManagers);

                        return _internalConnections.FirstOrDefault(x => x.ID == connectionManager.ID);
                    }

                    // Nothing was created, so the selection goes back to the placeholder entry, or
                    // null if the list has none.
                    return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                // Reset in finally so the SelectedConnectionManager setter works again even after
                // an exception, which the empty catch swallows.
                _isCreatingConnection = false;
            }


            return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
        }

        #endregion

        public RelayCommand<string> ViewApiDocumentCommand { get; private set; }

        /// <summary>
        /// Hands the URL to the operating system shell through Process.Start. A null or empty URL
        /// does nothing.
        /// </summary>
        private void ViewApiDocument(string helpUrl)
        {
            if (!string.IsNullOrEmpty(helpUrl))
            {
                Process.Start(helpUrl);
            }
        }

        public RelayCommand AddOutputCommand { get; private set; }

        public RelayCommand<OutputColumn> RemoveOutputCommand { get; private set; }

        /// <summary>
        /// Each new column starts as a 50-character Unicode string named NewColumn with no token
        /// path. Adding twice gives two columns with the same name, and preview then fails with an
        /// error message when it builds the table.
        /// </summary>
        private void AddOutput()
        {
            _outputColumns.Add(new OutputColumn
            {
                ColumnMetadata = string.Empty,
                LineageID = 0,
                DataType = DataType.DT_WSTR,
                Length = 50,
                Scale = 0,
                Precision = 0,
                Name = "NewColumn"
            });

            RaisePropertyChanged(() => OutputColumns);
        }

        private void RemoveOutput(OutputColumn output)
        {
            try
            {
                // Any answer other than Yes leaves the column in place. Errors from the dialog or
                // the removal are shown in an error dialog rather than thrown.
                if (_dialogService.ShowMessage(
                        "Are you sure you want to delete this output column?",
                        "Delete Output?",
                        System.Windows.Forms.MessageBoxButtons.YesNo) != System.Windows.Forms.DialogResult.Yes)
                {
                    return;
                }

                _outputColumns.Remove(output);
                RaisePropertyChanged(() => OutputColumns);
            }
            catch (Exception ex)
            {
                _dialogService.ShowErrorMessage(ex.Message, "Error occurred removing output");
            }
        }

        /// <summary>
        /// Gets the preview data command.
        /// </summary>
        /// <value>The preview data command.</value>
        public RelayCommand PreviewDataCommand { get; private set; }

        /// <summary>
        /// Gets the save command.
        /// </summary>
        /// <value>The save command.</value>
        public RelayCommand SaveCommand { get; private set; }

        #region IWizardFormViewModel

        /// <summary>
        /// Raised by Close, and directly by Save after a successful save.
        /// </summary>
        public event EventHandler RequestClose;

        /// <summary>
        /// Gets the close command.
        /// </summary>
        /// <value>The close command.</value>
        public ICommand CloseCommand
        {
            get
            {
                // Created on first access and then reused; CanClose always allows closing.
                return _closeCommand ?? (_closeCommand = new RelayCommand(Close, CanClose));
            }
        }

        /// <summary>
        /// Closes this instance.
        /// </summary>
        public virtual void Close()
        {
            // Raises RequestClose only when a handler is attached.
            if (RequestClose != null)
            {
                RequestClose(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Determines whether this instance can close.
        /// </summary>
        /// <returns><c>true</c> if this instance can close; otherwise, <c>false</c>.</returns>
        public virtual bool CanClose()
        {
            return true;
        }

        #endregion

        #region Private Methods
        /// <summary>
        /// Executes the preview.
        /// </summary>
        private void ExecutePreview()
        {
            // Preview needs a real manager. A null selection or the create-new entry stops it here
            // with a message and no fetch.
            if (SelectedConnectionManager == null || SelectedConnectionManager.Name == CreateNewConnectionManager)
            {
                _dialogService.ShowMessage("Please choose a connection manager", "Choose a connection manager.");
                return;
            }

            if (string.IsNullOrEmpty(EndPoint))
            {
                _dialogService.ShowMessage("Please enter an end point to preview", "Choose an end point.");
                return;
            }

            try
            {
                // Acquires the connection with no transaction. If it is not an ISocialConnection,
                // the cast throws and the catch below shows the error.
                var connection = (ISocialConnection)SelectedConnectionManager.Connection.AcquireConnection(null);
                // Only parameters with a non-empty value are sent; blank ones are left out of the
                // request entirely.
                var tempParams = _parameters.Where(x => !string.IsNullOrEmpty(x.Value.ToString())).ToList();

                var paramList = new List<SocialEndpointParameterWithValue>();

                foreach (var param in tempParams)
                {
                    // Works on clones so that substituting variables does not overwrite the bound
                    // parameter text, which keeps its variable references for saving.
                    var newParam = (SocialEndpointParameterWithValue)param.Clone();
                    newParam.Value = ReplaceVariableValue(param.Value.ToString(), _variables);
                    paramList.Add(newParam);
                }

                // The endpoint URL gets the same variable substitution as the parameter values.
                var endpoint = ReplaceVariableValue(_endPoint, _variables);
                var rawData = connection.GetStringFromEndPoint(endpoint, paramList);
                // Set before parsing, so the raw text is shown even when unpacking fails.
                RawDataResults = rawData;

                // Maps column name to token path for the columns that have one; for example, a
                // column Id with metadata id gives the entry Id to id. Columns without a path
                // still get a table column, just no entry here.
                var tokenDictionary = OutputColumns
                    .Where(y => y.ColumnMetadata != null && !string.IsNullOrEmpty(y.ColumnMetadata.ToString()))
                    .ToDictionary(x => x.Name, x => x.ColumnMetadata.ToString());

                var dataTable = new DataTable();

                foreach (var column in OutputColumns.Select(setting => new DataColumn(setting.Name)))
                {
                    dataTable.Columns.Add(column);
                }

                // The unpacker gets this map and the root token path. Each result is enumerated as
                // key/value pairs whose keys are used as table column names.
                var jsonParser = new JsonUnpacker(tokenDictionary, _rootTokenPath);
                var results = jsonParser.UnpackData(rawData);

                foreach (var res in results)
                {
                    var row = dataTable.NewRow();
                    foreach (var res2 in res)
                    {
                        // Null values become empty strings. A key that is not a column name makes
                        // the indexer throw, and the preview fails with a message.
                        row[res2.Key] = res2.Value ?? string.Empty;
                    }
                    dataTable.Rows.Add(row);
                }
                // Replaced only on success; after a failure the previous grid stays visible.
                TestResults = dataTable;
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage($"An error occurred while running the preview. Error was '{ex.Message}'", 
                    "Preview Failed");
            }
        }

        /// <summary>
        /// Validates this instance.
        /// </summary>
        /// <returns></returns>
        private string Validate()
        {
            // Collects one newline-terminated message per problem. An empty string means the form
            // is valid.
            var sb = string.Empty;

            // Here the placeholder entry counts as no selection, whereas ExecutePreview checks for
            // the create-new entry.
            if (SelectedConnectionManager == null || SelectedConnectionManager.Name == "<Select Connection Manager>")
            {
                sb += "Select a connection manager.\n";
            }

            if (string.IsNullOrEmpty(EndPoint))
            {
                sb += "API Endpoint cannot be empty.\n";
            }

            if (OutputColumns.Count == 0)
            {
                sb += "There are no Output Columns defined.\n";
            }

            // Appends the base class's per-column checks to the messages above.
            sb += ValidateOutputColumns(OutputColumns);

            return sb;
        }

        /// <summary>
        /// Saves this instance.
        /// </summary>
        private void Save()
        {
            try
            {
                var validate = Validate();

                if (!string.IsNullOrEmpty(validate))
                {
                    _dialogService.ShowMessage(validate, "Validation Failed");
                    return;
                }

                // Copies each column's ColumnMetadata into its Token Path custom property,
                // creating the property when it is missing, so the path is stored with the column.
                foreach (var outputCol in _outputColumns)
                {
                    var prop = outputCol.Properties.FirstOrDefault(x => x.Name == "Token Path");

                    if (prop == null)
                    {
                        prop = new CustomProperty() { Name = "Token Path" };
                        outputCol.Properties.Add(prop);
                    }

                    prop.Value = outputCol.ColumnMetadata;
                }

                // The four custom-property lookups use First, so a missing property throws. The
                // catch then shows the error and nothing is handed to the callback.
                _metaDataWrapper.Outputs.First().OutputColumns = _outputColumns;
                _metaDataWrapper.CustomProperties.First(x => x.Name == "Root Token Path").Value = RootTokenPath;
                _metaDataWrapper.CustomProperties.First(x => x.Name == "End Point").Value = EndPoint;

                // Saved as empty when no endpoint was chosen, which makes LoadProperties skip
                // restoring a selection.
                var selectedEndpoint = SelectedEndPoint == null
                                           ? string.Empty
                                           : SelectedEndPoint.Url;

                _metaDataWrapper.CustomProperties.First(x => x.Name == "Selected End Point").Value = selectedEndpoint;
                // Serialized in the same XML list form that LoadProperties deserializes.
                _metaDataWrapper.CustomProperties.First(x => x.Name == "End Point Parameters").Value =
                    ListToXmlSerializer.SerializeListObject(new List<SocialEndpointParameterWithValue>(EndPointParameters));

                // Flags the chosen manager before the whole list goes to the callback.
                SelectedConnectionManager.IsSelected = true;
                _saveMetaData(ref _metaDataWrapper, _internalConnections);
                RequestClose(null, null);
            }
            catch (Exception ex)
            {
                _dialogService.ShowErrorMessage(ex.Message, "Error Occurred");
            }
        }

        #endregion

        /// <summary>
        /// Callback type Save invokes; the wrapper is passed by reference, so the callee may swap
        /// the instance this view model holds.
        /// </summary>
        public delegate void SaveMetaData(ref IMetaDataWrapper wrapper, IEnumerable<ConnectionManagerWrapper> connections);
    }
}
