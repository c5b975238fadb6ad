/*
 * Backs the editor for a REST scalar query action. Each editable property mirrors a field of the
 * wrapped action, and its setter writes the new value straight back to that action. Most of these
 * setters also raise CommitRequiredHandler so the host can save the change. A preview sends the
 * request through the chosen REST connection on a background task, pretty-prints the raw response
 * and pulls a single value out of it by path. All view-model updates from that task are marshalled
 * back through BeginDispatch, and IsBusy is set before the task starts and cleared once it
 * finishes.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Threading.Tasks;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Rest;
using GarbeNix.Common.Rest.Unpackers;
using UnpackerFactory = GarbeNix.Common.Rest.Unpackers.UnpackerFactory;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Enums;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Helper.PrettyPrint;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.Core.Wrappers;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.LegiTest.Core.Actions
{
    public class RestExecuteQueryScalarActionEditorViewModel : MessengerViewModel
    {
        #region Instance Fields

        private readonly RestExecuteQueryScalarAction _action;
        private readonly IExtendedDialogProvider _dialogProvider;
        /// <summary>
        /// Starts empty so ConnectionName is an empty string, not null, when the action has no
        /// connection asset.
        /// </summary>
        private string _connectionName = string.Empty;

        /// <summary>
        /// Stays null until a REST connection asset is resolved, and PreviewData refuses to run
        /// while it is null.
        /// </summary>
        private RestConnection _restConnection;
        private ExpectedType _selectedExpectedType;
        private string _rawDataResults;
        private string _testResults;
        private EnumItemWrapper _httpMethod;
        private IList<EnumItemWrapper> _httpMethods;
        private IList<EnumItemWrapper> _resultsFormats;
        private EnumItemWrapper _resultsFormat;
        private string _targetResourceKey;
        private string _pathToValue;
        private string _endPointUrl;
        private int _timeoutSeconds;
        private string _contentType;
        private string _postData;
        private bool _testResultsDisplayed;
        private bool _isBusy;

        #endregion Instance Fields

        #region Constructors

        /// <summary>
        /// Copies every setting from the action into backing fields, so the getters show the saved
        /// state before the user edits anything.
        /// </summary>
        public RestExecuteQueryScalarActionEditorViewModel(Guid token, IDispatcher dispatcher,
            IExtendedDialogProvider dialogProvider, RestExecuteQueryScalarAction action) : base(token, dispatcher, dialogProvider)
        {
            if (action == null)
            {
                throw new ArgumentNullException("action");
            }
            _action = action;
            _dialogProvider = dialogProvider;
            // If the action's connection id resolves to no asset, the connection name stays empty
            // and _restConnection stays null.
            ITestAsset connectionAsset = _action.GetAsset(_action.ConnectionAssetUniqueId);
            if (connectionAsset != null)
            {
                _connectionName = connectionAsset.Name;
                _restConnection = GetConnection(connectionAsset);
            }
            _selectedExpectedType = action.ExpectedType;
            // ValidDataTypes builds a fresh list on each access, so this collection is a one-time
            // copy taken at construction.
            ExpectedTypes = new ObservableCollection<ExpectedType>(ValidDataTypes);
            _endPointUrl = _action.EndpointUrl ?? string.Empty;
            // Reading HttpMethods here builds and caches the option list, and FirstOrDefault
            // leaves the field null when the action's value matches no entry. The same applies to
            // ResultsFormat on the next line.
            _httpMethod = HttpMethods.FirstOrDefault(x => x.Item.Equals(_action.HttpRequestMethod));
            _resultsFormat = ResultsFormats.FirstOrDefault(x => x.Item.Equals(_action.ResultsReturnFormat));
            _postData = action.PostData ?? string.Empty;
            _pathToValue = action.PathToValue;
            _contentType = action.ContentType;
            _targetResourceKey = _action.TargetResourceKey;
            _timeoutSeconds = action.TimeoutSeconds;
            HeadersViewModel = new RestHeaderEditorControlViewModel(action.Headers, _dialogProvider);
            // Any add, remove or replace in the header collection is pushed back to the action
            // through this handler.
            HeadersViewModel.Headers.CollectionChanged += Headers_CollectionChanged;
            ChooseConnectionCommand = new RelayCommand(ChooseConnection);
            PreviewDataCommand = new RelayCommand(PreviewData);
        }

        #endregion Constructors

        #region Events

        /// <summary>
        /// Raised after each edit that changes the action, and also after a new connection is
        /// chosen.
        /// </summary>
        public event EventHandler CommitRequiredHandler;

        #endregion Events

        private void Headers_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            // Replaces the action's whole header list with a snapshot of the current collection,
            // rather than applying only the single change.
            _action.Headers = HeadersViewModel.Headers.ToList();
        }

        public RestHeaderEditorControlViewModel HeadersViewModel { get; }

        /// <summary>
        /// Because this uses an `as` cast, any asset that is not a RestConnectionAsset yields a
        /// null connection.
        /// </summary>
        private static RestConnection GetConnection(ITestAsset asset)
        {
            var c = asset as RestConnectionAsset;
            return c?.GetConnection();
        }

        /// <summary>
        /// Raises the property notification first, then the commit event.
        /// </summary>
        private void RaiseChangedAndCommitHandler<T>(System.Linq.Expressions.Expression<Func<T>> propertyExpression)
        {
            RaisePropertyChanged(propertyExpression);
            CommitRequiredHandler.Raise(this);
        }

        /// <summary>
        ///     Gets or sets the selected expected type.
        /// </summary>
        public ExpectedType SelectedExpectedType
        {
            get { return _selectedExpectedType; }
            set
            {
                if (_selectedExpectedType == value) { return; }
                // The chained assignment updates the backing field and the action in one step.
                _selectedExpectedType = _action.ExpectedType = value;
                // The commit helper is passed ExpectedTypes, so the notification for
                // SelectedExpectedType itself is raised separately on the next line.
                RaiseChangedAndCommitHandler(() => ExpectedTypes);
                RaisePropertyChanged(() => SelectedExpectedType);
            }
        }

        /// <summary>
        ///     Gets the expected types that can be selected.
        /// </summary>
        public ObservableCollection<ExpectedType> ExpectedTypes { get; }

        /// <summary>
        ///     Gets or sets the formatted raw results of the preview.
        /// </summary>
        public string RawDataResults
        {
            get
            {
                return _rawDataResults;
            }
            set
            {
                if (_rawDataResults == value) { return; }
                _rawDataResults = value;
                RaisePropertyChanged(() => RawDataResults);
            }
        }

        /// <summary>
        ///     Gets or sets the value extracted from the preview results.
        /// </summary>
        public string TestResults
        {
            get
            {
                return _testResults;
            }
            set
            {
                if (_testResults == value) { return; }
                _testResults = value;
                RaisePropertyChanged(() => TestResults);
            }
        }


        public EnumItemWrapper HttpMethod
        {
            get { return _httpMethod; }
            set
            {
                // A null selection is ignored, so the action keeps its last method.
                if (value == null)
                { return; }
                if (_httpMethod == value) { return; }
                _httpMethod = value;

                // Item holds the boxed enum, which is unboxed here back into WebRequestMethod.
                _action.HttpRequestMethod = (WebRequestMethod) value.Item;
                RaiseChangedAndCommitHandler(() => HttpMethod);
            }
        }

        /// <summary>
        /// The list is built once and then cached, so the same wrapper instances are always
        /// returned. The reference comparisons in the setter and in the constructor lookup rely on
        /// that.
        /// </summary>
        [SuppressMessage("Microsoft.Globalization", "CA1303:Do not pass literals as localized parameters", MessageId = "GarbeNix.LegiTest.Core.Wrappers.EnumItemWrapper.#ctor(System.Enum,System.String)")]
        public IList<EnumItemWrapper> HttpMethods => _httpMethods ?? (_httpMethods = new List<EnumItemWrapper>
        {
            new EnumItemWrapper(WebRequestMethod.Get, "Get"),
            new EnumItemWrapper(WebRequestMethod.Post, "Post"),
            new EnumItemWrapper(WebRequestMethod.Put, "Put"),
            new EnumItemWrapper(WebRequestMethod.Delete, "Delete")
        });

        /// <summary>
        /// Cached in the same way as HttpMethods, but exposed only as an enumerable.
        /// </summary>
        [SuppressMessage("Microsoft.Globalization", "CA1303:Do not pass literals as localized parameters", MessageId = "GarbeNix.LegiTest.Core.Wrappers.EnumItemWrapper.#ctor(System.Enum,System.String)")]
        public IEnumerable<EnumItemWrapper> ResultsFormats => _resultsFormats ?? (_resultsFormats = new List<EnumItemWrapper>
        {
            new EnumItemWrapper(ApiReturnFormat.Json, "Json"),
            new EnumItemWrapper(ApiReturnFormat.Xml, "Xml")
        });

        /// <summary>
        /// Sixteen types that a scalar result may be checked against, rebuilt on every access.
        /// </summary>
        private static List<ExpectedType> ValidDataTypes =>
            new List<ExpectedType>
            {
                ExpectedType.Bool,
                ExpectedType.Byte,
                ExpectedType.Char,
                ExpectedType.DateTime,
                ExpectedType.Decimal,
                ExpectedType.Double,
                ExpectedType.Float,
                ExpectedType.Int,
                ExpectedType.Long,
                ExpectedType.Object,
                ExpectedType.SByte,
                ExpectedType.Short,
                ExpectedType.String,
                ExpectedType.UInt,
                ExpectedType.ULong,
                ExpectedType.UShort
            };


        public EnumItemWrapper ResultsFormat
        {
            get { return _resultsFormat; }
            set
            {
                if (value == null)
                { return; }
                if (_resultsFormat == value) { return; }
                _resultsFormat = value;

                _action.ResultsReturnFormat = (ApiReturnFormat) value.Item;
                RaiseChangedAndCommitHandler(() => ResultsFormat);
            }
        }

        /// <summary>
        ///     Gets or sets the name of the data connection.
        /// </summary>
        public string ConnectionName
        {
            get { return _connectionName; }
            set
            {
                // Unlike the other editable properties, this setter does not touch the action or
                // raise a commit. ChooseConnection stores the connection id and raises the commit
                // itself.
                if (_connectionName == value) { return; }
                _connectionName = value;
                RaisePropertyChanged(() => ConnectionName);
            }
        }

        /// <summary>
        ///     Gets or sets the target resource key to return results from.
        /// </summary>
        public string TargetResourceKey
        {
            get { return _targetResourceKey; }
            set
            {
                if (_targetResourceKey == value) { return; }
                _targetResourceKey = value;
                _action.TargetResourceKey = value;
                RaiseChangedAndCommitHandler(() => TargetResourceKey);
            }
        }

        /// <summary>
        /// Gets or sets a xpath that points to the value within the results we would like to test.
        /// </summary>
        public string PathToValue
        {
            get { return _pathToValue; }
            set
            {
                if (_pathToValue == value) { return; }
                _pathToValue = value;
                _action.PathToValue = value;
                RaiseChangedAndCommitHandler(() => PathToValue);
            }
        }

        /// <summary>
        /// A JSON results format shows the label "JSON Token", and any other format shows "XPath
        /// Query".
        /// </summary>
        public string PathToValueLabel => ResultsFormat.Item.Equals(ApiReturnFormat.Json) ? "JSON Token" : "XPath Query";

        /// <summary>
        /// Gets or sets the endpoint URL.
        /// </summary>
        /// <value>The endpoint URL.</value>
        [SuppressMessage("Microsoft.Design", "CA1056:UriPropertiesShouldNotBeStrings")]
        public string EndpointUrl
        {
            get { return _endPointUrl; }
            set
            {
                if (_endPointUrl == value) { return; }
                _endPointUrl = value;
                _action.EndpointUrl = value;
                RaiseChangedAndCommitHandler(() => EndpointUrl);

            }
        }

        /// <summary>
        /// Gets or sets the timeout seconds.
        /// </summary>
        /// <value>The timeout seconds.</value>
        public int TimeoutSeconds
        {
            get { return _timeoutSeconds; }
            set
            {
                if (_timeoutSeconds == value) { return; }
                // Only stored on the action here; the value is copied onto the connection just
                // before each preview request.
                _timeoutSeconds = value;
                _action.TimeoutSeconds = value;
                RaiseChangedAndCommitHandler(() => TimeoutSeconds);
            }
        }

        public string ContentType
        {
            get { return _contentType; }
            set
            {
                if (_contentType == value) { return; }
                _contentType = value;
                _action.ContentType = value;
                RaiseChangedAndCommitHandler(() => ContentType);
            }

        }

        public string PostData
        {
            get { return _postData; }
            set
            {
                if (_postData == value) { return; }
                _postData = value;
                _action.PostData = value;
                RaiseChangedAndCommitHandler(() => PostData);
            }
        }

        /// <summary>
        /// Set to true by SetTestResults once a preview value has been unpacked.
        /// </summary>
        public bool TestResultsDisplayed
        {
            get { return _testResultsDisplayed; }
            set
            {
                if (_testResultsDisplayed == value) { return; }
                _testResultsDisplayed = value;
                RaisePropertyChanged(() => TestResultsDisplayed);
            }
        }

        public bool IsBusy
        {
            get
            {
                return _isBusy;
            }
            set
            {
                if (_isBusy == value)
                { return; }
                _isBusy = value;
                RaisePropertyChanged(() => IsBusy);
            }
        }

        public RelayCommand ChooseConnectionCommand { get; private set; }
        public RelayCommand PreviewDataCommand { get; private set; }

        /// <summary>
        /// Checks the connection, endpoint, method and results format in that order. It stops at
        /// the first missing item and shows an info dialog for it.
        /// </summary>
        public void PreviewData()
        {
            if (_restConnection == null)
            {
                _dialogProvider.ShowInfo("Choose Rest Connection", "You must choose a Rest Connection before testing");
                return;
            }

            if (string.IsNullOrWhiteSpace(EndpointUrl))
            {
                _dialogProvider.ShowInfo("Endpoint Url is empty", "You must provide an Endpoint Url before testing");
                return;
            }

            if (HttpMethod.Item == null)
            {
                _dialogProvider.ShowInfo("Select Http Method", "You must select an Http Method before testing");
                return;
            }

            if (ResultsFormat.Item == null)
            {
                _dialogProvider.ShowInfo("Select Results Format", "You must select the Http Method before testing");
                return;
            }

            IsBusy = true;

            // Runs the request on the thread pool, so this method returns while the preview is
            // still pending.
            Task.Factory.StartNew(PreviewDataTask);
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        public void PreviewDataTask()
        {
            try
            {
                string results = GetWebRequestResult();
                // The raw response is dispatched before unpacking, so it is shown even when
                // extracting the value then throws.
                BeginDispatch(() => SetFormattedResults(results));
                // The same ApiReturnFormat value picks both the unpacker and the pretty-printer.
                IUnpacker unpacker = UnpackerFactory.GetUnpacker((ApiReturnFormat) ResultsFormat.Item);
                object unPackResult = unpacker.GetSingleValue(results, PathToValue);
                BeginDispatch(() => SetTestResults(unPackResult));
            }
            catch (Exception ex)
            {
                // Any failure, whether in the web request or in unpacking, becomes an error dialog
                // that shows only the exception message.
                BeginDispatch(() => _dialogProvider.ShowError("Error during preview",
                    string.Format(CultureInfo.CurrentCulture,
                        "An error occurred during the preview. The error was '{0}'", ex.Message)));
            }
            finally
            {
                // Runs on success and on failure alike, so the busy state is always cleared.
                BeginDispatch(() => IsBusy = false);
            }
        }

        private string GetWebRequestResult()
        {
            // The timeout is written onto the shared connection object before every request.
            _restConnection.TimeoutSeconds = TimeoutSeconds;
            // The endpoint, body and content type go through the action's parameterization, and so
            // does each header value. The HTTP method is passed as it is.
            return _restConnection.GetApiWebRequestString(
                (WebRequestMethod) HttpMethod.Item,
                _action.GetParameterizedValue(() => EndpointUrl),
                _action.GetParameterizedValue(() => PostData),
                _action.GetParameterizedValue(() => ContentType),
                HeadersViewModel.Headers.Select(ProcessHeaderParameterization).ToList());
        }

        private void SetTestResults(object unpackResult)
        {
            // A null value becomes an empty string. Other values are formatted with the invariant
            // culture, so a decimal 1.5 shows as "1.5" whatever the UI culture is.
            TestResults = unpackResult == null ? string.Empty : Convert.ToString(unpackResult, CultureInfo.InvariantCulture);
            TestResultsDisplayed = true;
        }

        private void SetFormattedResults(string results)
        {
            // The cast to PrettyPrintTypeEnum converts by the underlying enum value, so the
            // pretty-printer chosen depends on the two enums sharing values for Json and Xml.
            RawDataResults = PrettyPrintFactory.GetPrettyFormat((PrettyPrintFactory.PrettyPrintTypeEnum) ResultsFormat.Item).Format(results);
        }

        private RestRequestHeader ProcessHeaderParameterization(RestRequestHeader header)
        {
            if (header == null)
            {
                throw new ArgumentNullException("header");
            }
            // Builds a new header instead of editing the existing one, so the editor's headers
            // keep their unprocessed text. The name is passed through unchanged.
            return new RestRequestHeader(
                    header.Name,
                    _action.GetParameterizedValue(() => header.Value));
        }

        private void ChooseConnection()
        {
            ITestAsset asset;
            // Limits the asset picker to the connections group.
            Guid[] groupGuids = { CoreAssetGroups.Connections};

            bool pickResult = TestAssetPickerOptionEditor.PickAsset(_action.EffectiveOwningSuite(), null, Strings.RestExecuteQueryGridAction_ShowAssetPicker_Choose_Rest_Connection, groupGuids, out asset);
            // If the picker is cancelled, nothing changes.
            if (!pickResult) { return; }

            var assetResult = asset as RestConnectionAsset;
            // A non-REST connection shows an error and leaves the current connection in place.
            if (assetResult == null)
            {
                _dialogProvider.ShowError("Choose Rest Connection Asset", "The selection connection asset is not a Rest Connection asset. Choose a rest connection asset.");
                return;
            }

            // The id is stored on the action first, then the displayed name and the live
            // connection are refreshed, and finally the commit is raised, because the
            // ConnectionName setter does not raise it.
            _action.ConnectionAssetUniqueId = assetResult.UniqueId;
            ConnectionName = asset.Name;
            _restConnection = GetConnection(assetResult);

            CommitRequiredHandler.Raise(this);
        }
    }
}
