using DotLiquid;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using Microsoft.SqlServer.Dts.Runtime.Design;
using Newtonsoft.Json;
using GarbeNix.TaskFactory.Components.Sources.Rest;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;
using GarbeNix.TaskFactory.Components.UI.Sources.Rest.Messages;
using GarbeNix.TaskFactory.Components.UI.Sources.Rest.Views;
using GarbeNix.TaskFactory.Components.UI.Sources.SocialBase;
using GarbeNix.TaskFactory.Components.UI.TFControls.ViewModels;
using GarbeNix.TaskFactory.Models;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using GarbeNix.TaskFactory.Components.Sources.Rest;
using GarbeNix.TaskFactory.Components.UI;
using GarbeNix.Common.Rest;
using System.Collections;
using System.Security.Cryptography;
using System.Windows;
using System.Windows.Input;
using MsgBox = System.Windows.Forms.MessageBox;
using DialogResult = System.Windows.Forms.DialogResult;
using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;
using IServiceProvider = System.IServiceProvider;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using IRestConnection = GarbeNix.TaskFactory.ConnectionManagers.RestConnection.IRestConnection;
using IUnpacker = GarbeNix.TaskFactory.Components.Transforms.UnpackData.IUnpacker;
using ApiReturnFormat = GarbeNix.TaskFactory.ConnectionManagers.Enums.ApiReturnFormat;
using WebRequestMethod = GarbeNix.TaskFactory.ConnectionManagers.Enums.WebRequestMethod;
using RestConnection = GarbeNix.TaskFactory.ConnectionManagers.RestConnection.RestConnection;
using XmlUnpacker = GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers.XmlUnpacker;
using JsonUnpacker = GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers.JsonUnpacker;

namespace GarbeNix.TaskFactory.Components.UI.Sources.Rest.ViewModels
{
    public partial class RestSourceFormViewModel : SocialSourceBaseViewModel
    {
        #region Private Properties
        
        // Hold meta data for save later
        private IMetaDataWrapper _metaDataWrapper;
        // For communicating with UI Thread
        private readonly ITfDialogService _dialogService;
        // Holds variables
        private readonly IVariablesWrapper _variables;
        // Holds SaveMetaData callback
        private readonly SaveMetaData _saveMetaData;
        private readonly IServiceProvider _serviceProvider;
        private string _endPoint = string.Empty;
        private string _rootTokenPath = string.Empty;
        private ApiReturnFormat _apiReturnResultsFormat;
        private List<ListItem> _apiReturnResultsFormats;
        private string _cursorResultsTokenPath = string.Empty;
        private string _cursorQueryStringParameter = string.Empty;
        private string _cursorResultsFinishedValue = string.Empty;
        private string _postData = string.Empty;
        private string _contentType = string.Empty;
        private RelayCommand _closeCommand;

        private DataTable _testResults;
        private string _rawDataResults;
        private ObservableCollection<ConnectionManagerWrapper> _internalConnections;
        private ObservableCollection<OutputColumn> _outputColumns;
        private ConnectionManagerWrapper _selectedConnectionManager;
        private bool _isCreatingConnection;
        private List<ListItem> _dataTypes;
        private ObservableCollection<ExecutionStepVariableMapping> _authenticationResultsVariableMappings;

        private bool _isCursorUrlBased;
        private ObservableCollection<ListItem> _uiSteps;
        private bool _showAdvancedSettings;

        private List<ListItem> _httpMethods;
        private WebRequestMethod _httpMethod;
        private ObservableCollection<GarbeNix.TaskFactory.ConnectionManagers.RestConnection.Header> _headers;
        private int _executionTimeout;

        //All these local variables are used by the UI to figure out if it is
        //supposed to create a connection manager or select one for editing.
        //If the script writer needs to add more connection managers, they need
        //to add them into the constructor line "ConnectionManagers = BuildCo...".
        //Anything that is not in the collection will not populate the UI.
        //Script task writers will have to add more constants to this list.
        protected const string CreateNewRestConnectionManager = "<Create New Rest Connection...>";
        protected const string CreateNewRestOAuthConnectionManager = "<Create New Rest OAuth Connection...>";
        protected const string CreateNewRestO2AuthConnectionManager = "<Create New Rest OAuth2 Connection...>";

        private UiSteps _uiStep;
        private int _numberOfRetries;
        private int _roundTripPauseInSeconds;
        private ObservableCollection<IRestApiEndPoint> _configurationEndpoints;

        #endregion

        #region Constructor

        /// <summary>
        /// The wrapper is passed by ref, so the callback can replace the caller's reference to it.
        /// </summary>
        public delegate void SaveMetaData(ref IMetaDataWrapper wrapper, IEnumerable<ConnectionManagerWrapper> connections);

        public RestSourceFormViewModel(IMetaDataWrapper metaData,
                                 IServiceProvider serviceProvider,
                                 ITfDialogService dialogService,
                                 IEnumerable<ConnectionManagerWrapper> connections,
                                 IVariablesWrapper variables,
                                 SaveMetaData saveMetaData)
        {
            #region Parameter Check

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
                throw new ArgumentNullException("saveMetaData");
            }

            #endregion

            // Hold these for later use
            _metaDataWrapper = metaData;
            _dialogService = dialogService;
            _variables = variables;
            _saveMetaData = saveMetaData;
            _serviceProvider = serviceProvider;

            // The type names and placeholder texts here must stay in step with the switch in the
            // SelectedConnectionManager setter, which maps each placeholder back to the same type
            // name.
            _internalConnections = BuildConnectionManagersCollection(connections, new[] { "RestConnectionManagerTF", "RestOAuthConnectionManagerTF", "RestOAuth2ConnectionManagerTF" }, new[] { CreateNewRestConnectionManager, CreateNewRestOAuthConnectionManager, CreateNewRestO2AuthConnectionManager });

            SaveCommand = new RelayCommand(Save);
            // Preview is enabled only while an endpoint is entered.
            PreviewDataCommand = new RelayCommand(ExecutePreview, () => !string.IsNullOrEmpty(EndPoint));
            AddOutputCommand = new RelayCommand(AddOutput);
            RemoveOutputCommand = new RelayCommand<OutputColumn>(RemoveOutput);
            AddAuthenticationResultsMappingCommand = new RelayCommand(AddVariableMapping);
            RemoveAuthenticationResultsMappingCommand = new RelayCommand<ExecutionStepVariableMapping>(RemoveVariableMapping);
            StepChangedCommand = new RelayCommand<ListItem>(StepChanged);
            AddHeaderCommand = new RelayCommand(AddHeader);
            RemoveHeaderCommand = new RelayCommand<GarbeNix.TaskFactory.ConnectionManagers.RestConnection.Header>(RemoveHeader);
            ChooseConfigurationCommand = new RelayCommand<IRestApiEndPoint>(ChooseConfiguration);
            // Paired with the Unregister in Close.
            Messenger.Default.Register<RestApiEndpointParameterSetMessage>(this, OnRestApiParametersSet);
            
            // _internalConnections must be built before LoadProperties, which matches the saved
            // runtime connection ID against it.
            UiStep = UiSteps.ApiEndpoint;

            // Load the component's properties from the metadataWrapper
            LoadProperties();
        }
        #endregion

        #region Properties

        /// <summary>
        /// This method receives a message when ok is pressed on the list of parameters so we can fill
        /// in the values on the endpoint with the new keys
        /// </summary>
        /// <param name="message">Holds all the parameters and the endpoint.</param>
        private void OnRestApiParametersSet(RestApiEndpointParameterSetMessage message)
        {
            // Replace the url
            message.Endpoint.Url = ReplaceParameterValue(message.Parameters, message.Endpoint.Url);

            // Replace the post body
            if (!string.IsNullOrEmpty(message.Endpoint.PostBody))
            {
                message.Endpoint.PostBody = ReplaceParameterValue(message.Parameters, message.Endpoint.PostBody);
            }

            // Set the rest properties
            SetRestPropertiesWithConfiguration(message.Endpoint);
        }

        private string ReplaceParameterValue(IList<RestApiParameterWithValue> parameters, string value)
        {
            string tempValue = value;

            // Go through each of the parameters
            foreach (RestApiParameterWithValue parameter in parameters)
            {
                // A parameter with an empty value leaves its key text in place.
                if (string.IsNullOrEmpty(parameter.Value))
                {
                    continue;
                }

                // Replace the url
                var regex = new Regex(parameter.Key, RegexOptions.IgnoreCase);
                // The key is used as a case-insensitive regex pattern, and every match is
                // replaced. Key "USER_ID" with value "42" turns "/users/user_id/posts" into
                // "/users/42/posts". The value is a regex replacement string, so "$" sequences in
                // it are substitution tokens. Later parameters act on text already changed by
                // earlier ones.
                tempValue = regex.Replace(tempValue, parameter.Value);
            }

            return tempValue;
        }

        /// <summary>
        /// Called from the constructor, so fields are set directly without change notification.
        /// Everything runs in one try: a failure stops the loading that follows, leaving later
        /// fields at their defaults, and shows a message instead of throwing.
        /// </summary>
        private void LoadProperties()
        {
            try
            {
                // First grab the output columns
                _outputColumns = CreateOutputColumnsList(_metaDataWrapper.Outputs.First().OutputColumns);

                // Load IO Properties (which will fill out the visual controls automatically)
                _endPoint = GetValueFromProperties(_metaDataWrapper.CustomProperties, "End Point", string.Empty);
                _rootTokenPath = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Root Token Path", string.Empty);
                // Defaults when a property is missing: Json format, GET method, zero timeout,
                // retries and pause.
                _apiReturnResultsFormat = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Results Format", ApiReturnFormat.Json);
                _cursorResultsTokenPath = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Result Set Cursor Token Path", string.Empty);
                _cursorQueryStringParameter = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Cursor Query String Parameter", string.Empty);
                _cursorResultsFinishedValue = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Result Set Cursor Finished Value", string.Empty);
                _showAdvancedSettings = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Show Advanced Settings In UI", false);
                _httpMethod = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Http Method", WebRequestMethod.GET);
                _postData = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Post Data", string.Empty);
                _contentType = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Content Type", string.Empty);
                _executionTimeout = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Execution Timeout", 0);
                string authenticationResultsMappingStep = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Authentication Results Mapping Step", string.Empty);
                
                _isCursorUrlBased = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Is Cursor Url Based", false);
                _roundTripPauseInSeconds = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Round Trip Pause In Seconds", 0);
                _numberOfRetries = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Number Of Retries", 0);

                // If the authentication results mapping step is set then we need to populate the grid
                if (!string.IsNullOrEmpty(authenticationResultsMappingStep))
                {
                    // Get the deserialized results of the authentication mapping setp
                    RestExecutionMappingStep step = JsonConvert.DeserializeObject<RestExecutionMappingStep>(authenticationResultsMappingStep);

                    // Populate UI
                    AuthenticationResultsVariableMappings = new ObservableCollection<ExecutionStepVariableMapping>(step.VariableMappings);
                }
                else
                {
                    // Create a new mapping set for the UI
                    AuthenticationResultsVariableMappings = new ObservableCollection<ExecutionStepVariableMapping>();
                }

                string headers = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Headers", string.Empty);

                if (!string.IsNullOrEmpty(headers))
                {
                    var results = ListToXmlSerializer.DeserializeListObject<GarbeNix.TaskFactory.ConnectionManagers.RestConnection.Header>(headers);
                    this.Headers = new ObservableCollection<GarbeNix.TaskFactory.ConnectionManagers.RestConnection.Header>(results);
                }
                else
                {
                    Headers = new ObservableCollection<GarbeNix.TaskFactory.ConnectionManagers.RestConnection.Header>();
                }

                string xmlNamespaces = GetValueFromProperties(_metaDataWrapper.CustomProperties, "Xml Namespaces", string.Empty);

                if (!string.IsNullOrEmpty(xmlNamespaces))
                {
                    var results = ListToXmlSerializer.DeserializeListObject<XmlNamespace>(xmlNamespaces);
                    this.XmlNamespacesViewModel = new XmlNamespacesControlViewModel(_dialogService, new ObservableCollection<XmlNamespace>(results));
                }
                else
                {
                    XmlNamespacesViewModel = new XmlNamespacesControlViewModel(_dialogService, new ObservableCollection<XmlNamespace>());
                }
                
                // Prepopulate ConnectionManagers
                var rtc = _metaDataWrapper.RuntimeConnections.FirstOrDefault(x => x.Name == "RestConnection");
                string connectionManagerId = rtc == null ? string.Empty : rtc.ConnectionManagerID;

                if (!string.IsNullOrEmpty(connectionManagerId))
                {
                    // Match to the ids of the InternalConnections
                    _selectedConnectionManager = _internalConnections.FirstOrDefault(x => x.ID == connectionManagerId);

                    // Grab the configurations for the SelectedConnectionManager
                    if (_selectedConnectionManager?.Connection != null)
                    {
                        // Only connection types that implement IConfigurationEndpoints supply
                        // saved endpoints. Otherwise ConfigurationEndpoints stays null.
                        var restConnection = _selectedConnectionManager.Connection.InnerObject as IConfigurationEndpoints;

                        if (restConnection != null)
                        {
                            // Make these connections the pre-populated once
                            ConfigurationEndpoints =
                                new ObservableCollection<IRestApiEndPoint>(restConnection.GetEndpoints());
                        }
                    }
                }

                // The field was set without the property setter, so the Properties step label is
                // updated here.
                SetSettingsStepName(ApiReturnResultsFormat);
            }
            catch (Exception exc)
            {
                _dialogService.ShowMessage("Could not load properties. Error was '{0}'", exc.Message);
            }
        }

        public XmlNamespacesControlViewModel XmlNamespacesViewModel { get; private set; }

        /// <summary>
        /// String types get length 255 and no code page. DT_TEXT gets code page 1252, and all
        /// other types get zeros.
        /// </summary>
        public void SetOutputColumnDataType(OutputColumn column)
        {
            switch (column.DataType)
            {
                case DataType.DT_STR:
                case DataType.DT_WSTR:
                    SetOutputColumnDataTypeOptions(column, 255, 0, 0, 0);
                    break;
                case DataType.DT_NTEXT:
                    SetOutputColumnDataTypeOptions(column, 0, 0, 0, 0);
                    break;
                case DataType.DT_TEXT:
                    SetOutputColumnDataTypeOptions(column, 0, 0, 0, 1252);
                    break;
                default:
                    SetOutputColumnDataTypeOptions(column, 0, 0, 0, 0);
                    break;
            }

            // The collection is rebuilt so bound grids redraw; ObservableCollection does not raise
            // events when a property of an item changes.
            List<OutputColumn> cols = OutputColumns.ToList();
            OutputColumns = new ObservableCollection<OutputColumn>(cols);
        }

        private void SetOutputColumnDataTypeOptions(OutputColumn column, int length, int precision, int scale, int codePage)
        {
            column.Length = length;
            column.Precision = precision;
            column.Scale = scale;
            column.CodePage = codePage;
        }

        public bool IsCursorUrlBased
        {
            get { return _isCursorUrlBased; }
            set { _isCursorUrlBased = value; RaisePropertyChanged(() => IsCursorUrlBased); }
        }

        public UiSteps UiStep {
            get
            {
                return _uiStep;
            }
            set
            {
                if (_uiStep == value)
                    return;

                _uiStep = value;
                RaisePropertyChanged("UiStep");
            }
        }

        public ObservableCollection<ListItem> UiStepsList
        {
            get
            {
                // Built once and cached; SetSettingsStepName later changes the Text of the cached
                // Properties item.
                if (_uiSteps != null) return _uiSteps;

                // Create the list items
                // Try to keep the items in the same order as the uisteps or else
                // it will be confusing when you go to the previous button.
                _uiSteps = new ObservableCollection<ListItem>
                {
                    new ListItem("Api Endpoint", UiSteps.ApiEndpoint),
                    new ListItem("Properties", UiSteps.Properties),
                    new ListItem("Headers", UiSteps.Headers),
                    new ListItem("Cursor Settings", UiSteps.Cursor),
                    new ListItem("Authentication Results", UiSteps.AuthenticationResults),
                    new ListItem("Test Api", UiSteps.Preview),
                    new ListItem("Endpoints", UiSteps.Configuration)
                };
                
                return _uiSteps;
            }
        }

        // Special properties that only matters for the UI..
        private void SetSettingsStepName(ApiReturnFormat format)
        {
            // Labels the step after the format, e.g. Json gives "Json Properties". This requires
            // the Properties entry to stay in UiStepsList.
            UiStepsList.FirstOrDefault(x => (UiSteps)x.Value == UiSteps.Properties).Text = string.Format("{0} Properties", Enum.GetName(typeof (ApiReturnFormat), format));
            RaisePropertyChanged(() => UiStepsList);
        }

        public int NumberOfRetries
        {
            get { return _numberOfRetries; }
            set
            {
                // Notifications are skipped when the value does not change; the same rule applies
                // to UiStep and RoundTripPauseInSeconds.
                if (_numberOfRetries == value)
                    return;

                _numberOfRetries = value;
                RaisePropertyChanged("NumberOfRetries");
            }
        }

        public int ExecutionTimeout
        {
            get
            {
                return _executionTimeout;
            }
            set
            {
                _executionTimeout = value;
                RaisePropertyChanged(() => ExecutionTimeout);
            }
        }

        /// <summary>
        /// Sets or gets the selected item from the choice the user made for results format from
        /// Api. Either json, xml, or regular expression parsing.
        /// </summary>
        public ApiReturnFormat ApiReturnResultsFormat
        {
            get { return _apiReturnResultsFormat; }
            set
            {
                _apiReturnResultsFormat = value;
                RaisePropertyChanged(() => ApiReturnResultsFormat);
                RaisePropertyChanged(() => ReturnFormatRootLabel);
                  SetSettingsStepName(value);
            }
        }

        /// <summary>
        /// Sets or gets the round trip wait pause between requests if there is cursoring
        /// </summary>
        public int RoundTripPauseInSeconds
        {
            get { return _roundTripPauseInSeconds; }
            set
            {
                if (_roundTripPauseInSeconds == value)
                    return;

                _roundTripPauseInSeconds = value;
                RaisePropertyChanged("RoundTripPauseInSeconds");
            }
        }

        #region Result Set Cursoring Settings

        /// <summary>
        /// Sets or gets a value indicating the path to take to get to the cursor value
        /// </summary>
        public string CursorResultsTokenPath
        {
            get { return _cursorResultsTokenPath; }
            set
            {
                _cursorResultsTokenPath = value;
                RaisePropertyChanged(() => CursorResultsTokenPath);
            }
        }
        /// <summary>
        /// Sets or gets a value indicating the name of the query string parameter
        /// to append the value to. Could be something like page or startingFrom. 
        /// Whatever the api supports.
        /// </summary>
        public string CursorQueryStringParameter
        {
            get { return _cursorQueryStringParameter; }
            set
            {
                _cursorQueryStringParameter = value;
                RaisePropertyChanged(() => CursorQueryStringParameter);
            }
        }

        /// <summary>
        /// Sets or gets a value indicating the cursor token value from the results of
        /// an api call that indicates that the end of available results has been reached.
        /// Once found, cursoring will stop.
        /// </summary>
        public string CursorResultsFinishedValue
        {
            get { return _cursorResultsFinishedValue; }
            set
            {
                _cursorResultsFinishedValue = value;
                RaisePropertyChanged(() => CursorResultsFinishedValue);
            }
        }

        #endregion

        /// <summary>
        /// Properties things like return format and return tags in a nice list of simple name value pairs
        /// </summary>
        public List<ListItem> ApiReturnResultsFormats
        {
            get
            {
                if (_apiReturnResultsFormats == null)
                {
                    _apiReturnResultsFormats = GetListOfItemsFromEnum(typeof(ApiReturnFormat), null);
                }

                return _apiReturnResultsFormats;
            }
        }

        /// <summary>
        /// Sets or gets the http request verb.
        /// </summary>
        public List<ListItem> HttpMethods
        {
            get
            {
                if (_httpMethods == null)
                {
                    _httpMethods = GetListOfItemsFromEnum(typeof(WebRequestMethod), null);
                }
                return _httpMethods;
            }
        }

        /// <summary>
        /// Gets the current http method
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
        /// Gets a value indicating if the post data section should be visible.
        /// </summary>
        public bool IsPostDataVisible
        {
            // POST, PUT, PATCH and DELETE show the body editor. The HttpMethod setter raises this
            // property so visibility follows the method.
            get { return HttpMethod == WebRequestMethod.POST || HttpMethod == WebRequestMethod.PUT || HttpMethod == WebRequestMethod.PATCH || HttpMethod == WebRequestMethod.DELETE; }
        }

        /// <summary>
        /// Gets or sets the post data.
        /// </summary>
        public string PostData
        {
            get { return _postData; }
            set
            {
                _postData = value;
                RaisePropertyChanged(() => PostData);
            }
        }

        /// <summary>
        /// Gets or sets the content type.
        /// </summary>
        public string ContentType
        {
            get { return _contentType; }
            set
            {
                _contentType = value;
                RaisePropertyChanged(() => ContentType);
            }
        }

        // For the format, what should we say the root path should be?
        public string ReturnFormatRootLabel
        {
            get
            {
                // Raised from the ApiReturnResultsFormat setter. An unrecognised format uses the
                // Json label.
                switch (ApiReturnResultsFormat)
                {
                    case ApiReturnFormat.Json:
                        return "Root Json Path";
                    case ApiReturnFormat.Xml:
                        return "Root XPath Query";
                    case ApiReturnFormat.RegEx:
                        return "RegEx Parse Pattern";
                    default:
                        return "Root Json Path";
                }
            }
        }

        /// <summary>
        /// Sets or gets the root json path or if xml format, then the xxpath xml query.
        /// This is the root path for the data set the user wants to bring back.
        /// </summary>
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
        /// Gets or sets the endpoint.
        /// </summary>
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
        /// The connection manager for this component. This is not like other component connection managers. This 
        /// wraps a service task connection manager that is a lower level api.
        /// </summary>
        public ConnectionManagerWrapper SelectedConnectionManager
        {
            get { return _selectedConnectionManager; }
            // _isCreatingConnection drops the re-entrant set: CreateConnectionManager adds to
            // ConnectionManagers and raises its change, the bound selector writes this property
            // again, and that second write must not start another create dialog.
            set
            {
                // If you are already in the createConnection method, don't do it again
                if (_isCreatingConnection)
                    return;

                // The three create-new placeholders never stay selected. They are swapped for the
                // newly created manager, or for the "<Select Connection Manager>" entry when
                // creation does not happen.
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

                // Grab the configurations
                IConfigurationEndpoints restConnection = _selectedConnectionManager?.Connection?.InnerObject as IConfigurationEndpoints;

                if (restConnection != null)
                {
                    ConfigurationEndpoints = new ObservableCollection<IRestApiEndPoint>(restConnection.GetEndpoints());
                }

                RaisePropertyChanged(() => SelectedConnectionManager);
            }
        }

        public ObservableCollection<GarbeNix.TaskFactory.ConnectionManagers.RestConnection.Header> Headers
        {
            get { return _headers; }
            set
            {
                _headers = value;
                RaisePropertyChanged(() => Headers);
            }
        }

        public ObservableCollection<ExecutionStepVariableMapping> AuthenticationResultsVariableMappings
        {
            get
            {
                return _authenticationResultsVariableMappings;
            }
            set
            {
                _authenticationResultsVariableMappings = value;
                RaisePropertyChanged(() => AuthenticationResultsVariableMappings);
            }
        }

        /// <summary>
        /// The list of connection managers. This is for the lower level service task.
        /// </summary>
        public ObservableCollection<ConnectionManagerWrapper> ConnectionManagers
        {
            get { return _internalConnections; }
            set
            {
                _internalConnections = value;
                RaisePropertyChanged(() => ConnectionManagers);
            }
        }

        /// <summary>
        /// Destination table that was generated by this user
        /// </summary>
        public ObservableCollection<OutputColumn> OutputColumns
        {
            get { return _outputColumns; }
            set
            {
                _outputColumns = value;
                RaisePropertyChanged(() => OutputColumns);
            }
        }

        /// <summary>
        /// Holds the data table when the user hits the preview button. This is the
        /// resulting table that came back from the huge sequence of events in the 
        /// preview button.
        /// </summary>
        public DataTable TestResults
        {
            get { return _testResults; }
            set
            {
                _testResults = value;
                RaisePropertyChanged(() => TestResults);
            }
        }

        /// <summary>
        /// Holds the data results of the api endpoint preview call
        /// </summary>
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
        /// Meta data types
        /// </summary>
        public List<ListItem> DataTypes
        {
            get
            {
                // Built once; the excluded types come from GetDataTypesToExclude.
                if (_dataTypes != null) return _dataTypes;

                // Get the list of datatypes, but exclude some that 
                // we don't need like column, table, etc.
                int[] excludes = this.GetDataTypesToExclude();
                _dataTypes = this.GetListOfItemsFromEnum(typeof(DataType), excludes);

                return _dataTypes;
            }
        }

        /// <summary>
        /// All readOnly variables are non editable from UI. Anything not ready only can be set using UI config.
        /// </summary>
        public IList<VariableWrapper> Variables
        {
            // Read-only variables are left out. A new list is built on each read.
            get { return _variables.Variables.Where(x => !x.ReadOnly).ToList(); }
        }

        #region LoadConfigurationForScriptTask

        /// <summary>
        /// Gets the rest configuration file path.
        /// </summary>
        public string ConfigurationFilePath { get; private set; }

        #endregion

        #endregion

        #region Methods

        /// <summary>
        /// Opens the SSIS connection dialog for the given type and returns the wrapper to select.
        /// The flag is cleared in finally, so every path, including an exception, re-enables
        /// selection handling.
        /// </summary>
        private ConnectionManagerWrapper CreateConnectionManager(string connectionType)
        {
            try
            {
                //This flag is to stop the re-entrancy of createConnectionManager, because createConnectionManager
                //will inner change the PrimaryConnectionManager which will be called and start this entire
                //method over again. We need to kill the second call, but also accept new creations.
                _isCreatingConnection = true;

                //Use the service provider passed in from script component editor (StandardComponentUI)
                var svc = _serviceProvider.GetService(typeof(IDtsConnectionService)) as IDtsConnectionService;

                if (svc != null)
                {
                    // This is really the second call from the connectionCreation if you are creating a brand new connection mgr.
                    ArrayList items = svc.CreateConnection(connectionType);

                    // An empty or null list means no connection was created, as when the dialog is
                    // cancelled.
                    if (items != null && items.Count > 0)
                    {
                        var connMgr = items[0] as Microsoft.SqlServer.Dts.Runtime.ConnectionManager;

                        //Add to local collection of our checklist
                        _internalConnections.Add(new ConnectionManagerWrapper(connMgr));

                        // This will cause the binding on the PrimaryConnectionManager to fire.
                        RaisePropertyChanged(() => ConnectionManagers);

                        // Returns the wrapper just added, found by the new connection's ID.
                        return _internalConnections.FirstOrDefault(x => x.ID == connMgr.ID);
                    }

                    // return back the previous selected because you didn't create a new one.
                    return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
                }
            }
            catch
            {
                // Any failure is swallowed and falls back to the "<Select Connection Manager>"
                // entry.
                return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
            }
            finally
            {
                _isCreatingConnection = false;
            }

            // Reached only when the connection service is unavailable.
            return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
        }

        public ObservableCollection<IRestApiEndPoint> ConfigurationEndpoints
        {
            get { return _configurationEndpoints; }
            set
            {
                _configurationEndpoints = value;
                RaisePropertyChanged(() => ConfigurationEndpoints);
            }
        }

        public RelayCommand<ListItem> StepChangedCommand { get; private set; }
        private void StepChanged(ListItem item)
        {
            UiSteps selectedStep = (UiSteps)item.Value;
            UiStep = selectedStep;
        }

        public RelayCommand AddOutputCommand { get; private set; }
        public RelayCommand<OutputColumn> RemoveOutputCommand { get; private set; }

        public RelayCommand AddAuthenticationResultsMappingCommand { get; private set; }
        public RelayCommand<ExecutionStepVariableMapping> RemoveAuthenticationResultsMappingCommand { get; private set; }

        public RelayCommand AddHeaderCommand { get; private set; }
        public RelayCommand<GarbeNix.TaskFactory.ConnectionManagers.RestConnection.Header> RemoveHeaderCommand { get; private set; }

        public RelayCommand<IRestApiEndPoint> ChooseConfigurationCommand { get; private set; }
        private void ChooseConfiguration(IRestApiEndPoint endpoint)
        {
            if (endpoint == null)
            {
                return;
            }

            // Endpoints with parameters are applied later, in OnRestApiParametersSet, once the
            // parameter values are set. If sending the message throws a TargetInvocationException,
            // the error is shown and the endpoint is applied as is, with its placeholders
            // unreplaced.
            if (endpoint.Parameters != null && endpoint.Parameters.Any())
            {
                // Time to open the dialog for the parameters
                try
                {
                    // Fire off a message to say we need an endpoint with empty parameters
                    Messenger.Default.Send(new GetEndpointParametersValueMessage(endpoint));
                    return;
                }
                catch (TargetInvocationException exc)
                {
                    var inner = exc.InnerException;

                    _dialogService.ShowMessage(String.Format(CultureInfo.InvariantCulture, "Could not get the parameters. Error was '{0}'", inner.Message), "Error opening Access Token UI");
                }
            }

            SetRestPropertiesWithConfiguration(endpoint);
        }

        /// <summary>
        /// Copies a saved endpoint into the form. OutputColumns and RootTokenPath are always
        /// replaced. Headers, cursor settings and authentication mappings keep their current values
        /// when the endpoint has none.
        /// </summary>
        private void SetRestPropertiesWithConfiguration(IRestApiEndPoint endpoint)
        {
            // Then set the stuff manually, which will update the UI in the mean time
            EndPoint = endpoint.Url;
            HttpMethod = (WebRequestMethod)endpoint.HttpMethod;
            // Setting the format through the property also renames the Properties step and
            // refreshes the root label.
            ApiReturnResultsFormat = (ApiReturnFormat)endpoint.ReturnType;
            OutputColumns = new ObservableCollection<OutputColumn>(endpoint.OutputColumns);
            PostData = endpoint.PostBody;

            if (endpoint.Headers != null)
            {
                Headers = new ObservableCollection<GarbeNix.TaskFactory.ConnectionManagers.RestConnection.Header>(
                    endpoint.Headers.Select(x => new GarbeNix.TaskFactory.ConnectionManagers.RestConnection.Header(x.Name, x.Value)));
            }

            // Paging
            RootTokenPath = endpoint.RootJsonPath;

            if (endpoint.Paging != null)
            {
                CursorResultsTokenPath = endpoint.Paging.PagingToken;
                CursorQueryStringParameter = endpoint.Paging.PagingQueryStringValue;
                CursorResultsFinishedValue = endpoint.Paging.IsFinishedPagingValue;
                IsCursorUrlBased = endpoint.Paging.IsPagingTokenUrl;
            }

            // Authentication
            if (endpoint.AuthenticationResults != null)
            {
                // Map to local source models
                AuthenticationResultsVariableMappings = new ObservableCollection<ExecutionStepVariableMapping>(
                    endpoint.AuthenticationResults.Select(x => new ExecutionStepVariableMapping() { TokenPath = x.Name, VariableName = x.Value }));

            }

            // Set the ui to the Api Endpoint step so they can view the settings
            UiStep = UiSteps.ApiEndpoint;
        }

        private void AddHeader()
        {
            Headers.Add(new GarbeNix.TaskFactory.ConnectionManagers.RestConnection.Header() { Name = "Name", Value = "Value" });
            RaisePropertyChanged(() => Headers);
        }

        private void RemoveHeader(GarbeNix.TaskFactory.ConnectionManagers.RestConnection.Header mapping)
        {
            Headers.Remove(mapping);
            RaisePropertyChanged(() => Headers);
        }

        private void AddVariableMapping()
        {
            AuthenticationResultsVariableMappings.Add(new ExecutionStepVariableMapping());
            RaisePropertyChanged(() => AuthenticationResultsVariableMappings);
        }

        private void RemoveVariableMapping(ExecutionStepVariableMapping mapping)
        {
            AuthenticationResultsVariableMappings.Remove(mapping);
            RaisePropertyChanged(() => AuthenticationResultsVariableMappings);
        }

        /// <summary>
        /// New columns start as DT_WSTR with length 50, not the 255 that SetOutputColumnDataType
        /// assigns to string types.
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
                Name = "NewColumn",
            });

            RaisePropertyChanged(() => OutputColumns);
        }

        private void RemoveOutput(OutputColumn output)
        {
            try
            {
                // Any answer other than Yes leaves the column in place.
                DialogResult win = _dialogService.ShowMessage("Are you sure you want to delete this output column?", "Delete Output?", MessageBoxButtons.YesNo);

                if (win != DialogResult.Yes)
                    return;

                _outputColumns.Remove(output);
                RaisePropertyChanged(() => OutputColumns);
            }
            catch(Exception exc)
            {
                _dialogService.ShowErrorMessage(exc.Message, "Error occurred removing output");
            }
        }

        public RelayCommand PreviewDataCommand { get; private set; }
        public RelayCommand SaveCommand { get; private set; }


        public ICommand CloseCommand
        {
            // Created on first use; CanClose always allows closing.
            get { return _closeCommand ?? (_closeCommand = new RelayCommand(Close, CanClose)); }
        }

        public virtual void Close()
        {
            // Removes the registration made in the constructor before the view is asked to close.
            // While registered, this instance handles every RestApiEndpointParameterSetMessage
            // that is sent.
            Messenger.Default.Unregister<RestApiEndpointParameterSetMessage>(this, OnRestApiParametersSet);
            RequestClose?.Invoke(this, EventArgs.Empty);
        }

        public event EventHandler RequestClose;

        public virtual bool CanClose()
        {
            return true;
        }
        
        /// <summary>
        /// Attempts to connect the connection manager and read in some rows into the form
        /// </summary>
        private void ExecutePreview()
        {
            // A placeholder entry cannot be previewed; only a real connection manager can be
            // acquired.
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
                // AcquireConnection gets a null transaction. If the connection is not an
                // IRestConnection, the null client throws on the next lines and the failure is
                // shown as a preview error.
                var client = SelectedConnectionManager.Connection.AcquireConnection(null) as IRestConnection;

                SetConnectionHeaders(client);
                var connectionManager = client as RestConnection;
                client.ExecutionTimeout = _executionTimeout;

                var authenticationResults = connectionManager == null ? string.Empty : connectionManager.AuthenticationResults;

                // Are we skipping authentication?
                if (connectionManager != null && !connectionManager.SkipAuthentication && !string.IsNullOrEmpty(authenticationResults))
                {
                    // Map the results of the authentication if any mapping setting are there
                    SetVariablesToRestResults(authenticationResults, client.ApiReturnFormat);
                }

                // The variables are set before this check and before the endpoint and post data
                // are passed through ReplaceVariableValue with _variables. A RegEx column with a
                // bad index stops the preview before any request is sent.
                if (!ValidateColumnMetadata(OutputColumns, ApiReturnResultsFormat))
                {
                    return;
                }

                string results = client.GetStringFromEndPoint(ReplaceVariableValue(_endPoint, _variables), new List<EndpointParameterWithValue>(), _httpMethod, ReplaceVariableValue(_postData, _variables), _contentType);

                // The pretty-printed text is only for display; unpacking below uses the raw
                // results.
                RawDataResults = PrettyFormatting.PrettyFormattingFactory.GetPrettyFormat((PrettyFormatting.PrettyFormattingFactory.PrettyFormatTypeEnum)ApiReturnResultsFormat).Format(results);

                //Setup the queries in the unpacker
                var queries = OutputColumns.Where(y => y.ColumnMetadata != null && !string.IsNullOrEmpty(y.ColumnMetadata.ToString())).ToDictionary(x => x.Name, x => x.ColumnMetadata.ToString());

                var resultsTable = new System.Data.DataTable();

                //Add all columns in before hand, because GetDataTable will fail for all rows in the table if it find a null value
                //System.Data.DataTable will be inferred by the first row of data items, so we want the null's to default
                //to empty strings or else it will be string.

                // Add Columns to data table for being populated with api results
                // So the grid can render out the headers.
                foreach (var column in OutputColumns.Select(setting => new System.Data.DataColumn(setting.Name)))
                {
                    resultsTable.Columns.Add(column);
                }

                // Grab unpacker so we can unpack the results
                var unpacker = GetUnpacker(ApiReturnResultsFormat, queries, RootTokenPath);

                // For each row of results
                foreach (Dictionary<string, object> result in unpacker.UnpackData(results))
                {
                    // Create a new row
                    var row = resultsTable.NewRow();

                    // Populate columns in row
                    foreach (var keyValue in result)
                    {
                        // A null value is stored as an empty string so every cell has a value.
                        row[keyValue.Key] = keyValue.Value == null ? string.Empty : keyValue.Value;
                    }
                    
                    // Add row to result output, which will populate grid
                    resultsTable.Rows.Add(row);
                }

                TestResults = resultsTable;
            }
            catch (Exception exc)
            {
                _dialogService.ShowMessage(String.Format("An error occurred while running the preview. Error was '{0}'", exc.Message), "Preview Failed");
            }
        }

        private bool ValidateColumnMetadata(ObservableCollection<OutputColumn> outputColumns, ApiReturnFormat format)
        {
            // The metadata for columns is used to find parsed content for the regex
            // If it is not a regex index then probably cannnot get to this point due to reaching
            // an exception
            if (format == ApiReturnFormat.RegEx)
            {
                // Make sure the metadata is an integer value. Otherwise regex will fail.
                foreach (var column in outputColumns)
                {
                    int integerOut;

                    if (!int.TryParse(column.ColumnMetadata.ToString(), out integerOut))
                    {
                        _dialogService.ShowMessage(String.Format(CultureInfo.InvariantCulture, "Column '{0}' has an invalid Regex Index. The value must be an integer value.", column.Name), "Invalid Regex Index");
                        return false;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Replaces the connection's headers with the form's headers, variable references resolved,
        /// followed by the headers the connection already had.
        /// </summary>
        private void SetConnectionHeaders(IRestConnection connection)
        {
            // Matches variable references such as "User::ApiKey", with an optional trailing
            // ",Word" part.
            var regex = new Regex(@"([\$a-zA-Z0-9_]+::[a-zA-Z0-9_]+)(,([a-zA-Z]+))?");

            List<GarbeNix.TaskFactory.ConnectionManagers.RestConnection.Header> uiHeaders = new List<GarbeNix.TaskFactory.ConnectionManagers.RestConnection.Header>();

            foreach (var header in Headers)
            {
                // Each "Scope::Name" reference within the value is replaced by that variable's
                // value. For example, "Bearer User::ApiKey" takes the variable's value after
                // "Bearer ", and "Bearer abc" is sent unchanged. When no variable has exactly the
                // reference's name, or its value is null, the reference becomes empty text.
                string value = regex.Replace(header.Value, m => _variables.Variables.FirstOrDefault(x => x.Name == m.Value)?.Value?.ToString() ?? string.Empty);

                uiHeaders.Add(new GarbeNix.TaskFactory.ConnectionManagers.RestConnection.Header(header.Name, value));
            }

            // Append the connection's own headers after the headers from the UI
            uiHeaders.AddRange(connection.Headers.Select(header => new GarbeNix.TaskFactory.ConnectionManagers.RestConnection.Header(header.Name, header.Value)));

            connection.Headers = uiHeaders;
        }

        private IUnpacker GetUnpacker(ApiReturnFormat packedDataFormat, Dictionary<string, string> queries, string rootPath)
        {
            switch (packedDataFormat)
            {
                case ApiReturnFormat.Xml:
                    return new XmlUnpacker(queries, rootPath, XmlNamespacesViewModel?.Namespaces);
                case ApiReturnFormat.Json:
                    return new JsonUnpacker(queries, rootPath);
                case ApiReturnFormat.RegEx:
                    return new StringUnpacker(rootPath, queries);
                default:
                    return null;
            }
        }

        /// <summary>
        /// Does nothing when there are no mappings or when unpacking returns no rows.
        /// </summary>
        private void SetVariablesToRestResults(string results, ApiReturnFormat format)
        {
            if (AuthenticationResultsVariableMappings == null)
            {
                return;
            }

            // Get the queries as a dictionary to be unpacked
            Dictionary<string, string> queries = AuthenticationResultsVariableMappings.ToDictionary(x => x.VariableName, y => y.TokenPath);

            // Get unpacker
            var unpacker = this.GetUnpacker(format, queries, string.Empty);

            // Unpack!
            List<Dictionary<string, object>> unpackedResults = null;
            unpackedResults = unpacker.UnpackData(results);

            // Now loop through the results
            if (unpackedResults == null || unpackedResults.Count <= 0)
            {
                return;
            }

            // When several rows come back, later rows overwrite earlier ones, so the last row's
            // values stay in the variables.
            foreach(var result in unpackedResults)
            {
                foreach(var value in result)
                {
                    //Check for variables that match the result key. We set the variable after we pull the REST results
                    if (this._variables.Variables.Any(x => x.Name == value.Key))
                    {
                        this._variables.Variables.First(x => x.Name == value.Key).Value = value.Value;
                    }
                }
            }
        }

        /// <summary>
        /// Writes the settings back under the names LoadProperties reads, each output column's query as its
        /// "Token Path", then hands the wrapper and the chosen connection manager to the view and closes.
        /// </summary>
        private void Save()
        {
            try
            {
                string messages = Validate();
                if (!string.IsNullOrEmpty(messages))
                {
                    _dialogService.ShowMessage(messages, "Validation Failed");
                    return;
                }

                foreach (var column in _outputColumns)
                {
                    SetProperty(column.Properties, "Token Path", column.ColumnMetadata);
                }

                _metaDataWrapper.Outputs.First().OutputColumns = _outputColumns;

                var properties = _metaDataWrapper.CustomProperties;
                SetProperty(properties, "End Point", _endPoint);
                SetProperty(properties, "Root Token Path", _rootTokenPath);
                SetProperty(properties, "Results Format", _apiReturnResultsFormat);
                SetProperty(properties, "Result Set Cursor Token Path", _cursorResultsTokenPath);
                SetProperty(properties, "Cursor Query String Parameter", _cursorQueryStringParameter);
                SetProperty(properties, "Result Set Cursor Finished Value", _cursorResultsFinishedValue);
                SetProperty(properties, "Show Advanced Settings In UI", _showAdvancedSettings);
                SetProperty(properties, "Http Method", _httpMethod);
                SetProperty(properties, "Post Data", _postData);
                SetProperty(properties, "Content Type", _contentType);
                SetProperty(properties, "Execution Timeout", _executionTimeout);
                SetProperty(properties, "Is Cursor Url Based", _isCursorUrlBased);
                SetProperty(properties, "Round Trip Pause In Seconds", _roundTripPauseInSeconds);
                SetProperty(properties, "Number Of Retries", _numberOfRetries);
                SetProperty(properties, "Authentication Results Mapping Step",
                    AuthenticationResultsVariableMappings == null || AuthenticationResultsVariableMappings.Count == 0
                        ? string.Empty
                        : JsonConvert.SerializeObject(new RestExecutionMappingStep { VariableMappings = AuthenticationResultsVariableMappings.ToList() }));
                SetProperty(properties, "Headers",
                    ListToXmlSerializer.SerializeListObject(new List<GarbeNix.TaskFactory.ConnectionManagers.RestConnection.Header>(Headers ?? new ObservableCollection<GarbeNix.TaskFactory.ConnectionManagers.RestConnection.Header>())));
                SetProperty(properties, "Xml Namespaces",
                    ListToXmlSerializer.SerializeListObject(new List<XmlNamespace>(XmlNamespacesViewModel?.Namespaces ?? new ObservableCollection<XmlNamespace>())));

                SelectedConnectionManager.IsSelected = true;
                _saveMetaData(ref _metaDataWrapper, _internalConnections);
                Close();
            }
            catch (Exception e)
            {
                _dialogService.ShowErrorMessage(e.Message, "Error Occurred");
            }
        }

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
        /// Returns all problems joined with newlines; an empty string means the settings are valid.
        /// </summary>
        private string Validate()
        {
            string message = string.Empty;

            if (SelectedConnectionManager == null || SelectedConnectionManager.Name == "<Select Connection Manager>")
            {
                message += "Select a connection manager.\n";
            }

            if (string.IsNullOrEmpty(EndPoint))
            {
                message += "API Endpoint cannot be empty.\n";
            }

            if (OutputColumns.Count == 0)
            {
                message += "There are no Output Columns defined.\n";
            }

            // Output column checks are appended even when earlier checks already failed, so the
            // user sees every problem at once.
            message += ValidateOutputColumns(OutputColumns);

            return message;
        }

        #endregion

        /// <summary>
        /// The numeric values do not follow the step order. Navigation order comes from the order
        /// of UiStepsList, not from these numbers.
        /// </summary>
        public enum UiSteps
        {
            [Description("Api Endpoint / Output Columns")]
            ApiEndpoint = 1,
            [Description("Authentication Results")]
            AuthenticationResults = 2,
            [Description("Headers")]
            Headers = 5,
            [Description("Properties")]
            Properties = 6,
            [Description("Cursor Settings")]
            Cursor = 3,
            [Description("Preview / Test Api")]
            Preview = 4,
            [Description("Load Configuration")]
            Configuration = 7
        }
    }
}
