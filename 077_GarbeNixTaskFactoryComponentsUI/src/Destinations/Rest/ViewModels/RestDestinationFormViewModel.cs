/*
 * Backs the settings dialog of a REST destination component in an SSIS data flow, reading and
 * writing its custom properties through an IMetaDataWrapper. The constructor builds the connection
 * list, wires the commands, subscribes to endpoint-parameter messages and then calls
 * LoadProperties, which reads the saved values into the backing fields. Column references are
 * stored as {{#lineageId|name}} tokens but edited as {{name}}: LoadProperties turns tokens into
 * names, and Save turns names back into tokens after Validate passes, then hands the wrapper and
 * connections to the SaveMetaData delegate. Preview fills {{name}} placeholders from sample values
 * collected when the user enters the Test Endpoint step, then calls the selected connection and
 * shows the formatted response. Picking a saved endpoint either applies it at once or, when it has
 * parameters, sends a message and applies it later in OnRestApiParametersSet.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Linq.Expressions;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Input;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using GarbeNix.Common.Rest;
using GarbeNix.TaskFactory.Components.Destinations.Rest;
using GarbeNix.TaskFactory.Components.UI.Sources.Rest.Messages;
using GarbeNix.TaskFactory.Components.UI.Sources.SocialBase;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using GarbeNix.TaskFactory.Models;
using GarbeNix.TaskFactory.PrettyFormatting;
using IRestConnection = GarbeNix.TaskFactory.ConnectionManagers.RestConnection.IRestConnection;
using WebRequestMethod = GarbeNix.TaskFactory.ConnectionManagers.Enums.WebRequestMethod;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.Rest.ViewModels
{
    /// <summary>
    /// Every bindable property wraps one of the fields below, and the dialog's work runs through
    /// the relay commands set up in the constructor.
    /// </summary>
    public class RestDestinationFormViewModel : SocialSourceBaseViewModel
    {
        #region Fields

        /// <summary>
        /// Raised only by Close, which Save calls after the SaveMetaData delegate returns without
        /// throwing.
        /// </summary>
        public event EventHandler RequestClose;

        /// <summary>
        /// Not readonly because Save passes it by ref to _saveMetaData, so the delegate can leave a
        /// different wrapper in this field.
        /// </summary>
        private IMetaDataWrapper _metaDataWrapper;
        private readonly ITfDialogService _dialogService;
        private readonly IVariablesWrapper _variables;
        /// <summary>
        /// Called once for each Save that passes validation, with the wrapper and the full
        /// connection list, including any connection managers created in this dialog.
        /// </summary>
        private readonly SaveMetaData _saveMetaData;

        private readonly IParametersDialogService _parametersService;
        private readonly IServiceProvider _serviceProvider;

        private  RelayCommand _closeCommand;

        private DataTable _testResults;

        private string _rawDataResults;

        /// <summary>
        /// Bound as ConnectionManagers. It holds the three create-new entries as well as real
        /// managers, and CreateConnectionManager appends each new manager it creates.
        /// </summary>
        private ObservableCollection<ConnectionManagerWrapper> _internalConnections;

        private ConnectionManagerWrapper _selectedConnectionManager;

        /// <summary>
        /// True only while CreateConnectionManager runs. During that time the
        /// SelectedConnectionManager setter drops every write, so a selection pushed by the UI
        /// while the collection changes cannot start a second create.
        /// </summary>
        private bool _isCreatingConnection;

        /// <summary>
        /// Sample values for the {{...}} placeholders, used only by the preview and never saved.
        /// Text holds the whole match including the braces, and Value holds the typed value.
        /// </summary>
        private ObservableCollection<ListItem> _inputColumnReplacements;

        private ObservableCollection<ListItem> _uiSteps;
        private List<ListItem> _httpMethods;
        private WebRequestMethod _httpMethod;
        private string _endPoint = string.Empty;
        private ObservableCollection<Header> _headers;
        private string _postData = String.Empty;
        private int _executionTimeout;
        private string _contentType = string.Empty;
        private List<ListItem> _errorHandlingTypes;
        /// <summary>
        /// Placeholder default. LoadProperties overwrites it with the first input's
        /// ErrorRowDisposition, and Save writes it back there.
        /// </summary>
        private DTSRowDisposition _errorHandlingDisposition = DTSRowDisposition.RD_IgnoreFailure;
        /// <summary>
        /// The three labels are compared by value in the SelectedConnectionManager switch. They
        /// must stay the same strings that the constructor passes to
        /// BuildConnectionManagersCollection.
        /// </summary>
        protected const string CreateNewRestConnectionManager = "<Create New Rest Connection...>";
        protected const string CreateNewRestOAuthConnectionManager = "<Create New Rest OAuth Connection...>";
        protected const string CreateNewRestO2AuthConnectionManager = "<Create New Rest OAuth2 Connection...>";
        /// <summary>
        /// Kept as the text the user typed. LoadProperties uses "200" when the property is missing.
        /// </summary>
        private string _validStatusCodes;
        private UiSteps _uiStep;
        private int _numberOfRetries;
        private ObservableCollection<IRestApiEndPoint> _configurationEndpoints;
        private string _requestDetails;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Every argument except parametersService is checked for null before anything is stored.
        /// LoadProperties runs last because it looks up the saved connection in
        /// _internalConnections, which must exist by then.
        /// </summary>
        public RestDestinationFormViewModel(IMetaDataWrapper metaData, IServiceProvider serviceProvider, ITfDialogService dialogService, IEnumerable<ConnectionManagerWrapper> connections, IVariablesWrapper variables, SaveMetaData saveMetaData, IParametersDialogService parametersService)
        {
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

            if (variables == null)
            {
                throw new ArgumentNullException("variables");
            }

            if (saveMetaData == null)
            {
                throw new ArgumentNullException(nameof(saveMetaData));
            }

            _metaDataWrapper = metaData;
            _dialogService = dialogService;
            _variables = variables;
            _saveMetaData = saveMetaData;
            _parametersService = parametersService;
            _serviceProvider = serviceProvider;
            // The type names and the create-new labels are parallel arrays, so each position pairs
            // a connection type with its label.
            _internalConnections = BuildConnectionManagersCollection(connections,
                new[] {"RestConnectionManagerTF", "RestOAuthConnectionManagerTF", "RestOAuth2ConnectionManagerTF"},
                new[]
                {
                    CreateNewRestConnectionManager, CreateNewRestOAuthConnectionManager,
                    CreateNewRestO2AuthConnectionManager
                });
            
            _inputColumnReplacements = new ObservableCollection<ListItem>();
            SaveCommand = new RelayCommand(Save);
            // The preview button is enabled only while EndPoint has text. ExecutePreview checks
            // the endpoint again in case it runs anyway.
            PreviewDataCommand = new RelayCommand(ExecutePreview, () => !String.IsNullOrEmpty(EndPoint));
            StepChangedCommand = new RelayCommand<ListItem>(StepChanged);
            AddHeaderCommand = new RelayCommand(AddHeader);
            RemoveHeaderCommand = new RelayCommand<Header>(RemoveHeader);
            ChooseConfigurationCommand = new RelayCommand<IRestApiEndPoint>(ChooseConfiguration);
            // The reply to the GetEndpointParametersValueMessage sent in ChooseConfiguration comes
            // back through this registration.
            Messenger.Default.Register<RestApiEndpointParameterSetMessage>(this, OnRestApiParametersSet);
            UiStep = UiSteps.ApiEndpoint;
            LoadProperties();
        }

        /// <summary>
        /// Uses each key as a case-insensitive regular expression. Entries with a null or empty
        /// value are skipped, so their placeholder stays in the text, and later entries run on the
        /// text left by earlier ones.
        /// </summary>
        private static string ReplaceParameterValue(IList<RestApiParameterWithValue> parameters, string value)
        {
            var returnValue = value;
            foreach (var parameter in parameters)
            {
                if (String.IsNullOrEmpty(parameter.Value))
                {
                    continue;
                }
                
                var r = new Regex(parameter.Key, RegexOptions.IgnoreCase);

                returnValue = r.Replace(returnValue, parameter.Value);
            }
            return returnValue;
        }

        /// <summary>
        /// Same as the overload above for ListItem pairs: Text is the pattern and Value's ToString
        /// is the replacement. For example, Text "{{Id}}" with Value 42 turns "/orders/{{id}}" into
        /// "/orders/42".
        /// </summary>
        private static string ReplaceParameterValue(List<ListItem> parameters, string value)
        {
            var returnValue = value;
            foreach (var parameter in parameters)
            {
                if (String.IsNullOrEmpty(parameter.Value?.ToString()))
                {
                    continue;
                }

                var r = new Regex(parameter.Text, RegexOptions.IgnoreCase);

                returnValue = r.Replace(returnValue, parameter.Value.ToString());
            }
            return returnValue;
        }

        /// <summary>
        /// Writes straight to the backing fields, so the only change notifications come from the
        /// Headers and ConfigurationEndpoints setters. An exception stops loading at that point,
        /// and every field not yet read keeps its initial value.
        /// </summary>
        private void LoadProperties()
        {
            try
            {
                // The component is assumed to have its input at index 0; each read and write of
                // input data in this class uses Inputs[0].
                _errorHandlingDisposition = _metaDataWrapper.Inputs[0].ErrorRowDisposition;

                _endPoint = ReplaceLineageIdsWithColumnNames(GetValueFromProperties(_metaDataWrapper.CustomProperties,"End Point", string.Empty));

                _httpMethod = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Http Method",
                    WebRequestMethod.Get);

                _postData = ReplaceLineageIdsWithColumnNames(GetValueFromProperties(_metaDataWrapper.CustomProperties, "Post Body",
                    string.Empty));

                _contentType = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Content Type", string.Empty);

                _executionTimeout = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Execution Timeout", 0);

                _numberOfRetries = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Number Of Retries", 0);

                _validStatusCodes = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Valid Status Codes", "200");

                // Headers are stored as one XML string written by ListToXmlSerializer. A missing
                // or empty property gives an empty collection, so later code can add to Headers.
                var headers = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Headers", String.Empty);

                if (!String.IsNullOrEmpty(headers))
                {
                    var deserializedHeaders = ListToXmlSerializer.DeserializeListObject<Header>(headers);

                    Headers = new ObservableCollection<Header>(deserializedHeaders);
                }
                else
                {
                    Headers = new ObservableCollection<Header>();
                }

                // Replace lineage ids with column names
                foreach (var header in Headers)
                {
                    header.Value = ReplaceLineageIdsWithColumnNames(header.Value);
                }

                // The saved manager is found through the runtime connection named
                // "RestConnection", matching its ConnectionManagerID against each wrapper's ID. If
                // no wrapper matches, the selection stays null.
                var runtimeConnection = _metaDataWrapper.RuntimeConnections.FirstOrDefault(x => x.Name == "RestConnection");

                var connectionManagerId = runtimeConnection == null ? String.Empty : runtimeConnection.ConnectionManagerID;

                // Set the connection manager
                if (!String.IsNullOrEmpty(connectionManagerId))
                {
                    _selectedConnectionManager = _internalConnections.FirstOrDefault(x => x.ID == connectionManagerId);

                    if (_selectedConnectionManager?.Connection != null)
                    {
                        var configurationManager = _selectedConnectionManager.Connection.InnerObject as IConfigurationEndpoints;
                        
                        if (configurationManager != null)
                        {
                            // Only managers whose inner object implements IConfigurationEndpoints
                            // supply the endpoint list. For any other manager,
                            // ConfigurationEndpoints stays null.
                            ConfigurationEndpoints = new ObservableCollection<IRestApiEndPoint>(configurationManager.GetEndpoints());
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                _dialogService.ShowMessage("Could not load properties. Error was '{0}'", exception.Message);
            }
        }

        /// <summary>
        /// Replies to the parameter request sent from ChooseConfiguration. The substituted Url and
        /// PostBody are written back into message.Endpoint itself before it is applied. An empty or
        /// null PostBody is left as it is.
        /// </summary>
        private void OnRestApiParametersSet(RestApiEndpointParameterSetMessage message)
        {
            message.Endpoint.Url = ReplaceParameterValue(message.Parameters, message.Endpoint.Url);
            if (!String.IsNullOrEmpty(message.Endpoint.PostBody))
            {
                message.Endpoint.PostBody = ReplaceParameterValue(message.Parameters, message.Endpoint.PostBody);
            }
            SetRestPropertiesWithConfiguration(message.Endpoint);
        }

        #endregion Constructors

        #region Properties

        public string ValidStatusCodes
        {
            get { return _validStatusCodes; }
            set
            {
                if (_validStatusCodes == value)
                {
                    return;
                }

                _validStatusCodes = value;
                RaisePropertyChanged("ValidStatusCodes");
            }
        }

        /// <summary>
        /// Built once from DTSRowDisposition on first access and cached for later calls.
        /// </summary>
        public List<ListItem> ErrorHandlingTypes
        {
            get
            {
                if (_errorHandlingTypes != null)
                {
                    return _errorHandlingTypes;
                }

                _errorHandlingTypes = GetListOfItemsFromEnum(typeof(DTSRowDisposition));

                return _errorHandlingTypes;
            }
        }

        /// <summary>
        /// Raises no change notification. The value only matters when Save copies it to Inputs[0].
        /// </summary>
        public DTSRowDisposition ErrorHandlingType
        {
            get { return _errorHandlingDisposition; }
            set { _errorHandlingDisposition = value; }
        }

        /// <summary>
        /// Raises a notification only on an actual change. StepChanged and
        /// SetRestPropertiesWithConfiguration move between steps through this property.
        /// </summary>
        public UiSteps UiStep
        {
            get { return _uiStep; }
            set {
                if (_uiStep == value)
                {
                    return;
                }
                _uiStep = value;
                RaisePropertyChanged("UiStep");
            }
        }

        /// <summary>
        /// Each item's Value is a UiSteps member, which StepChanged casts back. The texts shown
        /// come from this list, not from the Description attributes on the enum, and the list order
        /// is the display order.
        /// </summary>
        public ObservableCollection<ListItem> UiStepsList
        {
            get
            {
                if (_uiSteps != null)
                {
                    return _uiSteps;
                }

                _uiSteps = new ObservableCollection<ListItem>()
                {
                    new ListItem("Api Endpoint", UiSteps.ApiEndpoint),
                    new ListItem("Headers", UiSteps.Headers),
                    new ListItem("Valid Status Codes", UiSteps.ValidStatusCodes),
                    new ListItem("Test Endpoint", UiSteps.Preview),
                    new ListItem("Endpoints", UiSteps.Configuration)
                };

                return _uiSteps;
            }
        }

        public int NumberOfRetries
        {
            get { return _numberOfRetries; }
            set
            {
                if (_numberOfRetries == value)
                {
                    return;
                }

                _numberOfRetries = value;
                RaisePropertyChanged("NumberOfRetries");
            }
        }

        /// <summary>
        /// Notifies even when the value is unchanged. The value goes to the connection in the
        /// preview and into "Execution Timeout" on save.
        /// </summary>
        public int ExecutionTimeout
        {
            get { return _executionTimeout; }
            set
            {
                _executionTimeout = value;
                RaisePropertyChanged(() => ExecutionTimeout);
            }
        }

        public List<ListItem> HttpMethods
        {
            get
            {
                if (_httpMethods == null)
                {
                    _httpMethods = GetListOfItemsFromEnum(typeof(WebRequestMethod));
                }

                return _httpMethods;
            }
        }

        /// <summary>
        /// IsPostDataVisible is derived from this value, so it is re-notified here as well.
        /// </summary>
        public WebRequestMethod HttpMethod
        {
            get { return _httpMethod; }
            set
            {
                _httpMethod = value;
                RaisePropertyChanged(() => HttpMethod);
                RaisePropertyChanged(() => IsPostDataVisible);
            }
        }

        /// <summary>
        /// True for Post, Put, Patch and Delete. This only controls visibility: PostData is saved
        /// and sent whatever the method is.
        /// </summary>
        public bool IsPostDataVisible
        {
            get
            {
                return HttpMethod == WebRequestMethod.Post || HttpMethod == WebRequestMethod.Put ||
                       HttpMethod == WebRequestMethod.Patch || HttpMethod == WebRequestMethod.Delete;
            }
        }

        public string PostData
        {
            get { return _postData; }
            set
            {
                _postData = value;
                RaisePropertyChanged(() => PostData);
            }
        }

        public string ContentType
        {
            get { return _contentType; }
            set
            {
                _contentType = value;
                RaisePropertyChanged(() => ContentType);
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

        /// <summary>
        /// If the create dialog yields nothing, fails or has no service, the selection becomes the
        /// "&lt;Select Connection Manager&gt;" entry, or null when that entry is absent.
        /// </summary>
        public ConnectionManagerWrapper SelectedConnectionManager
        {
            get { return _selectedConnectionManager; }
            set
            {
                if (_isCreatingConnection)
                {
                    return;
                }

                // The three "<Create New ...>" entries open the SSIS connection dialog instead
                // of being selected.
                switch (value?.Name)
                {
                    case CreateNewRestConnectionManager:
                        _selectedConnectionManager = CreateConnectionManager("RestConnectionManagerTF");
                        break;
                    case CreateNewRestOAuthConnectionManager:
                        _selectedConnectionManager = CreateConnectionManager("RestOAuthConnectionManagerTF");
                        break;
                    case CreateNewRestO2AuthConnectionManager:
                        _selectedConnectionManager = CreateConnectionManager("RestOAuth2ConnectionManagerTF");
                        break;
                    default:
                        _selectedConnectionManager = value;
                        break;
                }

                // Saved endpoints are only reloaded when the chosen wrapper has a Connection whose
                // inner object supplies them.
                var configuration = _selectedConnectionManager?.Connection?.InnerObject as IConfigurationEndpoints;
                if (configuration != null)
                {
                    ConfigurationEndpoints = new ObservableCollection<IRestApiEndPoint>(configuration.GetEndpoints());
                }

                // Raised after the switch, so the view shows the created manager rather than the
                // create-new label the user clicked.
                RaisePropertyChanged(() => SelectedConnectionManager);
            }
        }

        public ObservableCollection<Header> Headers
        {
            get { return _headers; }
            set
            {
                _headers = value;
                RaisePropertyChanged(() => Headers);
            }
        }

        public ObservableCollection<ConnectionManagerWrapper> ConnectionManagers
        {
            get { return _internalConnections; }
            set
            {
                _internalConnections = value;
                RaisePropertyChanged(() => ConnectionManagers);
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
        /// Builds a new list on each read and leaves out read-only variables.
        /// </summary>
        public IList<VariableWrapper> Variables
        {
            get
            {
                return _variables.Variables.Where(x => !x.ReadOnly).ToList();
            }
        }

        public string ConfigurationFilePath { get; private set; }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Asks the host for IDtsConnectionService and creates a connection of the given type
        /// through it. Only the first returned item is wrapped and added. When the service is
        /// absent, nothing is created or an exception is thrown, the method returns the "&lt;Select
        /// Connection Manager&gt;" entry instead.
        /// </summary>
        private ConnectionManagerWrapper CreateConnectionManager(string connectionType)
        {
            try
            {
                _isCreatingConnection = true;
                var dlg = _serviceProvider.GetService(typeof(IDtsConnectionService)) as IDtsConnectionService;
                if (dlg != null)
                {
                    var retVal = dlg.CreateConnection(connectionType);
                    if (retVal != null && retVal.Count > 0)
                    {
                        // We should have only added one connection manager
                        var connectionManager = retVal[0] as ConnectionManager;
                        _internalConnections.Add(new ConnectionManagerWrapper(connectionManager));

                        RaisePropertyChanged(() => ConnectionManagers);

                        // Looks the new manager up by ID so the caller receives a wrapper that is
                        // in the bound collection.
                        return _internalConnections.FirstOrDefault(x => x.ID == connectionManager.ID);
                    }

                    return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                // Runs on every path, including the early returns, so the
                // SelectedConnectionManager setter works again afterwards.
                _isCreatingConnection = false;
            }

            return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
        }

        /// <summary>
        /// Always replaced as a whole collection, never cleared in place, so the setter's
        /// notification covers each change.
        /// </summary>
        public ObservableCollection<IRestApiEndPoint> ConfigurationEndpoints
        {
            get { return _configurationEndpoints; }
            set
            {
                _configurationEndpoints = value;

                RaisePropertyChanged(() => ConfigurationEndpoints);
            }
        }

        public ObservableCollection<ListItem> InputColumnReplacements
        {
            get { return _inputColumnReplacements; }
            set
            {
                _inputColumnReplacements = value;

                RaisePropertyChanged(() => InputColumnReplacements);
            }
        }

        public string RequestDetails
        {
            get { return _requestDetails; }
            set
            {
                if (_requestDetails == value)
                {
                    return;
                }
                _requestDetails = value;

                RaisePropertyChanged("RequestDetails");
            }
        }

        public RelayCommand<ListItem> StepChangedCommand { get; private set; }

        /// <summary>
        /// Moving to the Test Endpoint step rebuilds the sample-value list from the current text
        /// before the step changes. A null item, or a Value that is not a UiSteps member, throws
        /// here.
        /// </summary>
        private void StepChanged(ListItem item)
        {
            var newStep = (UiSteps)item.Value;
            if (newStep == UiSteps.Preview)
            {
                InputColumnReplacements = new ObservableCollection<ListItem>(BuildInputReplacementParameters(_inputColumnReplacements.ToList()));
            }

            UiStep = newStep;
        }

        public RelayCommand AddHeaderCommand { get; private set; }

        public RelayCommand<Header> RemoveHeaderCommand { get; private set; }

        public RelayCommand<IRestApiEndPoint> ChooseConfigurationCommand { get; private set; }

        /// <summary>
        /// Endpoints with parameters are handed off by message and this method returns without
        /// changing anything. The form changes only when OnRestApiParametersSet receives the reply.
        /// A TargetInvocationException from that hand-off is reported, and the endpoint is then
        /// applied without substitution.
        /// </summary>
        private void ChooseConfiguration(IRestApiEndPoint endpoint)
        {
            if (endpoint == null)
            {
                return;
            }

            if (endpoint.Parameters != null && endpoint.Parameters.Any())
            {
                try
                {
                    Messenger.Default.Send(new GetEndpointParametersValueMessage(endpoint));

                    return;
                }
                catch (TargetInvocationException exception)
                {
                    var innerException = exception.InnerException;

                    _dialogService.ShowMessage(
                        String.Format(CultureInfo.InvariantCulture, "Could not get the parameters. Error was '{0}'",
                            innerException.Message), "Error opening Access Token UI");
                }
            }

            SetRestPropertiesWithConfiguration(endpoint);
        }

        /// <summary>
        /// Overwrites the endpoint, method and body. Headers are replaced only when the endpoint
        /// carries some. Content type, timeout, retries and status codes are left untouched, and
        /// the user is returned to the first step.
        /// </summary>
        private void SetRestPropertiesWithConfiguration(IRestApiEndPoint endpoint)
        {
            EndPoint = endpoint.Url;
            // The cast assumes the endpoint's numeric HttpMethod values line up with
            // WebRequestMethod.
            HttpMethod = (WebRequestMethod)endpoint.HttpMethod;
            PostData = endpoint.PostBody;
            if (endpoint.Headers != null)
            {
                Headers = new ObservableCollection<Header>(endpoint.Headers.Select(x => new Header(x.Name, x.Value)));
            }
            UiStep = UiSteps.ApiEndpoint;
        }

        /// <summary>
        /// Adds a header with placeholder text for the user to edit. Headers must already exist,
        /// which LoadProperties ensures when it completes.
        /// </summary>
        private void AddHeader()
        {
            Headers.Add(new Header{Name = "Name", Value = "Value"});

            RaisePropertyChanged(() => Headers);
        }

        private void RemoveHeader(Header mapping)
        {
            Headers.Remove(mapping);

            RaisePropertyChanged(() => Headers);
        }

        public RelayCommand PreviewDataCommand { get; private set; }

        public RelayCommand SaveCommand { get; private set; }

        /// <summary>
        /// Created on first read and reused after that.
        /// </summary>
        public ICommand CloseCommand
        {
            get { return _closeCommand ?? (_closeCommand = new RelayCommand(Close, CanClose)); }
        }

        public virtual void Close()
        {
            RequestClose?.Invoke(this, EventArgs.Empty);
        }

        public virtual bool CanClose()
        {
            return true;
        }

        /// <summary>
        /// Substitution order matters: placeholders take the sample values first, then
        /// ReplaceVariableValue runs on the result. Headers are rewritten on the connection before
        /// they are listed, so RequestDetails shows what is actually sent. Any failure shows a
        /// message and leaves the earlier results in place.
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

            try
            {
                // A connection that is not an IRestConnection makes the cast throw, which the
                // catch below reports.
                var connection = (IRestConnection)SelectedConnectionManager.Connection.AcquireConnection(null);

                var connectionUrl = _endPoint;
                var postData = _postData;
                connectionUrl = ReplaceParameterValue(InputColumnReplacements.ToList(), connectionUrl);
                postData = ReplaceParameterValue(InputColumnReplacements.ToList(), postData);

                connectionUrl = ReplaceVariableValue(connectionUrl, _variables);
                postData = ReplaceVariableValue(postData, _variables);

                SetConnectionHeaders(connection, InputColumnReplacements.ToList());

                // Build a list of headers
                var builder = new StringBuilder(100);
                foreach (var header in connection.Headers)
                {
                    builder.AppendFormat("{0} = {1}\r\n", header.Name, header.Value);
                }
                connection.ExecutionTimeout = _executionTimeout;
                // The endpoint parameter list is empty because the placeholders have already been
                // written into the url and body.
                var results = connection.GetStringFromEndPoint(connectionUrl, new List<EndpointParameterWithValue>(), _httpMethod, postData, _contentType);
                var resultType = GetResultType(results);

                RequestDetails = String.Format(CultureInfo.InvariantCulture,
                "Endpoint Url: {0}\r\n\r\nHeaders\r\n---------------------------\r\n{1}\r\n\r\nPost Body\r\n---------------------------\r\n{2}",
                connectionUrl, builder, postData);

                // Any non-zero encoding is cast to PrettyFormatTypeEnum, so the numbering of
                // ReplacementEncoding and that enum must stay aligned.
                var rawResults = resultType != 0 ? PrettyFormattingFactory.GetPrettyFormat((PrettyFormattingFactory.PrettyFormatTypeEnum)resultType).Format(results) : results;

                RawDataResults = rawResults;
            }
            catch (Exception exception)
            {
                _dialogService.ShowMessage(
                    String.Format("An error occurred while running the preview. Error was '{0}'", exception.Message),
                    "Preview Failed");
            }
        }

        /// <summary>
        /// Guesses the format only from the first and last characters after trimming. Null or empty
        /// results count as None. Example: "[1,2]" is treated as Json, "&lt;a/&gt;" as Xml.
        /// </summary>
        private static ReplacementEncoding GetResultType(string result)
        {

            if (String.IsNullOrEmpty(result))
            {
                return ReplacementEncoding.None;
            }

            result = result.Trim();
            if (result.StartsWith("{") && result.EndsWith("}") ||
                (result.StartsWith("[") && result.EndsWith("]")))
            {
                return ReplacementEncoding.Json;
            }

            return result.StartsWith("<") && result.EndsWith(">") ? ReplacementEncoding.Xml : ReplacementEncoding.None;
        }

        /// <summary>
        /// Returns one item per placeholder, in the order it is found. A case-insensitive match on
        /// Text reuses the existing item, so typed values survive. For example, old [{{Id}}=42]
        /// with text holding {{id}} and {{Name}} gives [{{Id}}=42, {{Name}}=""]. Placeholders that
        /// no longer appear are dropped. A null list gives an empty list.
        /// </summary>
        private List<ListItem> BuildInputReplacementParameters(List<ListItem> items)
        {
            if (items == null)
            {
                return new List<ListItem>();
            }

            var returnList = new List<ListItem>();
            foreach (var parameter in GetInputReplacementParameters())
            {
                if (items.Any(x => x.Text.Equals(parameter, StringComparison.OrdinalIgnoreCase)))
                {
                    returnList.Add(items.First(x => x.Text.Equals(parameter, StringComparison.OrdinalIgnoreCase)));
                }
                else
                {
                    returnList.Add(new ListItem(parameter, string.Empty));
                }
            }
            return returnList;
        }

        /// <summary>
        /// Scans the endpoint, the body and every header value joined together, and keeps each
        /// whole {{...}} match once under exact comparison. For example, url "/a/{{Id}}" and body
        /// "{{Id}} {{Name}}" give ["{{Id}}", "{{Name}}"].
        /// </summary>
        private IList<string> GetInputReplacementParameters()
        {
            var returnList = new List<string>();
            // Find parameters in {{}} format
            var regex = new Regex(@"\{\{([a-zA-Z0-9\.\-_@$\s\[\]]+)\}\}", RegexOptions.IgnoreCase);

            var parameters = String.Format(CultureInfo.InvariantCulture, "{0}{1}{2}", _endPoint, _postData, String.Join("",_headers.Select(header => header.Value)));

            // Now add list of column headers
            foreach (var match in regex.Matches(parameters).Cast<Match>().Where(currentMatch => !returnList.Contains(currentMatch.Groups[0].Value)))
            {
                returnList.Add(match.Groups[0].Value);
            }

            return returnList;
        }

        private void SetConnectionHeaders(IRestConnection connection, List<ListItem> replacements)
        {
            var regex = new Regex(@"<@([\$a-zA-Z0-9_]+::[a-zA-Z0-9_]+)(,([a-zA-Z]+))?>");

            var headers = new List<Header>();
            foreach (var header in Headers)
            {
                var value = String.Empty;
                var column = regex.Matches(header.Value);
                if (column.Count > 0)
                {
                    // Replace it
                    var updatedValue = header.Value;
                    foreach (Match currentMatch in column)
                    {
                        // Find the value of the variable
                        var variable = _variables.Variables.FirstOrDefault(x => x.Name == currentMatch.Groups[1].Value);
                        if (variable != null)
                        {
                            // replace the value
                            updatedValue = Regex.Replace(updatedValue, currentMatch.Value.Replace("$", @"\$"), variable.Value.ToString().Replace("$", "$$"));
                        }
                    }
                    value = updatedValue;
                }
                else
                {
                    value = header.Value;
                }

                value = ReplaceParameterValue(replacements, value);

                headers.Add(new Header(header.Name, value));
            }

            // Copy the headers from the connection
            headers.AddRange(connection.Headers.Select(header => new Header(header.Name, header.Value)));

            connection.Headers = headers;
        }

        /// <summary>
        /// Writes the settings back under the names LoadProperties reads. Column names typed in the endpoint, body
        /// and header values go back as lineage-id tokens; then the wrapper and the chosen connection manager go to
        /// the view and the dialog closes.
        /// </summary>
        private void Save()
        {
            try
            {
                // Stops before anything is written when any check fails, so a failed save changes
                // nothing in the metadata.
                string messages = Validate();
                if (!string.IsNullOrEmpty(messages))
                {
                    _dialogService.ShowMessage(messages, "Validation Failed");
                    return;
                }

                _metaDataWrapper.Inputs[0].ErrorRowDisposition = _errorHandlingDisposition;

                var properties = _metaDataWrapper.CustomProperties;
                SetProperty(properties, "End Point", ReplaceInputColumnNamesWithLineageIds(_endPoint));
                SetProperty(properties, "Http Method", _httpMethod);
                SetProperty(properties, "Post Body", ReplaceInputColumnNamesWithLineageIds(_postData));
                SetProperty(properties, "Content Type", _contentType);
                SetProperty(properties, "Execution Timeout", _executionTimeout);
                SetProperty(properties, "Number Of Retries", _numberOfRetries);
                SetProperty(properties, "Valid Status Codes", _validStatusCodes);

                // Copies each header so the bound Header objects keep their column-name form while
                // the stored copies hold tokens.
                var headers = (Headers ?? new ObservableCollection<Header>())
                    .Select(x => new Header { Name = x.Name, Value = ReplaceInputColumnNamesWithLineageIds(x.Value) })
                    .ToList();
                SetProperty(properties, "Headers", ListToXmlSerializer.SerializeListObject(headers));

                // Validate has already rejected a null selection and the placeholder entry. The
                // chosen wrapper is flagged before the delegate receives the whole list.
                SelectedConnectionManager.IsSelected = true;
                _saveMetaData(ref _metaDataWrapper, _internalConnections);
                Close();
            }
            catch (Exception e)
            {
                // An exception from the delegate is shown here and the dialog stays open.
                _dialogService.ShowErrorMessage(e.Message, "Error Occurred");
            }
        }

        /// <summary>
        /// Finds a property by exact name and adds it when missing, so properties absent from an
        /// older component are created on save. The value is stored as an object, whether enum, int
        /// or string.
        /// </summary>
        private static void SetProperty(IList<CustomProperty> properties, string name, object value)
        {
            var property = properties.FirstOrDefault(x => x.Name == name);
            if (property == null)
            {
                property = new CustomProperty { Name = name };
                properties.Add(property);
            }

            property.Value = value;
        }

        /// <summary>
        /// Collects every message, one per line, and returns empty when all checks pass.
        /// Placeholders are checked against the virtual input columns, which cover all upstream
        /// columns, not only the selected ones.
        /// </summary>
        private string Validate()
        {
            var errorString = string.Empty;

            if (SelectedConnectionManager == null || SelectedConnectionManager.Name == "<Select Connection Manager>")
            {
                errorString += "Select a connection manager.\n";
            }

            if (string.IsNullOrEmpty(EndPoint))
            {
                errorString += "API Endpoint cannot be empty.\n";
            }

            var error = ValidateReplacementColumns(EndPoint, "the endpoint url");
            if (!string.IsNullOrEmpty(error))
            {
                errorString += error + "\n";
            }

            error = ValidateReplacementColumns(PostData, "the postbody");
            if (!string.IsNullOrEmpty(error))
            {
                errorString += error + "\n";
            }

            foreach (var header in Headers)
            {
                error = ValidateReplacementColumns(header.Value, String.Format(CultureInfo.InvariantCulture, "{0} header", header.Name));
                if (!string.IsNullOrEmpty(error))
                {
                    errorString += error + "\n";
                }
            }

            return errorString;
        }

        /// <summary>
        /// Adds one message for each {{Name}} in the text that has no virtual input column of that
        /// name under a case-insensitive comparison. For example, "{{Cust Id}}" with no such column
        /// yields a message naming 'Cust Id'.
        /// </summary>
        private string ValidateReplacementColumns(string value, string area)
        {
            // Verify a column exists with the name of value
            var regex = new Regex(@"\{\{([a-zA-Z0-9\.\-_@$\s\[\]]+)\}\}", RegexOptions.IgnoreCase);
            var matches = regex.Matches(value);
            var returnError = new StringBuilder(100);
            foreach (Match match in matches)
            {
                var columnName = match.Groups[1].Value;

                var inputColumn = _metaDataWrapper.Inputs[0].VirtualInput.VirtualInputColumns.FirstOrDefault(x => x.Name.Equals(columnName, StringComparison.OrdinalIgnoreCase));

                if (inputColumn == null)
                {
                    returnError.AppendFormat("Cannot find column name '{0}' being used in '{1}", columnName, area);
                }
            }
            return returnError.ToString();
        }

        /// <summary>
        /// Turns {{#17|CustId}} into {{CustId}}. The name is taken from the input column whose
        /// LineageID is 17 when one exists, so a renamed upstream column shows its new name;
        /// otherwise the stored name is kept. A digit run too large for Int32 throws, and
        /// LoadProperties reports it.
        /// </summary>
        private string ReplaceLineageIdsWithColumnNames(string value)
        {
            if (String.IsNullOrEmpty(value))
            {
                return value;
            }

            var regex = new Regex(@"\{\{#([0-9]+)\|([a-zA-Z0-9\.\-_@$\s\[\]]+)\}\}", RegexOptions.IgnoreCase);
            foreach (Match match in regex.Matches(value))
            {
                var currentLineageId = Convert.ToInt32(match.Groups[1].Value, CultureInfo.InvariantCulture);
                var columnName = match.Groups[2].Value;
                var inputColumnFromLineage = _metaDataWrapper.Inputs[0].InputColumns.FirstOrDefault(x => x.LineageID == currentLineageId);
                if (inputColumnFromLineage != null)
                {
                    columnName = inputColumnFromLineage.Name;
                }

                // The "$" and "|" in the token are escaped so it matches literally. Every copy of
                // the same token is replaced in one pass.
                value = Regex.Replace(value, match.Value.Replace("$", @"\$").Replace("|", @"\|"), "{{" + columnName + "}}");
            }
            return value;
        }

        /// <summary>
        /// The reverse of ReplaceLineageIdsWithColumnNames. The selected input columns are searched
        /// first, then the virtual input, where a match also has its UsageType set to read-only.
        /// The name is kept as typed: "{{custid}}" with column CustId at lineage 17 becomes
        /// "{{#17|custid}}". An unknown name gets lineage 0, for example "{{#0|Foo}}".
        /// </summary>
        private string ReplaceInputColumnNamesWithLineageIds(string value)
        {
            if (String.IsNullOrEmpty(value))
            {
                return value;
            }

            var regex = new Regex(@"\{\{([a-zA-Z0-9\.\-_@$\s\[\]]+)\}\}", RegexOptions.IgnoreCase);
            foreach (Match match in regex.Matches(value))
            {
                var columnName = match.Groups[1].Value;
                var inputColumnFromLineage =
                    _metaDataWrapper.Inputs[0].InputColumns.FirstOrDefault(
                        x => x.Name.Equals(columnName, StringComparison.OrdinalIgnoreCase));

                var currentLineageId = 0;
                if (inputColumnFromLineage == null)
                {
                    var inputColumn = _metaDataWrapper.Inputs[0].VirtualInput.VirtualInputColumns.FirstOrDefault(
                        x => x.Name.Equals(columnName, StringComparison.OrdinalIgnoreCase));
                    if (inputColumn != null)
                    {
                        currentLineageId = inputColumn.LineageID;
                        inputColumn.UsageType = DTSUsageType.UT_READONLY;
                    }
                }
                else
                {
                    currentLineageId = inputColumnFromLineage.LineageID;
                }

                value = Regex.Replace(value, match.Value.Replace("$", @"\$"),
                    String.Format(CultureInfo.InvariantCulture, "{{{{#{0}|{1}}}}}", currentLineageId, columnName));
            }
            return value;
        }

        #endregion Methods

        #region Nested type: SaveMetaData

        /// <summary>
        /// Because the wrapper is passed by ref, the callee can leave a different wrapper behind,
        /// and _metaDataWrapper then points to it.
        /// </summary>
        public delegate void SaveMetaData(ref IMetaDataWrapper wrapper,
            IEnumerable<ConnectionManagerWrapper> connections);

        /// <summary>
        /// Numbering starts at 1. The UiStepsList items carry these values and StepChanged casts
        /// them back, so the items and the members must stay in step.
        /// </summary>
        public enum UiSteps
        {
            [Description("Api Endpoint")]
            ApiEndpoint = 1,

            [Description("Headers")]
            Headers,

            [Description("Valid Status Codes")]
            ValidStatusCodes,

            [Description("Test Endpoint")]
            Preview,

            [Description("Load Configuration")]
            Configuration

        }
        #endregion
    }
}
