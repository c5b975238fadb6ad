/*
 * Backs the editing form for a LinkedIn source component by loading its stored custom properties,
 * first output's columns and runtime connection from an IMetaDataWrapper into bindable properties,
 * and writing them back when the user saves. The constructor checks every dependency, collects the
 * social OAuth connections, builds the commands and copies the configured endpoints before
 * LoadProperties fills the fields directly. Picking an endpoint resets the URL, root path, help
 * link and parameters, and can replace the output columns. Preview acquires the chosen connection,
 * substitutes variables into the URL and parameter values, fetches raw text and unpacks it with
 * JsonUnpacker into a DataTable with one column per output column. Save validates, copies each
 * column's ColumnMetadata into its "Token Path" property, writes the properties, passes the
 * wrapper and connection list to the SaveMetaData delegate and then raises RequestClose.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Windows.Input;
using Microsoft.SqlServer.Dts.Runtime.Design;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using System.Collections.ObjectModel;
using GarbeNix.TaskFactory.Components.Sources.LinkedIn;
using GarbeNix.TaskFactory.Components.UI.Sources.SocialBase;
using GarbeNix.TaskFactory.ConnectionManagers.SocialOAuth;
using GarbeNix.TaskFactory.Models;
using GalaSoft.MvvmLight.Command;
using Microsoft.SqlServer.Dts.Runtime;
using ConnectionManager = Microsoft.SqlServer.Dts.Runtime.ConnectionManager;
using System.Linq;
using System.Windows;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;

namespace GarbeNix.TaskFactory.Components.UI.Sources.LinkedIn.ViewModels
{
    /// <summary>
    /// View model for the LinkedIn source form: fields hold the edited state, public properties
    /// raise change notifications for binding, and commands drive preview, column editing and save.
    /// </summary>
    public class LinkedInSourceFormViewModel : SocialSourceBaseViewModel
    {
        /// <summary>
        /// Not readonly because Save passes it by ref to the SaveMetaData delegate, which may
        /// replace the instance this view model keeps.
        /// </summary>
        private IMetaDataWrapper _metaDataWrapper;
        private readonly ITfDialogService _dialogService;
        private readonly IRestApiConfiguration _socialConfiguration;
        private readonly IVariablesWrapper _variables;
        private readonly SaveMetaData _saveMetaData;
        private readonly IServiceProvider _serviceProvider;
        private RelayCommand _closeCommand;
        private DataTable _testResults;
        private string _rawDataResults;

        /// <summary>
        /// Free-text endpoint URL that is stored and previewed; it is separate from
        /// _selectedEndPoint, so it can hold a URL that matches no configured endpoint.
        /// </summary>
        private string _endPoint = string.Empty; 
        private string _rootTokenPath = string.Empty;
        private LinkedInSource.RootTokenTypeEnum _rootTokenType = LinkedInSource.RootTokenTypeEnum.Object;
        private ObservableCollection<ConnectionManagerWrapper> _internalConnections;
        private ObservableCollection<OutputColumn> _outputColumns;
        private ObservableCollection<SocialEndpointParameterWithValue> _parameters;
        private ConnectionManagerWrapper _selectedConnectionManager;
        /// <summary>
        /// Set only while CreateConnectionManager runs; the SelectedConnectionManager setter
        /// ignores assignments while it is true.
        /// </summary>
        private bool isCreatingConnection;
        /// <summary>
        /// Both lists are built on first read and then cached for the life of the view model.
        /// </summary>
        private List<ListItem> _tokenTypes;
        private List<ListItem> _dataTypes;
        private ObservableCollection<IRestApiEndPoint> _endPoints;
        private IRestApiEndPoint _selectedEndPoint;
        private string _endPointApiHelpUrl;

        /// <summary>
        /// Save callback; the ref parameter lets the callee hand back a different wrapper, which
        /// then replaces _metaDataWrapper.
        /// </summary>
        public delegate void SaveMetaData(
            ref IMetaDataWrapper wrapper,
            IEnumerable<ConnectionManagerWrapper> connections);

        /// <summary>
        /// Raised by Close and at the end of a successful Save so the hosting window can shut.
        /// </summary>
        public event EventHandler RequestClose;

        /// <summary>
        /// Any null argument throws ArgumentNullException before any state is set.
        /// </summary>
        public LinkedInSourceFormViewModel(
            IMetaDataWrapper metaData,
            IServiceProvider serviceProvider,
            ITfDialogService dialogService,
            IEnumerable<ConnectionManagerWrapper> connections,
            IRestApiConfiguration socialConfiguration,
            IVariablesWrapper variables,
            SaveMetaData saveMetaData)
        {
            if (metaData == null)
                throw new ArgumentNullException("metaData");
            if (serviceProvider == null)
                throw new ArgumentNullException("serviceProvider");
            if (dialogService == null)
                throw new ArgumentNullException("dialogService");
            if (connections == null)
                throw new ArgumentNullException("connections");
            if (socialConfiguration == null)
                throw new ArgumentNullException("socialConfiguration");
            if (variables == null)
                throw new ArgumentNullException("variables");
            if (saveMetaData == null)
                throw new ArgumentNullException("saveMetaData");

            _metaDataWrapper = metaData;
            _dialogService = dialogService;
            _socialConfiguration = socialConfiguration;
            _variables = variables;
            _saveMetaData = saveMetaData;
            _serviceProvider = serviceProvider;

            // Collect the connection managers 
            _internalConnections = BuildConnectionManagersCollection(connections, "SocialOAuthConnectionTF");

            // Define commands 
            SaveCommand = new RelayCommand(Save);
            // The command can run only while EndPoint is non-empty; ExecutePreview repeats the
            // check in case it is invoked directly.
            PreviewDataCommand = new RelayCommand(ExecutePreview, () => !string.IsNullOrEmpty(EndPoint));
            AddOutputCommand = new RelayCommand(AddOutput);
            RemoveOutputCommand = new RelayCommand<OutputColumn>(RemoveOutput);
            ViewApiDocumentCommand = new RelayCommand<string>(ViewApiDocument);

            // Must run before LoadProperties, which looks up the stored endpoint URL in EndPoints.
            _endPoints = new ObservableCollection<IRestApiEndPoint>(socialConfiguration.EndPoints);

            // Load the properties from the pipelineObject 
            LoadProperties();
        }

        /// <summary>
        /// Writes the backing fields directly, so no change notifications fire; it is meant to run
        /// once during construction, before the view binds.
        /// </summary>
        private void LoadProperties()
        {
            // First() throws InvalidOperationException if the component has no outputs, so at
            // least one output is required.
            _outputColumns = CreateOutputColumnsList(_metaDataWrapper.Outputs.First().OutputColumns);
            string selectedEndPointUrl = this.GetValueFromProperties(
                _metaDataWrapper.CustomProperties,
                "Selected End Point",
                string.Empty);

            if (!string.IsNullOrEmpty(selectedEndPointUrl))
            {
                // Matched by exact URL; if the stored URL is not among the configured endpoints,
                // SelectedEndPoint stays null and the help link empty, but EndPoint below still
                // loads.
                IRestApiEndPoint selectedEndPoint = EndPoints.FirstOrDefault(x => x.Url == selectedEndPointUrl);
                if (selectedEndPoint != null)
                {
                    _selectedEndPoint = selectedEndPoint;
                    _endPointApiHelpUrl = selectedEndPoint.ApiHelpUrl;
                }
            }

            _endPoint = this.GetValueFromProperties(
                _metaDataWrapper.CustomProperties,
                "End Point",
                string.Empty);
            // A package with no stored root token type loads as Object, the runtime's
            // default.
            _rootTokenType = this.GetValueFromProperties(
                _metaDataWrapper.CustomProperties,
                "Root Token Type",
                LinkedInSource.RootTokenTypeEnum.Object);

            _rootTokenPath = this.GetValueFromProperties(
                _metaDataWrapper.CustomProperties,
                "Root Token Path",
                string.Empty);

            // The stored parameters string is deserialized by ListToXmlSerializer, the same
            // serializer Save uses to write it.
            var endPointJsonParams = this.GetValueFromProperties(
                _metaDataWrapper.CustomProperties,
                "End Point Parameters",
                string.Empty);

            if (!string.IsNullOrEmpty(endPointJsonParams))
            {
                _parameters = new ObservableCollection<SocialEndpointParameterWithValue>(
                    ListToXmlSerializer.DeserializeListObject<SocialEndpointParameterWithValue>(endPointJsonParams));
                // Descriptions are refreshed from the selected endpoint's parameter definitions,
                // matched by name; a stored parameter with no match keeps whatever description it
                // was deserialized with.
                if (_selectedEndPoint != null)
                {
                    foreach (var param in _parameters)
                    {
                        var p = _selectedEndPoint.Parameters.FirstOrDefault(x => x.Name == param.Name);
                        if (p != null)
                        {
                            param.Description = p.Description;
                        }
                    }
                }
            }
            else
            {
                // An empty or missing stored value gives an empty collection rather than null, so
                // the preview and save code can enumerate it.
                _parameters = new ObservableCollection<SocialEndpointParameterWithValue>();
            }

            // The runtime connection named "SOCIALOAUTHCONNECTION" carries the connection manager
            // ID, which is matched against the wrapped connections by ID.
            var connection = _metaDataWrapper.RuntimeConnections
                .FirstOrDefault(x => x.Name == "SOCIALOAUTHCONNECTION");

            string connectionManagerId = connection == null ? string.Empty : connection.ConnectionManagerID;

            // If the ID matches no wrapper, the selection stays null and Validate will then block
            // saving.
            if (!string.IsNullOrEmpty(connectionManagerId))
                _selectedConnectionManager =
                    _internalConnections.FirstOrDefault(x => x.ID == connectionManagerId);
        }

        /// <summary>
        /// Moves each column's "Token Path" property value into ColumnMetadata so the grid can edit
        /// the path; Save copies it back. The returned collection holds the same OutputColumn
        /// instances, so the change is visible in it.
        /// </summary>
        ObservableCollection<OutputColumn> CreateOutputColumnsList(IList<OutputColumn> columns)
        {
            var output = new ObservableCollection<OutputColumn>(columns);
            foreach (var column in columns)
            {
                var tokenProp = column.Properties.FirstOrDefault(x => x.Name == "Token Path");
                if (tokenProp != null)
                {
                    column.ColumnMetadata = tokenProp.Value;
                }
            }
            return output;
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

        public ObservableCollection<SocialEndpointParameterWithValue> EndPointParameters
        {
            get { return _parameters; }
            set 
            {
                _parameters = value;
                RaisePropertyChanged(() => EndPointParameters);
            }
        }

        /// <summary>
        /// Setting an endpoint raises its own notification first and then pushes that endpoint's
        /// defaults into the other properties.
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
        /// Looks the endpoint up again in EndPoints by URL and stops quietly if it is not there.
        /// Otherwise it overwrites EndPoint, RootTokenPath and the help URL and rebuilds the
        /// parameter list with empty values; an endpoint defining two parameters yields two entries
        /// with Value "" and the definitions' descriptions.
        /// </summary>
        private void UpdateEndPointProperties(IRestApiEndPoint selectedEndPoint)
        {
            var endPoint = EndPoints.FirstOrDefault(x => x.Url == selectedEndPoint.Url);
            if (endPoint == null)
                return;

            EndPoint = endPoint.Url;
            RootTokenPath = endPoint.RootJsonPath;
            EndPointApiHelpUrl = endPoint.ApiHelpUrl;

            var parameters = new ObservableCollection<SocialEndpointParameterWithValue>();
            foreach (var param in endPoint.Parameters)
            {
                parameters.Add(new SocialEndpointParameterWithValue(param.Name, string.Empty)
                {
                    Description = param.Description
                });
            }
            EndPointParameters = new ObservableCollection<SocialEndpointParameterWithValue>(parameters);

            // Output columns are replaced only when the endpoint defines some, so an endpoint with
            // none leaves the user's columns untouched.
            if (endPoint.OutputColumns.Count > 0)
            {
                // The new collection holds the endpoint's own OutputColumn instances, so later
                // grid edits change those objects.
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

        public string RootTokenPath
        {
            get { return _rootTokenPath; }
            set
            {
                _rootTokenPath = value;
                RaisePropertyChanged(() => RootTokenPath);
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

        public LinkedInSource.RootTokenTypeEnum RootTokenType
        {
            get { return _rootTokenType; }
            set
            {
                _rootTokenType = value;
                RaisePropertyChanged(() => RootTokenType);
            }
        }

        /// <summary>
        /// Choosing the entry named CreateNewConnectionManager opens connection creation and
        /// selects whatever it returns; any other value is selected as given.
        /// </summary>
        public ConnectionManagerWrapper SelectedConnectionManager
        {
            get { return _selectedConnectionManager; }
            set
            {
                // Assignments arriving while a new connection is being created and added to the
                // bound list are dropped.
                if (isCreatingConnection)
                {
                    return;
                }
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
        /// Expose the connection manager collection to the view 
        /// </summary>
        public ObservableCollection<ConnectionManagerWrapper> SocialConnectionManagers
        {
            get { return _internalConnections; }
            set
            {
                _internalConnections = value;
                RaisePropertyChanged(() => SocialConnectionManagers);
            }
        }

        /// <summary>
        /// Expose the Output Columns to the view 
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

        public List<ListItem> TokenTypes
        {
            // Built from every RootTokenTypeEnum value, with no exclusions.
            get { return _tokenTypes ?? (_tokenTypes = GetListOfItemsFromEnum(typeof(LinkedInSource.RootTokenTypeEnum), null)); }
        }

        public List<ListItem> DataTypes
        {
            get
            {
                if (_dataTypes != null)
                    return _dataTypes;

                // Types returned by GetDataTypesToExclude are left out of the DataType list.
                var exclusions = GetDataTypesToExclude();
                _dataTypes = GetListOfItemsFromEnum(typeof(DataType), exclusions);
                return _dataTypes;
            }
        }

        /// <summary>
        /// Asks the designer's IDtsConnectionService to create a "SocialOAuthConnectionTF"
        /// connection; the first one created is wrapped, added to the list and returned. If the
        /// service is missing, nothing is created or creation throws, the "&lt;Select Connection
        /// Manager&gt;" entry is returned instead, or null if the list has none.
        /// </summary>
        private ConnectionManagerWrapper CreateConnectionManager()
        {
            try
            {

                isCreatingConnection = true;
                var connService = _serviceProvider.GetService(typeof(IDtsConnectionService)) as IDtsConnectionService;
                if (connService != null)
                {
                    System.Collections.ArrayList conns = connService.CreateConnection("SocialOAuthConnectionTF");

                    if (conns != null && conns.Count > 0)
                    {
                        var manager = conns[0] as ConnectionManager;
                        _internalConnections.Add(new ConnectionManagerWrapper(manager));
                        RaisePropertyChanged(() => SocialConnectionManagers);
                        return _internalConnections.FirstOrDefault(x => x.ID == manager.ID);
                    }
                    return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
                }
            }
            catch (Exception)
            { }
            finally
            {
                // Runs on every path, including caught exceptions, so later selections are not
                // ignored.
                isCreatingConnection = false;
            }
            return _internalConnections.FirstOrDefault(x => x.Name == "<Select Connection Manager>");
        }

        public RelayCommand<string> ViewApiDocumentCommand { get; private set; }

        /// <summary>
        /// Null or empty URLs are ignored; otherwise Process.Start hands the URL to the shell to
        /// open.
        /// </summary>
        private void ViewApiDocument(string helpUrl)
        {
            if (!string.IsNullOrEmpty(helpUrl))
              Process.Start(helpUrl);
        }

        public RelayCommand AddOutputCommand { get; private set; }

        public RelayCommand<OutputColumn> RemoveOutputCommand { get; private set; }

        /// <summary>
        /// Every new column defaults to a 50-character DT_WSTR with no token path and the name
        /// "NewColumn", so adding twice gives two columns with the same name.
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
        /// Any answer other than Yes cancels; an exception during removal is shown as an error
        /// instead of propagating.
        /// </summary>
        private void RemoveOutput(OutputColumn output)
        {
            try
            {
                if (_dialogService.ShowMessage("Are you sure you want to delete this output column?",
                    "Delete Output?", System.Windows.Forms.MessageBoxButtons.YesNo) != System.Windows.Forms.DialogResult.Yes)
                {
                    return;
                }

                _outputColumns.Remove(output);
                RaisePropertyChanged(() => OutputColumns);
            }
            catch (Exception e)
            {
                _dialogService.ShowErrorMessage(e.Message, "Error occurred removing output");
            }
        }

        public RelayCommand PreviewDataCommand { get; private set; }

        public RelayCommand SaveCommand { get; private set; }
  
        /// <summary>
        /// Created on first read and then reused.
        /// </summary>
        public ICommand CloseCommand
        {
            get
            {
                return _closeCommand ??
                       (_closeCommand = new RelayCommand(Close, CanClose));
            }
        }

        public virtual void Close()
        {
            if (RequestClose != null)
                RequestClose(this, EventArgs.Empty);
        }

        public virtual bool CanClose()
        {
            return true;
        }

        /// <summary>
        /// Returns the accumulated messages, one per line; an empty string means valid. Only the
        /// connection selection is checked.
        /// </summary>
        string Validate()
        {
            string messages = string.Empty;

            if (SelectedConnectionManager == null || SelectedConnectionManager.Name == "<Select Connection Manager>")
                messages += "Select a connection manager.\n";

            return messages;
        }

        private void ExecutePreview()
        {
            // Preview rejects a missing selection or the create-new entry before doing any network
            // work.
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
                // AcquireConnection is called with no transaction; if the result is not an
                // ISocialConnection the cast throws and the catch below reports it.
                var connectionManager = (ISocialConnection)SelectedConnectionManager.Connection.AcquireConnection(null);
                // Parameters whose value is empty are not sent.
                var endPointParams = _parameters.Where(x => !string.IsNullOrEmpty(x.Value.ToString())).ToList();
                var endPointParamsCopy = new List<SocialEndpointParameterWithValue>();
                foreach (var param in endPointParams)
                {
                    // Substitution runs on clones so the values bound to the grid, and later
                    // saved, keep their unresolved text.
                    var paramCopy = (SocialEndpointParameterWithValue) param.Clone();
                    paramCopy.Value = ReplaceVariableValue(param.Value.ToString(), _variables);
                    endPointParamsCopy.Add(paramCopy);
                }

                // The raw response is shown as-is before unpacking, so it stays visible even if
                // unpacking fails.
                var output = connectionManager.GetStringFromEndPoint(ReplaceVariableValue(_endPoint, _variables),
                                                                     endPointParamsCopy);
                
                RawDataResults = output;

                // Maps column name to token path, skipping columns without one; two such columns
                // with the same name make ToDictionary throw, which the catch reports.
                var outputColumns = OutputColumns
                    .Where(y => y.ColumnMetadata != null && !string.IsNullOrEmpty(y.ColumnMetadata.ToString()))
                    .ToDictionary(x => x.Name, x => x.ColumnMetadata.ToString());

                // The table gets a column for every output column, including ones without a token
                // path, which stay blank in each row; duplicate names also make Columns.Add throw.
                var testResults = new DataTable();
                foreach (DataColumn col in OutputColumns.Select(setting => new DataColumn(setting.Name)))
                {
                    testResults.Columns.Add(col);
                }

                // Each unpacked record is a set of key/value pairs whose keys must match table
                // column names; null values are written as empty strings.
                var unpacker = new JsonUnpacker(outputColumns, _rootTokenPath);
                var results = unpacker.UnpackData(output);
                foreach (var record in results)
                {
                    var rw = testResults.NewRow();
                    foreach (var pair in record)
                    {
                        rw[pair.Key] = pair.Value ?? string.Empty;
                    }
                    testResults.Rows.Add(rw);
                }

                TestResults = testResults;
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessage(
                    string.Format("An error occurred while running the preview. Error was '{0}'",
                                  ex.Message), "Preview Failed");
            }
        }

        /// <summary>
        /// Writes every edited value into the metadata wrapper; any exception, including a missing
        /// custom property, is shown and the form stays open.
        /// </summary>
        private void Save()
        {
            try
            {
                string connMessages = Validate();
                if (!string.IsNullOrEmpty(connMessages))
                {
                    _dialogService.ShowMessage(connMessages, "Validation Failed");
                    return;
                }

                // Reverses CreateOutputColumnsList by copying ColumnMetadata into the "Token Path"
                // property, creating the property on columns that lack it.
                foreach (var column in _outputColumns)
                {
                    var prop = column.Properties.FirstOrDefault(x => x.Name == "Token Path");
                    if (prop == null)
                    {
                        prop = new CustomProperty()
                        {
                            Name = "Token Path"
                        };
                        column.Properties.Add(prop);
                    }
                    prop.Value = column.ColumnMetadata;
                }

                // Replaces the first output's column list with the edited collection.
                _metaDataWrapper.Outputs.First().OutputColumns = _outputColumns;
                // Each lookup assumes the property already exists; a missing one gives null, and
                // the resulting exception is caught and shown below.
                _metaDataWrapper.CustomProperties.FirstOrDefault(x => x.Name == "Root Token Type").Value
                    = RootTokenType;
                _metaDataWrapper.CustomProperties.FirstOrDefault(x => x.Name == "Root Token Path").Value = RootTokenPath;
                _metaDataWrapper.CustomProperties.FirstOrDefault(x => x.Name == "End Point").Value = EndPoint;
                // With no selected endpoint an empty string is stored, which LoadProperties then
                // skips.
                string selectedEndPointUrl = SelectedEndPoint == null ? string.Empty : SelectedEndPoint.Url;
                _metaDataWrapper.CustomProperties.FirstOrDefault(x => x.Name == "Selected End Point").Value = selectedEndPointUrl;

                _metaDataWrapper.CustomProperties.FirstOrDefault(x => x.Name == "End Point Parameters").Value =
                    ListToXmlSerializer.SerializeListObject(new List<SocialEndpointParameterWithValue>(EndPointParameters));

                // The selected wrapper is flagged before the whole list is passed to the delegate.
                SelectedConnectionManager.IsSelected = true;
                _saveMetaData(ref _metaDataWrapper, _internalConnections);

                // Reached only if validation passes and the delegate returns without throwing.
                RequestClose(this, EventArgs.Empty);
            }
            catch (Exception e)
            {
                _dialogService.ShowErrorMessage(e.Message, "Error Occurred");
            }

        }
    }
}
