/*
 * Edits a REST grid query action for a WPF editor. The constructor copies the action's settings
 * into backing fields, and most property setters write each change straight back to the action and
 * then raise CommitRequiredHandler so the host can persist it. Headers are edited through a child
 * view model whose collection changes are copied onto the action. Grid columns live in an
 * observable collection that is copied to the action after each add or remove. Asset pickers
 * choose the connection and the post data text, and PreviewData validates input, then runs the
 * request on a background task that fills a filtered DataTable and hands results back through the
 * dispatcher.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Windows;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Rest;
using GarbeNix.Common.Rest.Unpackers;
using UnpackerFactory = GarbeNix.Common.Rest.Unpackers.UnpackerFactory;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Filtering;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Helper.PrettyPrint;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.Core.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.Actions
{
    /// <summary>
    ///   Provides a view model for managing the properties of a
    ///   <see cref="RestExecuteQueryGridAction"/> action.
    /// </summary>
    [SuppressMessage(
        "Microsoft.Maintainability",
        "CA1506:AvoidExcessiveClassCoupling",
        Justification = "Is complex.")]
    public class RestExecuteQueryGridActionEditorViewModel
        : MessengerViewModel
    {
        /// <summary>The action being edited by this view model.</summary>
        private readonly RestExecuteQueryGridAction _action;

        /// <summary>
        ///   The provider that should be used to interact with the user.
        /// </summary>
        private readonly IExtendedDialogProvider _dialogProvider;

        /// <summary>The name of the connection to the data source.</summary>
        private string _connectionName = string.Empty;

        /// <summary>
        /// Live connection built from the chosen asset. It stays null when no asset is found or the
        /// asset is not a RestConnectionAsset, and PreviewData refuses to run while it is null.
        /// </summary>
        private RestConnection _restConnection;
        /// <summary>
        /// Pretty-printed response text and the table built from it; both serve the preview only
        /// and are never written to the action.
        /// </summary>
        private string _rawDataResults;
        private DataTable _testResults;
        /// <summary>
        /// Selected entries taken from HttpMethods and ResultsFormats; because they are the same
        /// instances as the list items, the setters can compare by reference.
        /// </summary>
        private EnumItemWrapper _httpMethod;
        /// <summary>
        /// This field and those below mirror action settings; each setter updates both the field
        /// and the action, so the two stay in step after construction.
        /// </summary>
        private int _timeoutSeconds;
        /// <summary>
        /// Lazily built caches behind HttpMethods and ResultsFormats; building them once keeps the
        /// wrapper instances stable for reference comparisons.
        /// </summary>
        private IList<EnumItemWrapper> _httpMethods;
        private IList<EnumItemWrapper> _resultsFormats;
        private EnumItemWrapper _resultsFormat;
        private bool _isCursorValueUrl;
        private string _cursorQueryStringParameter;
        private string _cursorValueTokenPath;
        private string _cursorResultsFinishedValue;
        private string _targetResourceKey;
        private string _rootPath;
        private string _endPointUrl;
        private string _contentType;
        private string _postData;
        /// <summary>
        /// View-only flags: whether a preview table has been shown, and whether a preview request
        /// is running.
        /// </summary>
        private bool _testResultsDisplayed;
        private bool _isBusy;

        /// <summary>
        ///   Initializes a new instance of the
        ///   <see cref="RestExecuteQueryGridActionEditorViewModel"/> class.
        /// </summary>
        /// <param name="token">The activation token of the editor.</param>
        /// <param name="dispatcher">The dispatcher to use.</param>
        /// <param name="dialogProvider">The provider that should be
        ///   used to interact with the user.</param>
        /// <param name="action">The action to edit.</param>
        public RestExecuteQueryGridActionEditorViewModel(
            Guid token,
            IDispatcher dispatcher,
            IExtendedDialogProvider dialogProvider,
            RestExecuteQueryGridAction action)
            : base(token, dispatcher, dialogProvider)
        {
            // Every other member reads _action, so a null action is rejected up front.
            if (action == null)
            {
                throw new ArgumentNullException("action");
            }

            _action = action;
            _dialogProvider = dialogProvider;

            // A missing asset leaves the connection name empty and _restConnection null; the user
            // can pick one later through ChooseConnectionCommand.
            var asset = _action.GetAsset(_action.ConnectionAssetUniqueId);

            if (asset != null)
            {
                _connectionName = asset.Name;
                _restConnection = GetConnection(asset);
            }

            // Backing fields are assigned directly, not through the setters, so loading raises no
            // change notifications and no commit request. Some text values fall back to an empty
            // string, while the cursor parameter, finished value and content type stay as the
            // action holds them, possibly null.
            _endPointUrl = _action.EndpointUrl ?? string.Empty;

            // Matches by the wrapped enum value; if the action holds a value absent from the list,
            // the selection field stays null. Reading HttpMethods and ResultsFormats here builds
            // their cached lists.
            _httpMethod = HttpMethods.FirstOrDefault(x => x.Item.Equals(_action.HttpRequestMethod));
            _resultsFormat = ResultsFormats.FirstOrDefault(x => x.Item.Equals(_action.ResultsReturnFormat));

            _postData = action.PostData ?? string.Empty;

            _rootPath = action.RootPath ?? string.Empty;

            _cursorValueTokenPath = action.CursorValueTokenPath ?? string.Empty;
            _isCursorValueUrl = action.IsCursorValueUrl;
            _cursorQueryStringParameter = action.CursorQueryStringParameter;
            _cursorResultsFinishedValue = action.CursorFinishedValue;

            _contentType = action.ContentType;
            _timeoutSeconds = action.TimeoutSeconds;

            // The collection is a copy; edits reach the action only when AddGridColumn or
            // RemoveGridColumn write the list back.
            this.GridColumns = action.GridColumns == null ?
                new ObservableCollection<RestColumn>() :
                new ObservableCollection<RestColumn>(action.GridColumns);

            _targetResourceKey = _action.TargetResourceKey;

            // The child view model edits the action's headers; subscribing lets each collection
            // change be copied back onto the action.
            this.HeadersViewModel =
                new RestHeaderEditorControlViewModel(action.Headers, _dialogProvider);

            this.HeadersViewModel.Headers.CollectionChanged += this.Headers_CollectionChanged;

            // RemoveGridColumnCommand takes the column to remove as its command parameter; the
            // others take none.
            ChooseConnectionCommand = new RelayCommand(this.ChooseConnection);
            ChoosePostDataTextAssetCommand = new RelayCommand(this.ChoosePostDataTextAsset);
            AddGridColumnCommand = new RelayCommand(this.AddGridColumn);
            RemoveGridColumnCommand =
                new RelayCommand<RestColumn>(this.RemoveGridColumn);

            this.PreviewDataCommand = new RelayCommand(this.PreviewData);

            this.EditFilterCommand = new RelayCommand(this.EditFilter);
        }

        /// <summary>
        ///   Raised when the editor requests that the action be committed.
        /// </summary>
        public event EventHandler CommitRequiredHandler;

        public RelayCommand EditFilterCommand { get; private set; }

        /// <summary>
        /// Opens the filter editor for the action's suite; without an owning suite it returns
        /// without showing anything.
        /// </summary>
        void EditFilter()
        {
            var suite = _action.EffectiveOwningSuite();

            if (suite == null)
            {
                return;
            }

            var vm = new GridFilterEditorWindow(_action, suite, _action.FilterExpression);

            _dialogProvider.ApplyOwner(vm);

            vm.ShowVsDialog();

            // The expression is written and a commit requested only when the dialog's result
            // differs by string value, so closing without changes leaves the action untouched.
            if (_action.FilterExpression != vm.FilterExpression)
            {
                _action.FilterExpression = vm.FilterExpression;
                this.CommitRequiredHandler.Raise(this);
            }
        }

        /// <summary>
        /// Replaces the action's header list with a snapshot of the whole collection on any
        /// collection change; it does not itself raise CommitRequiredHandler.
        /// </summary>
        private void Headers_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            _action.Headers = this.HeadersViewModel.Headers.ToList();
        }

        /// <summary>
        /// Returns null for assets that are not RestConnectionAsset, which callers treat as having
        /// no connection.
        /// </summary>
        private static RestConnection GetConnection(ITestAsset asset)
        {
            return (asset as RestConnectionAsset)?.GetConnection();
        }

        /// <summary>
        ///   Gets the headers assigned to this view model.
        /// </summary>
        public RestHeaderEditorControlViewModel HeadersViewModel { get; }

        /// <summary>
        /// Shared tail of the setters that persist to the action: the view is notified first, then
        /// the host is asked to commit.
        /// </summary>
        private void RaiseChangedAndCommitHandler<T>(
            System.Linq.Expressions.Expression<Func<T>> propertyExpression)
        {
            this.RaisePropertyChanged(propertyExpression);
            this.CommitRequiredHandler.Raise(this);
        }

        /// <summary>
        /// Preview text only; changing it does not mark the action as needing a commit.
        /// </summary>
        public string RawDataResults
        {
            get { return _rawDataResults; }
            set
            {
                if (_rawDataResults == value)
                {
                    return;
                }

                _rawDataResults = value;
                RaisePropertyChanged(() => RawDataResults);
            }
        }

        /// <summary>
        /// Compared by reference, so each new table from a preview always notifies the view even if
        /// its contents match the old one.
        /// </summary>
        public DataTable TestResults
        {
            get { return _testResults; }
            set
            {
                if (ReferenceEquals(_testResults, value))
                {
                    return;
                }

                _testResults = value;

                RaisePropertyChanged(() => TestResults);
            }
        }

        /// <summary>
        /// Pass-throughs to the action, evaluated on every read; this class never raises them as
        /// changed.
        /// </summary>
        public bool HasImplicitConnection => _action.HasImplicitConnection;

        public bool HasImplicitResourceKey => _action.HasImplicitResourceKey;

        public ObservableCollection<RestColumn> GridColumns { get; }

        /// <summary>
        /// Null assignments are ignored, so a binding that pushes null never clears the selection
        /// or the action's method.
        /// </summary>
        public EnumItemWrapper HttpMethod
        {
            get { return _httpMethod; }
            set
            {
                if (value == null)
                {
                    return;
                }

                if (ReferenceEquals(_httpMethod, value))
                {
                    return;
                }

                _httpMethod = value;
                // The wrapper holds the enum as its Item, so it is cast back to WebRequestMethod
                // before being stored on the action.
                _action.HttpRequestMethod = (WebRequestMethod)value.Item;
                RaiseChangedAndCommitHandler(() => HttpMethod);
            }
        }

        /// <summary>
        /// No range check is applied; whatever integer the view supplies is stored and later copied
        /// onto the connection before each preview.
        /// </summary>
        public int TimeoutSeconds
        {
            get { return _timeoutSeconds; }
            set
            {
                if (_timeoutSeconds == value)
                {
                    return;
                }

                _timeoutSeconds = value;
                _action.TimeoutSeconds = value;
                RaiseChangedAndCommitHandler(() => TimeoutSeconds);
            }
        }

        /// <summary>
        /// Built once and reused; the four entries are the methods the editor offers, and the
        /// constructor's FirstOrDefault searches this same list.
        /// </summary>
        [SuppressMessage("Microsoft.Globalization", "CA1303:Do not pass literals as localized parameters", MessageId = "GarbeNix.LegiTest.Core.Wrappers.EnumItemWrapper.#ctor(System.Enum,System.String)")]
        public IList<EnumItemWrapper> HttpMethods => _httpMethods
            ?? (_httpMethods = new List<EnumItemWrapper> 
                   {
                       new EnumItemWrapper(WebRequestMethod.Get, "Get"),
                       new EnumItemWrapper(WebRequestMethod.Post, "Post"),
                       new EnumItemWrapper(WebRequestMethod.Put, "Put"),
                       new EnumItemWrapper(WebRequestMethod.Delete, "Delete"),
                   });

        /// <summary>
        /// Exposed as IEnumerable over the cached list; Json and Xml are the formats the unpacker
        /// and pretty printer are asked to handle.
        /// </summary>
        [SuppressMessage("Microsoft.Globalization", "CA1303:Do not pass literals as localized parameters", MessageId = "GarbeNix.LegiTest.Core.Wrappers.EnumItemWrapper.#ctor(System.Enum,System.String)")]
        public IEnumerable<EnumItemWrapper> ResultsFormats => _resultsFormats
            ?? (_resultsFormats = new List<EnumItemWrapper>
                {
                    new EnumItemWrapper(ApiReturnFormat.Json, "Json"),
                    new EnumItemWrapper(ApiReturnFormat.Xml, "Xml"),
                });

        /// <summary>
        /// Static iterator yielding 17 CLR types, starting with string; a fresh enumeration runs
        /// each time it is read.
        /// </summary>
        public static IEnumerable<Type> DataTypes
        {
            get
            {
                yield return typeof(string);
                yield return typeof(bool);
                yield return typeof(byte);
                yield return typeof(sbyte);
                yield return typeof(char);
                yield return typeof(decimal);
                yield return typeof(double);
                yield return typeof(float);
                yield return typeof(short);
                yield return typeof(ushort);
                yield return typeof(int);
                yield return typeof(uint);
                yield return typeof(long);
                yield return typeof(ulong);
                yield return typeof(object);
                yield return typeof(Guid);
                yield return typeof(DateTime);
            }
        }

        /// <summary>
        /// Same null guard as HttpMethod: a null from the view leaves the current format and the
        /// action unchanged.
        /// </summary>
        public EnumItemWrapper ResultsFormat
        {
            get { return _resultsFormat; }
            set
            {
                if (value == null)
                {
                    return;
                }

                if (ReferenceEquals(_resultsFormat, value))
                {
                    return;
                }

                _resultsFormat = value;
                _action.ResultsReturnFormat = (ApiReturnFormat)value.Item;
                RaiseChangedAndCommitHandler(() => ResultsFormat);
                // The label text depends on the chosen format, so it is raised too; otherwise the
                // view would keep showing the previous caption.
                RaisePropertyChanged(() => RootPathLabel);
            }
        }

        /// <summary>
        /// The cursor settings are stored as given; this view model does not check them against one
        /// another or against the endpoint.
        /// </summary>
        public bool IsCursorValueUrl
        {
            get { return _isCursorValueUrl; }
            set
            {
                if (_isCursorValueUrl == value)
                {
                    return;
                }

                _isCursorValueUrl = value;
                _action.IsCursorValueUrl = value;
                RaiseChangedAndCommitHandler(() => IsCursorValueUrl);
            }
        }

        public string CursorQueryStringParameter
        {
            get { return _cursorQueryStringParameter; }
            set
            {
                if (_cursorQueryStringParameter == value)
                {
                    return;
                }

                _cursorQueryStringParameter = value;
                _action.CursorQueryStringParameter = value;
                RaiseChangedAndCommitHandler(() => CursorQueryStringParameter);
            }
        }

        public string CursorValueTokenPath
        {
            get { return _cursorValueTokenPath; }
            set
            {
                if (_cursorValueTokenPath == value)
                {
                    return;
                }

                _cursorValueTokenPath = value;
                _action.CursorValueTokenPath = value;
                RaiseChangedAndCommitHandler(() => CursorValueTokenPath);
            }
        }

        public string CursorResultsFinishedValue
        {
            get { return _cursorResultsFinishedValue; }
            set
            {
                if (_cursorResultsFinishedValue == value)
                {
                    return;
                }

                _cursorResultsFinishedValue = value;
                _action.CursorFinishedValue = value;
                RaiseChangedAndCommitHandler(() => CursorResultsFinishedValue);
            }
        }

        /// <summary>
        /// Display only: the action stores the asset id, which ChooseConnection sets, so this
        /// setter neither writes to the action nor requests a commit.
        /// </summary>
        public string ConnectionName
        {
            get { return _connectionName; }
            set
            {
                if (_connectionName == value)
                {
                    return;
                }

                _connectionName = value;
                RaisePropertyChanged(() => ConnectionName);
            }
        }

        /// <summary>
        /// Stored unchanged on the action; HasImplicitResourceKey is read from the action and is
        /// not raised when this changes.
        /// </summary>
        public string TargetResourceKey
        {
            get { return _targetResourceKey; }
            set
            {
                if (_targetResourceKey == value)
                {
                    return;
                }

                _targetResourceKey = value;
                _action.TargetResourceKey = value;
                RaiseChangedAndCommitHandler(() => TargetResourceKey);
            }
        }

        /// <summary>
        /// CreateDataTable passes this as the root to the unpacker, so a preview always uses its
        /// current value.
        /// </summary>
        public string RootPath
        {
            get { return _rootPath; }
            set
            {
                if (_rootPath == value)
                {
                    return;
                }

                _rootPath = value;
                _action.RootPath = value;
                RaiseChangedAndCommitHandler(() => RootPath);
            }
        }

        /// <summary>
        /// Reads ResultsFormat.Item, so it needs a selected format; Json yields the Json path
        /// caption and any other format the XPath caption.
        /// </summary>
        public string RootPathLabel
        {
            get { return (ApiReturnFormat)ResultsFormat.Item == ApiReturnFormat.Json ? "Root Json Path" : "Root XPath Query"; }
        }

        /// <summary>
        /// The raw string is stored; PreviewDataTask passes it through GetParameterizedValue before
        /// sending the request.
        /// </summary>
        [SuppressMessage(
            "Microsoft.Design",
            "CA1056:UriPropertiesShouldNotBeStrings")]
        public string EndpointUrl
        {
            get { return _endPointUrl; }
            set
            {
                if (_endPointUrl == value)
                {
                    return;
                }

                _endPointUrl = value;
                _action.EndpointUrl = value;
                RaiseChangedAndCommitHandler(() => EndpointUrl);
            }
        }

        /// <summary>
        /// Passed to the request after parameterization; may be null when the action had none.
        /// </summary>
        public string ContentType
        {
            get { return _contentType; }
            set
            {
                if (_contentType == value)
                {
                    return;
                }

                _contentType = value;
                _action.ContentType = value;
                RaiseChangedAndCommitHandler(() => ContentType);
            }
        }

        /// <summary>
        /// Also set by ChoosePostDataTextAsset, which copies a text asset's content here.
        /// </summary>
        public string PostData
        {
            get { return _postData; }
            set
            {
                if (_postData == value)
                {
                    return;
                }

                _postData = value;
                _action.PostData = value;
                RaiseChangedAndCommitHandler(() => PostData);
            }
        }

        /// <summary>
        /// Set true by the preview task once a table is ready; nothing in this class sets it back
        /// to false.
        /// </summary>
        public bool TestResultsDisplayed
        {
            get { return _testResultsDisplayed; }
            set
            {
                if (_testResultsDisplayed == value)
                {
                    return;
                }

                _testResultsDisplayed = value;
                RaisePropertyChanged(() => TestResultsDisplayed);
            }
        }

        /// <summary>
        /// True from PreviewData until the background task's finally block dispatches false,
        /// including after failures.
        /// </summary>
        public bool IsBusy
        {
            get { return _isBusy; }
            set
            {
                if (_isBusy == value)
                {
                    return;
                }

                _isBusy = value;
                RaisePropertyChanged(() => IsBusy);
            }
        }

        /// <summary>
        ///   Gets the command that can be used to choose a connection for this
        ///   action.
        /// </summary>
        public RelayCommand ChooseConnectionCommand { get; private set; }

        /// <summary>
        ///   The command used to add a column to the grid action.
        /// </summary>
        public RelayCommand AddGridColumnCommand { get; private set; }

        /// <summary>
        ///  The command used to remove a column from the grid action.
        /// </summary>
        public RelayCommand<RestColumn> RemoveGridColumnCommand { get; private set; }

        /// <summary>
        ///  The command used to preview data.
        /// </summary>
        public RelayCommand PreviewDataCommand { get; private set; }

        /// <summary>
        ///  The command used to open the text file asset picker to select text for the post data.
        /// </summary>
        public RelayCommand ChoosePostDataTextAssetCommand { get; private set; }

        /// <summary>
        /// Lets the user pick a text file asset and copies its content into PostData.
        /// </summary>
        private void ChoosePostDataTextAsset()
        {
            ITestAsset asset;

            // PickAsset returns false when nothing was chosen; the chosen asset comes back through
            // the out parameter and is limited to the text file group.
            var selectedAsset = TestAssetPickerOptionEditor.PickAsset(
                _action.EffectiveOwningSuite(),
                null,
                Strings.RestExecuteQueryGridAction_ShowAssetPicker_Choose_Post_Data_Asset,
                new[] { CoreAssetGroups.TextFiles },
                out asset);

            if (!selectedAsset)
            {
                return;
            }

            // The group filter is backed by a type check, with an error dialog if the asset is
            // some other kind.
            var textFileAsset = asset as TextFileAsset;

            if (textFileAsset == null)
            {
                _dialogProvider.ShowError(
                    "Choose Post Data Text Asset",
                    "The selected asset is not a text file asset.");
                return;
            }

            // The setter writes to the action and requests a commit; the extra raise below means a
            // commit is requested even when the content equals the current post data and the
            // setter returned early.
            PostData = textFileAsset.FileContent;
            this.CommitRequiredHandler.Raise(this);
        }

        /// <summary>
        /// Validates on the calling thread: each check shows a message and returns, so at most one
        /// message appears, checked in the order connection, endpoint, method, format.
        /// </summary>
        public void PreviewData()
        {
            if (_restConnection == null)
            {
                _dialogProvider.ShowInfo(
                    "Choose Rest Connection",
                    "You must choose a Rest Connection before testing");
                return;
            }

            if (string.IsNullOrWhiteSpace(EndpointUrl))
            {
                _dialogProvider.ShowInfo(
                    "Endpoint Url is empty",
                    "You must provide an Endpoint Url before testing");
                return;
            }

            if (HttpMethod.Item == null)
            {
                _dialogProvider.ShowInfo(
                    "Select Http Method",
                    "You must select an Http Method before testing");
                return;
            }

            if (ResultsFormat.Item == null)
            {
                _dialogProvider.ShowInfo("Select Results Format", "You must select the Http Method before testing");
                return;
            }

            // Set before the task starts so the view shows the busy state at once; the task clears
            // it when done.
            IsBusy = true;

            // The request runs on a thread pool task so the UI thread is not blocked while waiting
            // for the response.
            System.Threading.Tasks.Task.Factory.StartNew(this.PreviewDataTask);
        }

        [SuppressMessage(
            "Microsoft.Design",
            "CA1031:DoNotCatchGeneralExceptionTypes")]
        [SuppressMessage(
            "Microsoft.Reliability",
            "CA2000:Dispose objects before losing scope")]
        [SuppressMessage(
            "Microsoft.Maintainability",
            "CA1506:AvoidExcessiveClassCoupling")]
        private void PreviewDataTask()
        {
            // Any exception from the request, the pretty printer, the unpacker, the filter or
            // duplicate column names lands in the catch below and is shown as an error dialog.
            try
            {
                // The shared connection's timeout is overwritten with the editor's value on each
                // preview.
                _restConnection.TimeoutSeconds = _timeoutSeconds;
                // Endpoint, post data, content type and each header value are run through the
                // action's parameterization before sending; headers are copied, so the edited ones
                // keep their raw values.
                var results = _restConnection.GetApiWebRequestString(
                    (WebRequestMethod)HttpMethod.Item,
                    _action.GetParameterizedValue(() => EndpointUrl),
                    _action.GetParameterizedValue(() => PostData),
                    _action.GetParameterizedValue(() => ContentType),
                    HeadersViewModel.Headers.Select(this.ProcessHeaderParameterization).ToList());

                // Property changes go through the dispatcher because this code runs on a
                // background task. The format enum is cast to the pretty printer's enum by value,
                // so the two must keep matching values.
                this.BeginDispatch(
                    () =>
                    {
                        RawDataResults = PrettyPrintFactory.GetPrettyFormat(
                            (PrettyPrintFactory.PrettyPrintTypeEnum)ResultsFormat.Item).Format(results);
                    });

                // Only columns with a token path become queries, keyed by column name; for
                // example, columns Id with '$.id' and Note with '' give { Id: '$.id' }. Two
                // columns with the same name make ToDictionary throw.
                var queries = GridColumns
                    .Where(x => !string.IsNullOrWhiteSpace(x.TokenPath))
                    .ToDictionary(x => x.Name, x => x.TokenPath.ToString());
                // An empty filter after parameterization leaves the accept-all function in place.
                var filter = _action.GetParameterizedValue(() => _action.FilterExpression);

                Func<DataRow, bool> filterFunction = (_ => true);

                if (!string.IsNullOrEmpty(filter))
                {
                    var parsedFilter = FilterFactory.Create(filter);
                    filterFunction = (row) => parsedFilter.Apply(row);
                }

                var dataTable = this.CreateDataTable(queries, results, filterFunction);

                // Results and the displayed flag are set together on the UI thread after the table
                // is complete.
                this.BeginDispatch(
                    () =>
                    {
                        TestResults = dataTable;
                        TestResultsDisplayed = true;
                    });
            }
            catch (Exception ex)
            {
                this.BeginDispatch(
                    () =>
                    _dialogProvider.ShowError(
                        "Error during preview",
                        string.Format(
                            System.Globalization.CultureInfo.InvariantCulture,
                            "An error occurred during the preview. The error was '{0}'",
                            ex.Message)));
            }
            finally
            {
                // Runs after success or failure, so the busy flag is cleared in every case.
                this.BeginDispatch(() => this.IsBusy = false);
            }
        }

        /// <summary>
        /// Builds one string column per grid column, including columns without a token path, whose
        /// cells stay DBNull unless the unpacker returns a value for them.
        /// </summary>
        private DataTable CreateDataTable(
            Dictionary<string, string> queries,
            string results,
            Func<DataRow, bool> filterFunction)
        {
            DataTable dataTable = null;
            try
            {
                dataTable = new DataTable();
                dataTable.Locale = System.Globalization.CultureInfo.InvariantCulture;

                foreach (var dataColumn in
                    GridColumns.Select(
                        setting => new DataColumn(setting.Name)))
                {
                    dataTable.Columns.Add(dataColumn);
                }

                // The unpacker for the chosen format yields one key/value set per record under
                // RootPath; each key must match a column name or setting the cell throws.
                foreach (var result in
                    UnpackerFactory
                        .GetUnpacker((ApiReturnFormat)ResultsFormat.Item)
                        .UnpackData(queries, RootPath, results))
                {
                    var newRow = dataTable.NewRow();

                    foreach (var keyPair in result)
                    {
                        // Null values become empty strings, so unpacked cells never hold null.
                        newRow[keyPair.Key] = keyPair.Value ?? string.Empty;
                    }

                    // The filter sees the fully populated but detached row; rejected rows are
                    // simply never added.
                    if (filterFunction.Invoke(newRow))
                    {
                        dataTable.Rows.Add(newRow);
                    }
                }

                return dataTable;
            }
            catch
            {
                // The partly filled table is disposed before the exception is rethrown to
                // PreviewDataTask.
                if (dataTable != null)
                {
                    dataTable.Dispose();
                }
                throw;
            }
        }

        /// <summary>
        /// Returns a new header with a parameterized value, so the header in the editor's
        /// collection is not modified.
        /// </summary>
        private RestRequestHeader ProcessHeaderParameterization(RestRequestHeader header)
        {
            if (header == null)
            {
                throw new ArgumentNullException("header");
            }

            return new RestRequestHeader(
                       header.Name,
                       _action.GetParameterizedValue(() => header.Value));
        }

        /// <summary>
        ///   Adds a column to the grid action.
        /// </summary>
        public void AddGridColumn()
        {
            // Appends an empty column, then copies the whole list onto the action and requests a
            // commit.
            GridColumns.Add(new RestColumn());
            _action.GridColumns = GridColumns.ToList();

            RaiseChangedAndCommitHandler(() => GridColumns);
        }

        /// <summary>
        ///   Removes a column from the grid action.
        /// </summary>
        /// <param name="column">                  The column to
        /// remove.</param>
        public void RemoveGridColumn(RestColumn column)
        {
            // A null parameter from the command is ignored without asking the user.
            if (column == null)
            {
                return;
            }

            // The column is removed only if the user confirms, but the list is copied to the
            // action and a commit is requested either way.
            if (_dialogProvider.ShowYesNo(
                DialogType.Question,
                "Delete Column?",
                "Are you sure you want to delete this column?"))
            {
                GridColumns.Remove(column);
            }

            _action.GridColumns = GridColumns.ToList();

            RaiseChangedAndCommitHandler(() => GridColumns);
        }

        /// <summary>
        ///   Chooses the data source that this action will use.
        /// </summary>
        private void ChooseConnection()
        {
            ITestAsset asset;
            
            // The picker is limited to the basic, OAuth1 and OAuth2 REST connection asset types; a
            // selection that still is not a RestConnectionAsset shows an error and changes
            // nothing.
            var selectedAsset = TestAssetPickerOptionEditor.PickAsset(
                _action.EffectiveOwningSuite(), 
                null, 
                Strings.RestExecuteQueryGridAction_ShowAssetPicker_Choose_Rest_Connection, 
                new[] { BasicRestConnectionAsset.UniqueAssetTypeId, OAuth1RestConnectionAsset.UniqueAssetTypeId, OAuth2RestConnectionAsset.UniqueAssetTypeId }, 
                out asset);

            if (!selectedAsset)
            {
                return;
            }

            var connectionAsset = asset as RestConnectionAsset;

            if (connectionAsset == null)
            {
                _dialogProvider.ShowError("Choose Rest Connection Asset", "The selection connection asset is not a Rest Connection asset. Choose a rest connection asset.");
                return;
            }

            // The id is what the action keeps; the name and live connection serve only the editor,
            // and ConnectionName's setter does not commit, so the commit is requested explicitly.
            _action.ConnectionAssetUniqueId = connectionAsset.UniqueId;
            ConnectionName = asset.Name;
            _restConnection = GetConnection(connectionAsset);
            this.CommitRequiredHandler.Raise(this);
        }
    }
}
