/*
 * Backs a design form for a Marketo REST source component. It loads the component's saved custom
 * properties, output columns and runtime connection into editable state, lets the user pick a
 * configured endpoint, fill its parameters and derive output columns from a Marketo describe call,
 * then writes everything back. Setting SelectedEndPoint rebuilds the endpoint URL, parameters and
 * columns, putting in the REST id taken from the selected connection manager's RestApiUrl. Preview
 * and refresh acquire an IRestConnection from that manager, call the endpoint and unpack the JSON
 * with JsonUnpacker. Save validates, writes named custom properties, hands the metadata and
 * connections to the SaveMetaData callback and raises RequestClose.
 */
namespace GarbeNix.TaskFactory.Components.UI.Sources.Marketo.ViewModels
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Data;
    using System.Diagnostics;
    using System.Globalization;
    using System.Linq;
    using System.Text;
    using System.Text.RegularExpressions;
    using System.Windows;
    using System.Windows.Forms;
    using System.Windows.Input;

    using GalaSoft.MvvmLight.Command;
    using GalaSoft.MvvmLight.Messaging;

    using Microsoft.SqlServer.Dts.Runtime.Design;
    using Microsoft.SqlServer.Dts.Runtime;
    using Microsoft.SqlServer.Dts.Runtime.Wrapper;

    using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;
    using GarbeNix.TaskFactory.Components.UI.Sources.Marketo.Models;
    using GarbeNix.TaskFactory.Components.UI.Sources.SocialBase;
    using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
    using GarbeNix.TaskFactory.Models;
    using ConnectionManagerWrapper = GarbeNix.TaskFactory.ConnectionManagerWrapper;

    /// <summary>
    /// Holds the form state; most properties raise change notifications through the base view model
    /// so bound controls refresh.
    /// </summary>
    public class MarketoSourceFormViewModel : SocialSourceBaseViewModel
    {

        #region Fields
        /// <summary>
        /// Raised by Close and at the end of a successful Save so the hosting window can shut.
        /// </summary>
        public event EventHandler RequestClose
            ;

        /// <summary>
        /// Callback that persists the edited metadata; the wrapper is passed by ref, so the callee
        /// may replace the instance this view model holds.
        /// </summary>
        public delegate void SaveMetaData(
            ref IMetaDataWrapper wrapper,
            IEnumerable<ConnectionManagerWrapper> connections);

        /// <summary>
        /// Metadata being edited; LoadProperties reads it and Save writes it. It is handed to the
        /// SaveMetaData callback by ref.
        /// </summary>
        private IMetaDataWrapper _metaDataWrapper;
        /// <summary>
        /// Resolved endpoint URL used for preview and save, with the REST id already put in when a
        /// connection was available.
        /// </summary>
        private string _endPoint = String.Empty;
        private string _rootTokenPath = String.Empty;
        private DataTable _testResults;
        private string _endPointApiHelpUrl = string.Empty;
        private readonly ITfDialogService _dialogService;
        private string _rawDataResults;
        private ObservableCollection<ConnectionManagerWrapper> _internalConnections;
        private readonly GarbeNix.TaskFactory.Models.IVariablesWrapper _variables;
        private readonly SaveMetaData _saveMetaData;
        private readonly IServiceProvider _serviceProvider;
        /// <summary>
        /// The very collection bound to the form; AddOutput and RemoveOutput change it in place,
        /// while endpoint changes replace it.
        /// </summary>
        private ObservableCollection<OutputColumn> _outputColumns;
            /// <summary>
            /// Created lazily by CloseCommand on first access.
            /// </summary>
            private RelayCommand _closeCommand;
            private ObservableCollection<EndpointParameterWithValue> _parameters;
        private ConnectionManagerWrapper _selectedConnectionManager;
        /// <summary>
        /// True only while CreateConnectionManager runs; the SelectedConnectionManager setter
        /// ignores assignments during that window.
        /// </summary>
        private bool _isCreatingConnection;
        /// <summary>
        /// Cached on first read of DataTypes and never rebuilt.
        /// </summary>
        private List<ListItem> _dataTypes;
        private ObservableCollection<GarbeNix.TaskFactory.Models.IRestApiEndPoint> _endPoints;
        private  GarbeNix.TaskFactory.Models.IRestApiEndPoint _selectedEndPoint;
        private bool _usesPagingToken;
        private string _urlCalled = String.Empty;
        private string _pagingTokenVariable = String.Empty;
        /// <summary>
        /// Read from and saved to the "Round Trip Pause In Seconds" custom property; defaults to 0
        /// when that property has no value.
        /// </summary>
        private int _roundTripPauseInSeconds;
        #endregion

        #region Constructors
        public MarketoSourceFormViewModel(
            IMetaDataWrapper metaData,
            IServiceProvider serviceProvider,
            ITfDialogService dialogService,
            IEnumerable<ConnectionManagerWrapper> connections,
            GarbeNix.TaskFactory.Models.IRestApiConfiguration restApiEndpointsConfiguration,
            GarbeNix.TaskFactory.Models.IVariablesWrapper variables,
            SaveMetaData saveMetaData)
        {
            // Every dependency is required; a null argument fails construction before any state is
            // set.
            if (metaData == null) throw new ArgumentNullException("metaData");
            if (serviceProvider == null) throw new ArgumentNullException("serviceProvider");
            if (dialogService == null) throw new ArgumentNullException("dialogService");
            if (connections == null) throw new ArgumentNullException("connections");
            if (restApiEndpointsConfiguration == null) throw new ArgumentNullException("restApiEndpointsConfiguration");
            if (variables == null) throw new ArgumentNullException("variables");
            if (saveMetaData == null) throw new ArgumentNullException("saveMetaData");

            _metaDataWrapper = metaData;
            _dialogService = dialogService;
            _variables = variables;
            _saveMetaData = saveMetaData;
            _serviceProvider = serviceProvider;

            // Keeps only connection managers of the Marketo creation type in the list the form
            // binds to.
            _internalConnections =
                BuildConnectionManagersCollection(connections, "MarketoConnectionManagerTF");

            SaveCommand = new RelayCommand(Save);
            // The preview button is enabled only while EndPoint holds text; the refresh button
            // below is enabled only once an endpoint is selected.
            PreviewDataCommand = new RelayCommand(ExecutePreview, () => !String.IsNullOrEmpty(EndPoint));
            AddOutputCommand = new RelayCommand(AddOutput);
            RemoveOutputCommand = new RelayCommand<OutputColumn>(RemoveOutput);
            ViewApiDocumentCommand = new RelayCommand<string>(ViewApiDocument);
            RefreshMetadataCommand = new RelayCommand(RefreshMetadata, () => SelectedEndPoint != null);

            // Must be filled before LoadProperties runs, because LoadProperties finds the saved
            // endpoint by searching EndPoints.
            _endPoints = new ObservableCollection<IRestApiEndPoint>(restApiEndpointsConfiguration.EndPoints);

            LoadProperties();
        }
        /// <summary>
        /// Restores saved state by writing backing fields directly instead of properties. This
        /// keeps the SelectedEndPoint setter from running UpdateEndPointProperties, which would
        /// replace the saved columns and parameters with endpoint defaults.
        /// </summary>
        private void LoadProperties()
        {
            // Only the first output of the component is edited; its columns are copied into the
            // form's collection.
            _outputColumns = CreateOutputColumnsList(_metaDataWrapper.Outputs.First().OutputColumns);
            // The saved endpoint is matched by exact Url. If nothing matches, no endpoint is
            // selected, but the saved URL, columns and parameters are still restored below.
            var selectedEndPointUrl = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Selected End Point", string.Empty);
            if (!string.IsNullOrEmpty(selectedEndPointUrl))
            {
                var selectedEndPoint = EndPoints.FirstOrDefault(x => x.Url == selectedEndPointUrl);

                if (selectedEndPoint != null)
                {
                    _selectedEndPoint = selectedEndPoint;
                    _endPointApiHelpUrl = selectedEndPoint.ApiHelpUrl;
                var marketoEndPoint = _selectedEndPoint as MarketoApiEndPoint;
                    // Relies on the configured endpoint being a MarketoApiEndPoint to read its
                    // paging-token flag.
                    _usesPagingToken = marketoEndPoint.UsesPagingToken;
                }
            }

            _endPoint = GetValueFromProperties(_metaDataWrapper.CustomProperties, "End Point", string.Empty);
            _rootTokenPath = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Root Token Path", string.Empty);
            _pagingTokenVariable = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Paging Token Variable", string.Empty);
            _roundTripPauseInSeconds = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Round Trip Pause In Seconds", 0);
            
            var parameterXml =
              GetValueFromProperties(_metaDataWrapper.CustomProperties, "End Point Parameters", string.Empty);

            if (!string.IsNullOrEmpty(parameterXml))
            {
            // Saved parameters come back from the XML written by Save, so their values survive
            // reopening the form.
            _parameters = new ObservableCollection<EndpointParameterWithValue>(ListToXmlSerializer.DeserializeListObject<EndpointParameterWithValue>(parameterXml));

                if (_selectedEndPoint != null)
                {
                    // Descriptions are refreshed from the current endpoint definition by parameter
                    // name; a saved parameter the endpoint no longer lists keeps whatever
                    // description was deserialized.
                    foreach (var param in _parameters)
                    {
                        var endPointParam  = _selectedEndPoint.Parameters.FirstOrDefault(x => x.Name == param.Name);
                        if (endPointParam != null )
                        {
                            param.Description = endPointParam.Description;
                        }
                    }
                }
                
            }
            else
            {
                _parameters = new ObservableCollection<EndpointParameterWithValue>();
            }

            // The component's runtime connection named "MarketoConnection" links to a manager by
            // ID. When there is no such connection or no matching ID, SelectedConnectionManager
            // stays null and Validate reports it.
            var connection = _metaDataWrapper.RuntimeConnections.FirstOrDefault(x => x.Name == "MarketoConnection");
            var connectionManagerId = (connection == null) ? string.Empty : connection.ConnectionManagerID;

            if (!String.IsNullOrEmpty(connectionManagerId))
            {           
                _selectedConnectionManager =
                    _internalConnections.FirstOrDefault(x => x.ID == connectionManagerId);
            }
        }
        #endregion
        #region Public Properties
        public int RoundTripPauseInSeconds
        {
            get { return _roundTripPauseInSeconds; }
            set
            {
                // Skips the change notification when the value is unchanged.
                if (_roundTripPauseInSeconds == value) return;
                _roundTripPauseInSeconds = value;
                RaisePropertyChanged("RoundTripPauseInSeconds");
            }
        }


        public ObservableCollection<IRestApiEndPoint> EndPoints
        {
            get { return _endPoints; }
            set
            {
                _endPoints = value;
                RaisePropertyChanged(() => EndPoints);
            }
        }

        public ObservableCollection<EndpointParameterWithValue> EndPointParameters
        {
            get { return _parameters; }
            set
            {
                _parameters = value;
                RaisePropertyChanged(() => EndPointParameters);
            }
        }

        /// <summary>
        /// Lists only DateTime-typed package variables, since GetPagingToken converts the chosen
        /// variable's value to a DateTime.
        /// </summary>
        public List<string> PagingTokenVariables
        {
            get
            {
                return _variables.Variables.Where(x => x.DataType == TypeCode.DateTime)
                                          .Select(variable => variable.Name)
                                          .ToList();
            }
        }

        public string PagingTokenVariable
        {
            get { return _pagingTokenVariable; }
            set
            {
                _pagingTokenVariable = value;
                RaisePropertyChanged(() => PagingTokenVariable);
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

        /// <summary>
        /// Every assignment, even of the same endpoint, runs UpdateEndPointProperties and so
        /// discards current columns and parameter values.
        /// </summary>
        public IRestApiEndPoint SelectedEndPoint
        {
            get { return _selectedEndPoint; }
            set
            {
                _selectedEndPoint = value;
                RaisePropertyChanged(() => SelectedEndPoint);
                UpdateEndPointProperties(SelectedEndPoint);
            }
        }

        /// <summary>
        /// Expects a MarketoApiEndPoint; a missing SelectedConnectionManager or a null Connection
        /// only skips the REST id substitution.
        /// </summary>
        private void UpdateEndPointProperties(IRestApiEndPoint selectedEndPoint)
        {
            // Rebuilds URL, root path, help link, parameters and columns from the endpoint
            // definition. Output columns come first from the live describe call, then from the
            // endpoint's static column list, otherwise empty.
            var marketoEndPoint = selectedEndPoint as MarketoApiEndPoint;

            // Cleared first, so an early return below leaves the form with no columns.
            OutputColumns = new ObservableCollection<OutputColumn>();

            // The endpoint is looked up again in EndPoints by Url; one not in the list stops the
            // update here.
            var endPoint = EndPoints.FirstOrDefault(x => x.Url == selectedEndPoint.Url);
            if (endPoint == null) return;

            EndPoint = endPoint.Url;

            // With no manager, or a manager without a RestApiUrl, EndPoint keeps the raw template
            // URL.
            var manager = SelectedConnectionManager == null ? null : SelectedConnectionManager.Connection;
            if (manager != null)
            {
                var restApiUrl = manager.Properties["RestApiUrl"].GetValue(manager).ToString();
                if (!string.IsNullOrEmpty(restApiUrl))
                {
                    EndPoint = GetEndPointFromConnectionManager(EndPoint, restApiUrl);
                }
            }

            RootTokenPath = endPoint.RootJsonPath;
            EndPointApiHelpUrl = endPoint.ApiHelpUrl;

            // Parameters restart with empty values; only name, required flag and description come
            // from the definition.
            var parameters = new ObservableCollection<EndpointParameterWithValue>();
            foreach (var parameter in endPoint.Parameters)
            {
                parameters.Add(new EndpointParameterWithValue(parameter.Name, string.Empty, parameter.Required){Description = parameter.Description});
            }
            EndPointParameters = new ObservableCollection<EndpointParameterWithValue>(parameters);

            // A non-empty describe URL means columns can be read from Marketo; this needs a
            // working connection, otherwise an empty list comes back.
            if (!string.IsNullOrEmpty(marketoEndPoint.DescribeEndPoint))
            {
                OutputColumns = GetOutputColumnsFromMarketo(marketoEndPoint);
            }

            if (OutputColumns == null || OutputColumns.Count == 0)
            {
                if (endPoint.OutputColumns.Count > 0)
                {
                    OutputColumns = new ObservableCollection<OutputColumn>(endPoint.OutputColumns);
                }
            }

            if (OutputColumns == null)
            {
                OutputColumns = new ObservableCollection<OutputColumn>();
            }
            // When the endpoint takes a "fields" parameter, it is filled from the columns'
            // metadata. Columns with metadata "email" and "firstName" give the value
            // "email,firstName".
            var param = EndPointParameters.FirstOrDefault(x => x.Name == "fields");
            if (param != null)
            {
                param.Value = string.Join(",",OutputColumns.Select(x => x.ColumnMetadata.ToString()));
            }

            UsesPagingToken = marketoEndPoint.UsesPagingToken;
        }

        private string GetEndPointFromConnectionManager(string endPoint, string url)
        {
            // The character class has no dot, so the capture stops at the first dot of the host
            // name.
            var pattern = @"http[s]?://([0-9a-zA-Z\-_]+)";
            var regx = new Regex(pattern);
            var matches = regx.Matches(url);
            if (matches.Count > 0)
            {
                var match = matches[0].Groups[1].Value;
                endPoint = endPoint.Replace("YOUR_REST_ID", match);
                return endPoint;
            }

            // When the url does not match the pattern, the connection's url itself is returned
            // rather than the endpoint.
            return url;
        }


        /// <summary>
        /// Returns an empty collection when no connection can be had (GetConnection has already
        /// shown a message) or the manager has no RestApiUrl.
        /// </summary>
        private ObservableCollection<OutputColumn> GetOutputColumnsFromMarketo(MarketoApiEndPoint endPoint)
        {
            var columns = new ObservableCollection<OutputColumn>();
            var connection = GetConnection();
            if (connection == null)
            {
                return columns;
            }

            var manager = SelectedConnectionManager.Connection;
            var url = manager.Properties["RestApiUrl"].GetValue(manager).ToString();
            if (string.IsNullOrEmpty(url))
            {
                return columns;
            }

            // REST id and variable references are put into the describe URL, and the result is
            // written back onto the endpoint object. Later calls then see the resolved URL, and
            // the Replace of the placeholder has nothing left to change.
            var describeEndPoint = ReplaceVariableValue(GetEndPointFromConnectionManager(endPoint.DescribeEndPoint, url), _variables);
            endPoint.DescribeEndPoint = describeEndPoint;

            var jsonResult = connection.GetStringFromEndPoint(endPoint.DescribeEndPoint, new List<EndpointParameterWithValue>());
            // Each unpacked row is a dictionary keyed by the query names, which is why the loop
            // reads "dataType", "displayName", "length" and "token".
            var unpacker = new JsonUnpacker(GetOutputColumnQueries(endPoint), endPoint.DescribeEndPointRootJson);

            var rows = unpacker.UnpackData(jsonResult);

            foreach (var row in rows)
            {
                var type = ConvertMarketoTypeToDataType(row["dataType"].ToString());
                // Fields of Marketo type "reference" map to DT_NULL and are left out of the
                // columns.
                if (type == DataType.DT_NULL) continue;

                var column = new OutputColumn
                {
                    Name = row["displayName"].ToString(), 
                    DataType = type
                };

                // Only DT_WSTR columns take a length from the describe data; other types keep the
                // OutputColumn default.
                if (column.DataType == DataType.DT_WSTR)
                {
                    column.Length = Convert.ToInt32(row["length"]);
                }
                // The field token becomes the column's metadata, which Save later stores as the
                // column's "Token Path".
                column.ColumnMetadata = row["token"].ToString();
                columns.Add(column);
            }

            return columns;
        }

        /// <summary>
        /// Maps a Marketo field type name to a data flow type. The match is exact and
        /// case-sensitive, so any unlisted or differently cased name falls to DT_WSTR.
        /// </summary>
        private static DataType ConvertMarketoTypeToDataType(string marketoType)
        {
            switch (marketoType)
            {
                case "string":
                case "url":
                case "phone":
                case "email":
                    return DataType.DT_WSTR;
                case "integer":
                    return DataType.DT_I4;
                case "text":
                    return DataType.DT_NTEXT;
                case "currency":
                    return DataType.DT_CY;
                case "boolean":
                    return DataType.DT_BOOL;
                case "float":
                    return DataType.DT_R4;
                case "date":
                    return DataType.DT_DBDATE;
                case "datetime":
                    return DataType.DT_DBTIMESTAMP;
                case "reference":
                    // DT_NULL is the signal GetOutputColumnsFromMarketo uses to skip the field.
                    return DataType.DT_NULL;
                default:
                    return DataType.DT_WSTR;
            }
        }
        /// <summary>
        /// An empty field map on the endpoint selects the default queries; a non-empty map is used
        /// as given. The "token" key reads the JSON path "rest.name" from each describe row.
        /// </summary>
        private static Dictionary<string, string> GetOutputColumnQueries(MarketoApiEndPoint endPoint)
        {
            // The default applies only when DescribeEndPointFields is non-null and empty.
            if (endPoint.DescribeEndPointFields != null && endPoint.DescribeEndPointFields.Count == 0)
            {
                return new Dictionary<string, string>
                    {
                        {"displayName","displayName"},
                        {"dataType", "dataType"},
                        {"length", "length"},
                        {"token", "rest.name"}
                    };
            }

            return endPoint.DescribeEndPointFields;
        }

        public bool UsesPagingToken
        {
            get { return _usesPagingToken; }
            set
            {
                _usesPagingToken = value;
                RaisePropertyChanged(() => UsesPagingToken);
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

        public string EndPoint
        {
            get { return _endPoint; }
            set
            {
                _endPoint = value;
                RaisePropertyChanged(() => EndPoint);
            }
        }

        public string UrlCalled
        {
            get { return _urlCalled; }
            set
            {
                _urlCalled = value;
                RaisePropertyChanged(() => UrlCalled);
            }
        }

        /// <summary>
        /// A selection whose name is CreateNewConnectionManager is swapped for a newly created
        /// manager, or for the placeholder entry when creation gives nothing.
        /// </summary>
        public ConnectionManagerWrapper SelectedConnectionManager
        {
            get { return _selectedConnectionManager; }
            set
            {
                // Ignores assignments while a manager is being created, which keeps a change
                // pushed while the bound collection grows from starting another creation.
                if (_isCreatingConnection) return;
                _selectedConnectionManager = value.Name == CreateNewConnectionManager ? CreateConnectionManager() : value;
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
        /// Built once from the DataType enum minus the types the base class excludes, then cached.
        /// </summary>
        public List<ListItem> DataTypes
        {
            get
            {
                if (_dataTypes != null) return _dataTypes;
                var types = GetDataTypesToExclude();
                _dataTypes = GetListOfItemsFromEnum(typeof(DataType), types);

                return _dataTypes;
            }
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Asks the designer's IDtsConnectionService to create a Marketo manager and wraps the
        /// first one returned. It returns the wrapper found in the collection by ID, so the form
        /// selects the entry it already lists.
        /// </summary>
        private ConnectionManagerWrapper CreateConnectionManager()
        {
            try
            
            {
                _isCreatingConnection = true;
                var dtsConnectionService = _serviceProvider.GetService(typeof(IDtsConnectionService)) as IDtsConnectionService;
                if (dtsConnectionService != null)
                {
                    // A user who cancels the creation dialog can get no connections back, which
                    // leads to the placeholder entry below.
                    var connections = dtsConnectionService.CreateConnection("MarketoConnectionManagerTF");
                    if (connections != null && connections.Count > 0)
                    {
                        var manager = connections[0] as ConnectionManager;
                        _internalConnections.Add(new ConnectionManagerWrapper(manager));
                        RaisePropertyChanged(() => SocialConnectionManagers);

                        //get the new copy....
                        return _internalConnections.FirstOrDefault(x => x.ID == manager.ID);
                    }

                    //Service returned null as an instance
                    return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
                }
            }
            catch (Exception ex)
            {
                // Creation errors are shown to the user instead of thrown; execution then falls
                // through to the placeholder return.
                _dialogService.ShowMessage(string.Format("Could not create connection manager. Error was '{0}'", ex.Message), "Error Creating Connection Manager");
            }
            finally
            {
                // Always reset so later selections are not ignored, even after an exception.
                _isCreatingConnection = false;
            }

            // Reached when the service is missing or creation threw; gives back the "<Select
            // Connection Manager>" entry, or null if the list has none.
            return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
        }

        public RelayCommand RefreshMetadataCommand { get; private set; }

        /// <summary>
        /// Returns null after showing a message when no manager is selected, the manager has no
        /// runtime connection, or acquiring it fails or yields null. Callers only need to check for
        /// null.
        /// </summary>
        private IRestConnection GetConnection()
        {
            if (SelectedConnectionManager == null)
            {
                _dialogService.ShowMessage("You must select a connection manager", "Select connection manager.");
                return null;
            }

            var manager = SelectedConnectionManager.Connection;
            if (manager == null)
            {
                _dialogService.ShowMessage("You selected connection manager is invalid. Choose a Marketo connection manager", "Invalid connection manager.");
                return null;
            }

            IRestConnection connection;
            try
            {
                // Acquiring with a null transaction; the caller that uses the connection releases
                // it through the manager.
                connection = (IRestConnection)manager.AcquireConnection(null);
                if (connection == null)
                {
                    _dialogService.ShowMessage("You selected connection manager is invalid. Choose a Marketo connection manager", "Invalid connection manager.");
                    return null;
                }
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(
                    string.Format(CultureInfo.InvariantCulture,
                                  "Could not acquire a connection to Marketo. Error was '{0}'",
                                  ex.Message),
                    "Invalid connection manager.");
                return null;
            }
            return connection;
        }

        /// <summary>
        /// Reloads columns from the describe call but keeps the user's edits. Any new column whose
        /// name matches an existing one, ignoring case, takes back that column's metadata, type,
        /// length and lineage ID. Old columns that Marketo no longer returns are dropped.
        /// </summary>
        private void RefreshMetadata()
        {
            var originalColumns = OutputColumns.ToList();
            var endPoint = SelectedEndPoint as MarketoApiEndPoint;
            // Requires a selected MarketoApiEndPoint; the command's CanExecute keeps
            // SelectedEndPoint non-null.
            if (!string.IsNullOrEmpty(endPoint.DescribeEndPoint))
            {
                var columns = GetOutputColumnsFromMarketo(endPoint).ToList();
                foreach (var column in columns)
                {
                    // For example an existing "Email" column whose length was changed to 100 keeps
                    // 100 when the describe call returns "email" with length 255.
                    var originalColumn = originalColumns.FirstOrDefault(x => string.Equals(x.Name, column.Name, StringComparison.CurrentCultureIgnoreCase));
                    if (originalColumn != null)
                    {
                        column.ColumnMetadata = originalColumn.ColumnMetadata;
                        column.DataType = originalColumn.DataType;
                        column.Length = originalColumn.Length;
                        column.LineageID = originalColumn.LineageID;
                    }
                }

                OutputColumns = new ObservableCollection<OutputColumn>(columns);
            }
            else
            {
                _dialogService.ShowMessage("Refresh Metadata isn't supported for this Api End Point. The underlying object for this endpoint doesn't support a 'describe' function.", "Could not refresh metadata");
                return;
            }
        }

        public RelayCommand<string> ViewApiDocumentCommand { get; private set; }

        /// <summary>
        /// Opens the help URL with the operating system's default handler; an empty or null URL
        /// does nothing.
        /// </summary>
        private void ViewApiDocument(string helpUrl)
        {
            if (!String.IsNullOrEmpty(helpUrl))
                Process.Start(helpUrl);
        }

        public RelayCommand AddOutputCommand { get; private set; }

        public RelayCommand<OutputColumn> RemoveOutputCommand { get; private set; }

        /// <summary>
        /// Adds a DT_WSTR column of length 50 named "NewColumn" with no metadata. Each add uses the
        /// same name, and preview builds a DataTable column per output name, so repeated names make
        /// preview fail until they are renamed.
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
                // Removes the column only after the user answers Yes; dialog or removal errors are
                // shown, not thrown.
                if(_dialogService.ShowMessage("Are you sure you want to delete this output column?", "Delete Output?", MessageBoxButtons.YesNo) != DialogResult.Yes)
                {
                    return;
                }
                _outputColumns.Remove(output);
                RaisePropertyChanged(() => OutputColumns);
            }
            catch (Exception exception)
            {
                _dialogService.ShowErrorMessage(exception.Message, "Error occurred removing output");
            }
        }

        public RelayCommand PreviewDataCommand { get; private set; }

        public RelayCommand SaveCommand { get; private set; }

        public ICommand CloseCommand
        {
            // Created on first access and reused afterwards.
            get { return _closeCommand ?? (_closeCommand = new RelayCommand(Close, CanClose)); }
        }

        /// <summary>
        /// Virtual so subclasses can change closing; copies the event to a local before the null
        /// check and the call.
        /// </summary>
        public virtual void Close()
        {
            var handler = RequestClose;
            if (handler != null) handler(this, EventArgs.Empty);
        }

        public virtual bool CanClose()
        {
            return true;
        }

        /// <summary>
        /// Calls the current endpoint with the entered parameters and shows the raw JSON, the URL
        /// actually called and a table unpacked by the columns' token paths. All failures are
        /// reported in a dialog.
        /// </summary>
        private void ExecutePreview()
        {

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

            // Kept outside the try so the finally can release the connection that GetConnection
            // acquired.
            ConnectionManager connectionManagerRuntime = null;
            try
            {
                connectionManagerRuntime = SelectedConnectionManager.Connection;
                var connection = GetConnection();
                if (connection == null)
                {
                    return;
                }

                // Parameters with empty values are left out of the request entirely.
                var allParameters = _parameters.Where(x => !string.IsNullOrEmpty(x.Value.ToString())).ToList();
                var parameters = new List<EndpointParameterWithValue>();
                // The paging token is fetched first and sent as "nextPageToken", ahead of the
                // user's parameters.
                if (UsesPagingToken && !string.IsNullOrEmpty(PagingTokenVariable))
                {
                    var pagingToken = GetPagingToken(connection);
                    parameters.Add(new EndpointParameterWithValue("nextPageToken", pagingToken));
                }

                foreach (var param in allParameters)
                {
                    // Parameters are cloned before variable values are put in, so the stored
                    // parameters keep their variable references.
                    var newPararm = (EndpointParameterWithValue) param.Clone();
                    newPararm.Value = ReplaceVariableValue(param.Value.ToString(), _variables);
                    parameters.Add(newPararm);
                }
                var jsonResult = connection.GetStringFromEndPoint(ReplaceVariableValue(this._endPoint, this._variables), parameters);

                RawDataResults = jsonResult;
                UrlCalled = connection.LastUrl;

                // Only columns with a non-empty token path are queried, keyed by column name.
                // Duplicate names make ToDictionary throw, which the catch reports.
                var outputColumns =
                    OutputColumns.Where(
                        y =>
                        y.ColumnMetadata != null &&
                        !string.IsNullOrEmpty(y.ColumnMetadata.ToString())).ToDictionary(x => x.Name,
                                                                                         x => x.ColumnMetadata.ToString());
                // The table has a column for every output column, so unqueried columns show as
                // empty.
                var data = new DataTable();
                foreach (var dc
                    in OutputColumns.Select(setting => new DataColumn(setting.Name)))
                {
                    data.Columns.Add(dc);
                }

                var unpacker = new JsonUnpacker(outputColumns, this._rootTokenPath);

                var rows = unpacker.UnpackData(jsonResult);
                foreach (var row in rows)
                {
                    var dr = data.NewRow();
                    foreach (var pair in row)
                        dr[pair.Key] = pair.Value ?? string.Empty;

                    data.Rows.Add(dr);
                }

                TestResults = data;
}
            catch (Exception ex)
            {
                _dialogService.ShowMessage(string.Format("An error occurred while running the preview. Error was '{0}'", ex.Message), "Preview Failed");
            }
            finally
            {
                if (connectionManagerRuntime != null)
                    connectionManagerRuntime.ReleaseConnection(null);
            }
        }

        /// <summary>
        /// Asks Marketo's activities paging-token service on the same host as EndPoint for a token
        /// starting at the chosen variable's date. An empty variable value means one day before
        /// now.
        /// </summary>
        private string GetPagingToken(IRestConnection connection)
        {
            var sinceDate = DateTime.Now.AddDays(-1);
            // First throws when no variable has the chosen name; in preview this reaches the catch
            // and shows as a preview error.
            var sDate = _variables.Variables.First(x => x.Name == PagingTokenVariable).Value.ToString();
            if (!string.IsNullOrEmpty(sDate))
            {
                sinceDate = Convert.ToDateTime(sDate);
            }
            // The date is sent in UTC in ISO form; a local time of 10:00 at UTC+2 is sent as
            // "08:00:00Z" on the same day.
            var parameters = new List<EndpointParameterWithValue> { new EndpointParameterWithValue("sinceDatetime", sinceDate.ToUniversalTime().ToString("yyyy-MM-ddTHH:mm:ssZ")) };
            var host = new Uri(EndPoint).Host;
            var endPoint = string.Format("https://{0}/rest/v1/activities/pagingtoken.json", host);
            var result = connection.GetStringFromEndPoint(endPoint, parameters);
            var unpacker = new JsonUnpacker(new Dictionary<string, string>(), string.Empty);
            return Convert.ToString(unpacker.GetSingleToken(result, "nextPageToken"));
        }

        /// <summary>
        /// Collects every problem as newline-terminated text; an empty result means the form may be
        /// saved.
        /// </summary>
        private string Validate()
        {
            var msg = string.Empty;

            // The placeholder entry counts as no selection.
            if (SelectedConnectionManager == null || SelectedConnectionManager.Name == "<Select Connection Manager>")
                msg += "Select a connection manager.\n";

            if (String.IsNullOrEmpty(EndPoint))
                msg += "API Endpoint cannot be empty.\n";

            if (OutputColumns.Count == 0)
                msg += "There are no Output Columns defined.\n";

            if (UsesPagingToken && string.IsNullOrEmpty(PagingTokenVariable))
                msg += "You must select a paging token variable.\n";
                
            msg += ValidateRequiredParameters();

            msg += ValidateOutputColumns(OutputColumns);

            return msg;
        }

        /// <summary>
        /// A required parameter counts as missing when its value's string form is empty.
        /// </summary>
        private string ValidateRequiredParameters()
        {
            var val = new StringBuilder(100);

            foreach (var parameter in EndPointParameters)
            {
                if (parameter.Required && string.IsNullOrEmpty(parameter.Value.ToString()))
                {
                    val.AppendLine(string.Format("Parameter '{0}' is required.", parameter.Name));
                }
            }
            return val.ToString();
        }

        /// <summary>
        /// Validates, then copies the form into the metadata and hands it to the callback. Each
        /// custom property is found with First, so a property missing from the metadata throws and
        /// is shown in the error dialog without saving.
        /// </summary>
        private void Save()
        {
            try
            {
                var validationResult = Validate();
                if (!String.IsNullOrEmpty(validationResult))
                {
                    _dialogService.ShowMessage(validationResult, "Validation Failed");
                    return;
                }

                //iterate output columns and build token paths..
                foreach (var col in _outputColumns)
                {
                    // Each column's metadata is copied into its "Token Path" property, which is
                    // created when the column does not have it yet.
                    var prop = col.Properties.FirstOrDefault(x => x.Name == "Token Path");
                    if (prop == null)
                    {
                        prop = new CustomProperty { Name = "Token Path" };
                        col.Properties.Add(prop);
                    }
                    prop.Value = col.ColumnMetadata;
                }

                _metaDataWrapper.Outputs.First().OutputColumns = _outputColumns;
                _metaDataWrapper.CustomProperties.First(x => x.Name == "Root Token Path").Value = this.RootTokenPath;
                _metaDataWrapper.CustomProperties.First(x => x.Name == "End Point").Value = EndPoint;
                _metaDataWrapper.CustomProperties.First(x => x.Name == "Round Trip Pause In Seconds").Value
                    = this.RoundTripPauseInSeconds;

                var selectedEndpoint = SelectedEndPoint == null ? string.Empty : SelectedEndPoint.Url;
                _metaDataWrapper.CustomProperties.First(x => x.Name == "Selected End Point").Value = selectedEndpoint;

                // Without paging, the variable name is cleared; the "Paging Token Endpoint"
                // property is written only when paging is used.
                if (!UsesPagingToken)
                {
                    _metaDataWrapper.CustomProperties.First(x => x.Name == "Paging Token Variable").Value = string.Empty;
                }
                else
                {
                    _metaDataWrapper.CustomProperties.First(x => x.Name == "Paging Token Variable").Value = PagingTokenVariable;
                    // The paging token URL is built from EndPoint's host the same way
                    // GetPagingToken builds it for preview.
                    var host = new Uri(EndPoint).Host;
                    var endPoint = string.Format("https://{0}/rest/v1/activities/pagingtoken.json", host);
                    _metaDataWrapper.CustomProperties.First(x => x.Name == "Paging Token Endpoint").Value = endPoint;
                }

                // Parameters are stored as XML so LoadProperties can deserialize them when the
                // form reopens.
                _metaDataWrapper.CustomProperties.First(x => x.Name == "End Point Parameters").Value = ListToXmlSerializer.SerializeListObject(new List<EndpointParameterWithValue>(EndPointParameters));
                // Marks the selected manager in the connection list passed to the callback.
                SelectedConnectionManager.IsSelected = true;

                _saveMetaData(ref _metaDataWrapper, _internalConnections);
                // Raised only after the callback returns without throwing; a failed save keeps the
                // form open.
                RequestClose(this, EventArgs.Empty);
            }
            catch (Exception exception)
            {
                _dialogService.ShowErrorMessage(exception.Message, "Error Occurred");
            }
        }
        #endregion
    }
}
