/*
 * A WPF view model for the editor form of the Twitter source component. The constructor checks its
 * dependencies, wraps the connection list and endpoint catalogue, then LoadProperties copies the
 * stored custom properties, output columns and runtime connection into backing fields. The user
 * picks an endpoint, which refills the URL, root path, parameters and possibly the columns.
 * ExecutePreview calls the connection, unpacks the JSON into a DataTable and shows it without
 * touching metadata. Save validates, writes every setting back into the metadata wrapper, hands it
 * to the SaveMetaData delegate and raises RequestClose.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Linq;
using System.Windows.Input;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.Components.Sources.Twitter;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;
using GarbeNix.TaskFactory.Components.UI.Sources.SocialBase;
using GarbeNix.TaskFactory.ConnectionManagers.SocialOAuth;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.Components.UI.Sources.Twitter.ViewModels
{
    public class TwitterSourceFormViewModel : SocialSourceBaseViewModel
    {
        /// <summary>
        /// Not readonly because Save passes it by ref to the SaveMetaData delegate, which may
        /// replace the wrapper with a new instance.
        /// </summary>
        private IMetaDataWrapper _metaDataWrapper;
        private readonly ITfDialogService _dialogService;
        private readonly IVariablesWrapper _variables;
        private readonly SaveMetaData _saveMetaData;
        private readonly IServiceProvider _serviceProvider;
        private RelayCommand _closeCommand;

        private DataTable _testResults;
        private string _endPoint = string.Empty;
        private TwitterSource.RootTokenTypeEnum _rootTokenType = TwitterSource.RootTokenTypeEnum.Object; 
        private string _rawDataResults;
        private string _rootTokenPath = string.Empty;
        private ObservableCollection<ConnectionManagerWrapper> _internalConnections;
        private ObservableCollection<OutputColumn> _outputColumns;
        private ObservableCollection<SocialEndpointParameterWithValue> _parameters;
        private ConnectionManagerWrapper _selectedConnectionManager;
        /// <summary>
        /// Set only while CreateConnectionManager runs; while true, the SelectedConnectionManager
        /// setter ignores every assignment.
        /// </summary>
        private bool isCreatingConnection;
        private List<ListItem> _tokenTypes;
        private List<ListItem> _dataTypes;
        private ObservableCollection<IRestApiEndPoint> _endPoints;
        private IRestApiEndPoint _selectedEndPoint;
        private string _endPointApiHelpUrl = string.Empty;
        /// <summary>
        /// Held without range checks; zero is the default when the stored property is absent.
        /// </summary>
        private int _numberOfSecondsBetweenRoundTrips;

        public TwitterSourceFormViewModel(IMetaDataWrapper metaData,
            IServiceProvider serviceProvider,
            ITfDialogService dialogService,
            IEnumerable<ConnectionManagerWrapper> connections,
            IRestApiConfiguration socialConfiguration,
            IVariablesWrapper variables,
            SaveMetaData saveMetaData)
        {
            // Every dependency is required; a null argument fails construction before any state is
            // set.
            if (metaData == null) throw new ArgumentNullException("metaData");
            if (serviceProvider == null) throw new ArgumentNullException("serviceProvider");
            if (dialogService == null) throw new ArgumentNullException("dialogService");
            if (connections == null) throw new ArgumentNullException("connections");
            if (socialConfiguration == null) throw new ArgumentNullException("socialConfiguration");
            if (variables == null) throw new ArgumentNullException("variables");
            if (saveMetaData == null) throw new ArgumentNullException("saveMetaData");

            _metaDataWrapper = metaData;
            _dialogService = dialogService;
            _variables = variables;
            _saveMetaData = saveMetaData;
            _serviceProvider = serviceProvider;

            // The connection list is built only for the "SocialOAuthConnectionTF" connection type,
            // the same type CreateConnectionManager asks the connection service to create.
            _internalConnections = BuildConnectionManagersCollection(connections, "SocialOAuthConnectionTF");

            SaveCommand = new RelayCommand(Save);
            // Preview can run only when EndPoint is non-empty; ExecutePreview repeats the check
            // because the command may be invoked directly.
            PreviewDataCommand = new RelayCommand(ExecutePreview, () => !string.IsNullOrEmpty(EndPoint));
            AddOutputCommand = new RelayCommand(AddOutput);
            RemoveOutputCommand = new RelayCommand<OutputColumn>(RemoveOutput);
            ViewApiDocumentCommand = new RelayCommand<string>(ViewApiDocument);

            // The catalogue is copied into a new collection so the form's list does not change the
            // configuration's own list.
            _endPoints = new ObservableCollection<IRestApiEndPoint>(socialConfiguration.EndPoints);

            // Runs last because it looks up the saved endpoint in EndPoints and the saved
            // connection in _internalConnections, so both must already exist.
            LoadProperties();
        }

        /// <summary>
        /// Fills backing fields directly rather than through the setters, so no change
        /// notifications fire and UpdateEndPointProperties never runs, which would otherwise blank
        /// the saved parameter values.
        /// </summary>
        private void LoadProperties()
        {
            // First() throws if the metadata has no outputs; only the first output's columns are
            // edited.
            _outputColumns = CreateOutputColumnsList(_metaDataWrapper.Outputs.First().OutputColumns);

            var selectedEndPointUrl = GetValueFromProperties<string>(_metaDataWrapper.CustomProperties, "Selected End Point", string.Empty);
            // The endpoint is matched by URL; if the saved URL is no longer in the catalogue,
            // SelectedEndPoint stays null and the help URL stays empty, while EndPoint below still
            // keeps the stored URL.
            if (!string.IsNullOrEmpty(selectedEndPointUrl))
            {
                var selectedEndPoint = EndPoints.FirstOrDefault(x => x.Url == selectedEndPointUrl);
                if (selectedEndPoint != null)
                {
                    _selectedEndPoint = selectedEndPoint;
                    _endPointApiHelpUrl = selectedEndPoint.ApiHelpUrl;
                }
            }

            _endPoint = GetValueFromProperties<string>(_metaDataWrapper.CustomProperties, "End Point", string.Empty);
            _rootTokenType = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Root Token Type", TwitterSource.RootTokenTypeEnum.Object);
            _rootTokenPath = GetValueFromProperties<string>(_metaDataWrapper.CustomProperties, "Root Token Path", string.Empty);
            _numberOfSecondsBetweenRoundTrips = GetValueFromProperties<int>(_metaDataWrapper.CustomProperties, "Number Of Seconds Between Round Trips", 0);
            // Parameters are stored as one XML string; an empty string means none were saved and
            // an empty collection is used.
            var parameters = GetValueFromProperties<string>(_metaDataWrapper.CustomProperties, "End Point Parameters", string.Empty);
            if (!string.IsNullOrEmpty(parameters))
            {
                _parameters = new ObservableCollection<SocialEndpointParameterWithValue>(ListToXmlSerializer.DeserializeListObject<SocialEndpointParameterWithValue>(parameters));
                // Descriptions are refreshed from the catalogue by parameter name, so a saved
                // parameter the endpoint no longer defines keeps its deserialized description, and
                // its value is never altered.
                if (_selectedEndPoint != null)
                {
                    foreach (var param in _parameters)
                    {
                        var endpointParameterValue = _selectedEndPoint.Parameters.FirstOrDefault(x => x.Name == param.Name);
                        if (endpointParameterValue != null)
                        {
                            param.Description = endpointParameterValue.Description;
                        }
                    }
                }
            }
            else
            {
                _parameters = new ObservableCollection<SocialEndpointParameterWithValue>();
            }
            // The saved connection is found through the runtime connection named
            // "SOCIALOAUTHCONNECTION"; if it is missing or its ID matches no wrapper, no
            // connection is preselected.
            var runtimeConnection = _metaDataWrapper.RuntimeConnections.FirstOrDefault(x => x.Name == "SOCIALOAUTHCONNECTION");
            string connectionManagerId = runtimeConnection == null ? string.Empty : runtimeConnection.ConnectionManagerID;

            if (!string.IsNullOrEmpty(connectionManagerId))
            {
                _selectedConnectionManager = _internalConnections.FirstOrDefault(x => x.ID == connectionManagerId);
            }
        }

        public ObservableCollection<IRestApiEndPoint> EndPoints
        {
            get { return _endPoints; }
            set
            {
                _endPoints = value;
                // Notifies EndPointParameters, not EndPoints.
                RaisePropertyChanged(() => EndPointParameters);
            }
        }

        public ObservableCollection<SocialEndpointParameterWithValue> EndPointParameters
        {
            get { return _parameters; }
            set
            {
                _parameters = value;
                RaisePropertyChanged(() => EndPointParameters);
            }
        }

        public string RootTokenPath
        {
            get { return _rootTokenPath; }
            set
            {
                _rootTokenPath = value;
                RaisePropertyChanged(() => RootTokenPath);
            }
        }

        public IRestApiEndPoint SelectedEndPoint
        {
            get { return _selectedEndPoint; }
            set
            {
                // Assigning an endpoint replaces the URL, root path, help URL and parameters, so
                // any values the user typed for the previous endpoint are lost.
                _selectedEndPoint = value;
                RaisePropertyChanged(() => SelectedEndPoint);

                UpdateEndPointProperties(SelectedEndPoint);
            }
        }

        /// <summary>
        /// Resolves the endpoint again by URL from EndPoints and quietly does nothing when it is
        /// not found.
        /// </summary>
        private void UpdateEndPointProperties(IRestApiEndPoint selectedEndPoint)
        {
            // lookup the selected END point again
            var endPoint = EndPoints.FirstOrDefault(x => x.Url == selectedEndPoint.Url);
            if (endPoint == null) return;

            EndPoint = endPoint.Url;
            RootTokenPath = endPoint.RootJsonPath;
            EndPointApiHelpUrl = endPoint.ApiHelpUrl;

            // Each catalogue parameter becomes an entry with an empty value and the catalogue's
            // description; for example an endpoint with parameters "count" and "q" yields two
            // blank entries.
            var parameters = new ObservableCollection<SocialEndpointParameterWithValue>();
            foreach (var parameter in endPoint.Parameters)
                parameters.Add(new SocialEndpointParameterWithValue(parameter.Name, string.Empty) { Description = parameter.Description });
            EndPointParameters = new ObservableCollection<SocialEndpointParameterWithValue>(parameters);

            // Columns are replaced only when the endpoint defines some; an endpoint with zero
            // columns keeps whatever columns the user already has.
            if (endPoint.OutputColumns.Count > 0)
            {
                OutputColumns = new ObservableCollection<OutputColumn>(endPoint.OutputColumns);
            }
        }

        public string EndPointApiHelpUrl
        {
            get { return _endPointApiHelpUrl; }
            set
            {
                _endPointApiHelpUrl = value;
                RaisePropertyChanged(() => EndPointApiHelpUrl);
            }
        }

        public int NumberOfSecondsBetweenRoundTrips
        {
            get { return _numberOfSecondsBetweenRoundTrips; }
            set
            {
                _numberOfSecondsBetweenRoundTrips = value;
                RaisePropertyChanged(() => NumberOfSecondsBetweenRoundTrips);
            }
        }

        public string EndPoint
        {
            get { return _endPoint; }
            set
            {
                _endPoint = value;
                RaisePropertyChanged(() => EndPoint);
            }
        }

        public TwitterSource.RootTokenTypeEnum RootTokenType
        {
            get { return _rootTokenType; }
            set
            {
                _rootTokenType = value;
                RaisePropertyChanged(() => RootTokenType);
            }
        }

        /// <summary>
        /// When the special create-new entry is chosen, a connection is created interactively and
        /// the new wrapper (or the placeholder) becomes the selection instead of the chosen entry.
        /// </summary>
        public ConnectionManagerWrapper SelectedConnectionManager
        {
            get { return _selectedConnectionManager; }
            set
            {
                // Creating a connection adds to _internalConnections, and any selection pushed
                // back during that time is dropped here so the setter does not re-enter itself.
                if (isCreatingConnection) return;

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

        public ObservableCollection<ConnectionManagerWrapper> SocialConnectionManagers
        {
            get { return _internalConnections; }
            set
            {
                _internalConnections = value;
                RaisePropertyChanged(() => SocialConnectionManagers);
            }
        }

        public ObservableCollection<OutputColumn> OutputColumns
        {
            get { return _outputColumns; }
            set
            {
                _outputColumns = value;
                RaisePropertyChanged(() => OutputColumns);
            }
        }

        public DataTable TestResults
        {
            get { return _testResults; }
            set
            {
                _testResults = value;
                RaisePropertyChanged(() => TestResults);
            }
        }

        public string RawDataResults
        {
            get { return _rawDataResults; }
            set
            {
                _rawDataResults = value;
                RaisePropertyChanged(() => RawDataResults);
            }
        }

        /// <summary>
        /// Built once from the root token enum with nothing excluded, then cached.
        /// </summary>
        public List<ListItem> TokenTypes
        {
            get
            {
                if (_tokenTypes == null)
                {
                    _tokenTypes = GetListOfItemsFromEnum(typeof(TwitterSource.RootTokenTypeEnum), null);
                }

                return _tokenTypes;
            }
        }

        /// <summary>
        /// Built once from the DataType enum minus the types returned by GetDataTypesToExclude,
        /// then cached.
        /// </summary>
        public List<ListItem> DataTypes
        {
            get
            {
                if (_dataTypes != null)
                {
                    return _dataTypes;
                }

                var exclusionList = GetDataTypesToExclude();
                _dataTypes = GetListOfItemsFromEnum(typeof(DataType), exclusionList);
                return _dataTypes;
            }
        }

        /// <summary>
        /// Returns the new connection's wrapper when one is created; on cancel, on a missing
        /// connection service or on any exception it returns the "&lt;Select Connection
        /// Manager&gt;" entry, which may be null if that entry is absent.
        /// </summary>
        private ConnectionManagerWrapper CreateConnectionManager()
        {
            try
            {
                // Set before the service shows its dialog and cleared in finally, so the guard is
                // lifted even when creation throws.
                isCreatingConnection = true;
                var svc = _serviceProvider.GetService(typeof(IDtsConnectionService)) as IDtsConnectionService;
                if (svc != null)
                {
                    // The service may return several connections; only the first is wrapped and
                    // added.
                    var results = svc.CreateConnection("SocialOAuthConnectionTF");

                    if (results != null && results.Count > 0)
                    {
                        var cm = results[0] as ConnectionManager;
                        _internalConnections.Add(new ConnectionManagerWrapper(cm));
                        RaisePropertyChanged(() => SocialConnectionManagers);
                        // Looked up by ID so the returned instance is the one held in the bound
                        // collection.
                        return _internalConnections.FirstOrDefault(x => x.ID == cm.ID);
                    }

                    return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                isCreatingConnection = false;
            }

            return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
        }

        public RelayCommand<string> ViewApiDocumentCommand { get; private set; }

        /// <summary>
        /// Process.Start hands the URL to the shell, which opens it in the default handler; a null
        /// or empty URL does nothing.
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
        /// Adds a Unicode string column of length 50 named "NewColumn"; adding twice gives two
        /// columns with the same name, which later makes the preview converter dictionary fail.
        /// </summary>
        private void AddOutput()
        {
            _outputColumns.Add(new OutputColumn()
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

        /// <summary>
        /// The column is removed only when the user answers Yes; any failure is shown as an error
        /// dialog rather than thrown.
        /// </summary>
        private void RemoveOutput(OutputColumn output)
        {
            try
            {
                const string Message = "Are you sure you want to delete this output column?";
                const string Caption = "Delete Output?";
                if (_dialogService.ShowMessage(Message, Caption, System.Windows.Forms.MessageBoxButtons.YesNo) ==
                    System.Windows.Forms.DialogResult.Yes)
                {
                    _outputColumns.Remove(output);
                    RaisePropertyChanged(() => OutputColumns);
                }
            }
            catch (Exception excep)
            {
                _dialogService.ShowErrorMessage(excep.Message, "Error occurred removing output");
            }
        }

        public RelayCommand PreviewDataCommand { get; private set; }  
        public RelayCommand SaveCommand { get; private set; }

        /// <summary>
        /// Created lazily on first read and then reused.
        /// </summary>
        public ICommand CloseCommand
        {
            get { 
                return (_closeCommand ?? (_closeCommand = new RelayCommand(Close, CanClose)));
            }
        }

        /// <summary>
        /// Takes the wrapper by ref so the receiver can swap in a different wrapper, which Save
        /// then holds in _metaDataWrapper.
        /// </summary>
        public delegate void SaveMetaData(ref IMetaDataWrapper wrapper, IEnumerable<ConnectionManagerWrapper> connections);

        public event EventHandler RequestClose;

        /// <summary>
        /// Raises RequestClose only when a handler is attached.
        /// </summary>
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

        /// <summary>
        /// Runs the request against the live connection and shows both the raw text and a table;
        /// the component metadata is not changed.
        /// </summary>
        private void ExecutePreview()
        {
            // The create-new entry is rejected here, but the "<Select Connection Manager>"
            // placeholder is not checked until Validate.
            if (SelectedConnectionManager == null ||
                SelectedConnectionManager.Name == CreateNewConnectionManager)
            {
                _dialogService.ShowMessage("Please choose a connection manager",
                    "Choose a connection manager.");

                return;
            }

            if (string.IsNullOrEmpty(EndPoint))
            {
                _dialogService.ShowMessage("Please enter an end point to preview",
                    "Choose an end point.");
                return;
            }

            try
            {
                var cm = (ISocialConnection)SelectedConnectionManager.Connection.AcquireConnection(null);
                // Only parameters with a non-empty value are sent; for example five parameters of
                // which two are blank send three.
                var parameters = _parameters.Where(x => !string.IsNullOrEmpty(x.Value.ToString())).ToList();
                var convertedParameters = new List<SocialEndpointParameterWithValue>();
                foreach (var param in parameters)
                {
                    // Clones are sent so the variable substitution does not overwrite the values
                    // shown in the form.
                    var clone = (SocialEndpointParameterWithValue)param.Clone();
                    clone.Value = ReplaceVariableValue(param.Value.ToString(), _variables);
                    convertedParameters.Add(clone);
                }

                var result = cm.GetStringFromEndPoint(ReplaceVariableValue(_endPoint, _variables), convertedParameters);
                RawDataResults = result;
                // Maps column name to its token path, for columns that have one; two such columns
                // with the same name make ToDictionary throw, which ends in the Preview Failed
                // dialog.
                var converters = OutputColumns.Where(y => y.ColumnMetadata != null &&
                                                         !string.IsNullOrEmpty(y.ColumnMetadata.ToString()))
                    .ToDictionary(x => x.Name, x => x.ColumnMetadata.ToString());

                // One text column per output column, in the same order, whatever the declared data
                // type.
                var table = new DataTable();
                foreach (var column in OutputColumns.Select(setting => new DataColumn(setting.Name)))
                {
                    table.Columns.Add(column);
                }

                var unpacker = new JsonUnpacker(converters, RootTokenPath);
                var data = unpacker.UnpackData(result);
                foreach (var row in data)
                {
                    var dataRow = table.NewRow();
                    foreach (var item in row)
                    {
                        // Null values become empty strings; a key that matches no column name
                        // throws and is reported by the catch below.
                        dataRow[item.Key] = (item.Value ?? string.Empty);
                    }

                    table.Rows.Add(dataRow);
                }

                TestResults = table;
            }
            catch (Exception excep)
            {
                _dialogService.ShowMessage(string.Format("An error occurred while running the preview. Error was '{0}'", excep.Message),
                    "Preview Failed");
            }
        }

        /// <summary>
        /// Collects every problem rather than stopping at the first, one per line; for example no
        /// connection plus an empty endpoint gives two lines, and an empty result means valid.
        /// </summary>
        private string Validate()
        {
            string result = string.Empty;

            if (SelectedConnectionManager == null || SelectedConnectionManager.Name == "<Select Connection Manager>") result += "Select a connection manager.\n";
            if (string.IsNullOrEmpty(EndPoint)) result += "API Endpoint cannot be empty.\n";
            if (OutputColumns.Count == 0) result += "There are no Output Columns defined.\n";
            // Whatever the shared column check returns is appended as is, so it must also use the
            // empty-string-means-valid rule.
            result += ValidateOutputColumns(OutputColumns);

            return result;
        }

        /// <summary>
        /// Nothing is written unless validation passes; exceptions, such as a required custom
        /// property being absent, are shown in an error dialog and the form stays open.
        /// </summary>
        private void Save()
        {
            try
            {
                var validateResult = Validate();
                if (!string.IsNullOrEmpty(validateResult))
                {
                    _dialogService.ShowMessage(validateResult, "Validation Failed");
                    return;
                }
                // Each column's ColumnMetadata is copied into its "Token Path" property, adding
                // the property when the column lacks it.
                foreach (var myColumn in _outputColumns)
                {
                    var existingProperty = myColumn.Properties.FirstOrDefault(x => x.Name == "Token Path");
                    if (existingProperty == null)
                    {
                        existingProperty = new CustomProperty() { Name = "Token Path" };
                        myColumn.Properties.Add(existingProperty);
                    }

                    existingProperty.Value = myColumn.ColumnMetadata;
                }

                _metaDataWrapper.Outputs.First().OutputColumns = _outputColumns;

                // First() throws if any of these named properties does not exist on the component.
                _metaDataWrapper.CustomProperties.First(x => x.Name == "Root Token Type").Value = RootTokenType;
                _metaDataWrapper.CustomProperties.First(x => x.Name == "Root Token Path").Value = RootTokenPath;
                _metaDataWrapper.CustomProperties.First(x => x.Name == "End Point").Value = EndPoint;
                // An empty string is stored when no catalogue endpoint is selected, so
                // LoadProperties later skips the endpoint lookup.
                var selectedEndPoint = (SelectedEndPoint == null) ? string.Empty : SelectedEndPoint.Url;
                _metaDataWrapper.CustomProperties.First(x => x.Name == "Selected End Point").Value = selectedEndPoint;
                _metaDataWrapper.CustomProperties.First(x => x.Name == "Number Of Seconds Between Round Trips").Value = _numberOfSecondsBetweenRoundTrips;
                // Serialized with the same serializer LoadProperties uses to read it back.
                _metaDataWrapper.CustomProperties.First(x => x.Name == "End Point Parameters").Value = ListToXmlSerializer.SerializeListObject(new List<SocialEndpointParameterWithValue>(_parameters));

                // Flags the chosen wrapper so the save delegate can tell which connection in the
                // full list is the selected one.
                SelectedConnectionManager.IsSelected = true;

                _saveMetaData(ref _metaDataWrapper, _internalConnections);

                // Called without a null check, unlike Close.
                RequestClose(this, EventArgs.Empty);
            }
            catch (Exception excep)
            {
                _dialogService.ShowErrorMessage(excep.Message, "Error Occurred");
            }
        }
    }
}
