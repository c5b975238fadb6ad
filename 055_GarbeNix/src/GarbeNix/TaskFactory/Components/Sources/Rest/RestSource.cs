/*
 * Implements an SSIS data-flow source that calls a REST endpoint and writes the unpacked response
 * into pipeline rows. AcquireConnections obtains the REST connection and any authentication
 * response. SetupForExecute then reads the custom properties, resolves variable references, maps
 * output columns to token paths and buffer indexes, and picks a JSON, XML or string unpacker. It
 * also runs the authentication mapping step, which copies response values into package variables.
 * PrimeOutput hands these settings to RestApiToBuffer, which fills the main output and, when one
 * is supplied, the HTTP error output. SetupComponent and UpgradeComponent keep the stored
 * properties and outputs in step with component version 9.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Newtonsoft.Json;
using GarbeNix.TaskFactory.ConnectionManagers.Enums;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;
using GarbeNix.TaskFactory.ConnectionManagers.RestOAuth2ConnectionManager;

namespace GarbeNix.TaskFactory.Components.Sources.Rest
{
    /// <summary>
    /// CurrentVersion here is read back by reflection in UpgradeComponent, which upgrades stored
    /// metadata until its Version matches. Raising it needs a matching "&lt; n" block there and the
    /// same property added in SetupComponent.
    /// </summary>
    [ComVisible(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [DtsPipelineComponent(
        DisplayName = "TF Rest Source",
        CurrentVersion = 9,
        IconResource = "GarbeNix.TaskFactory.Components.Resources.RestSource.ico",
        UITypeName = "GarbeNix.TaskFactory.Components.UI.Sources.Rest.RestSourceUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
        ComponentType = ComponentType.SourceAdapter,
        LocalizationType = typeof(RestSource))]
    public class RestSource : ComponentBase
    {
        /// <summary>
        /// HRESULT codes reported through ErrorSupport and wrapped in
        /// PipelineComponentHResultException; their names give their meaning and the values are
        /// passed on unchanged.
        /// </summary>
        private const int RuntimeConnectionNotFound = -1071611878;
        private const int ConnectionManagerNotFound = -1071611877;
        private const int ConnectionAcquireFailed = -1071611876;
        private const int GeneralError = -1073548540;
        private const int ComponentFailed = -1071607563;
        private const int NoOutputDispositions = -1073450961;

        /// <summary>
        /// Keys for reading and writing the component's custom property collection. Stored packages
        /// find their settings by these exact strings, so changing one leaves existing values
        /// unread.
        /// </summary>
        private const string EndPoint = "End Point";
        private const string EndPointParameters = "End Point Parameters";
        private const string JsonPath = "Root Token Path";
        private const string AuthMappingStep = "Authentication Results Mapping Step";
        private const string ShowAdvanced = "Show Advanced Settings In UI";
        private const string ResultFormat = "Results Format";
        private const string CursorTokenPath = "Result Set Cursor Token Path";
        private const string CursorTokenFromQueryString = "Cursor Query String Parameter";
        private const string CursorDoneValue = "Result Set Cursor Finished Value";
        private const string Method = "Http Method";
        private const string PostData = "Post Data";
        private const string ContentType = "Content Type";
        private const string NextPageIsUrlBasedCursor = "Is Cursor Url Based";
        private const string Headers = "Headers";
        private const string ExecutionTimeout = "Execution Timeout";
        private const string XmlNamespaces = "Xml Namespaces";
        private const string RoundTripPause = "Round Trip Pause In Seconds";
        private const string ErrorResponsePath = "Error Response Path";
        private const string NumberOfRetries = "Number Of Retries";
        private const string CookieStorageVariable = "Cookies Container Variable";
        /// <summary>
        /// Per-column property on the main output; InsertOutputColumnAt creates it with the same
        /// literal text, and BuildBufferIndex reads it to decide which columns get filled.
        /// </summary>
        private const string TokenPathCustomPropertyName = "Token Path";

        private readonly List<RestExecutionMappingStep> _cachedMappingSteps;
        private RestExecutionMappingStep _authMappingStep;
        /// <summary>
        /// Maps each main-output column name that has a token path to its index in the pipeline
        /// buffer; built by BuildBufferIndex and passed to RestApiToBuffer.
        /// </summary>
        private Dictionary<string, int> _bufferIndexes;
        private IRestConnection _connection;
        private IDTSConnectionManager100 _connectionManager;
        private string _contentType;
        /// <summary>
        /// Raw response from the connection's authentication call, copied in AcquireConnections
        /// only when the connection is a RestConnection; while empty, ProcessAuthenticationResults
        /// does nothing.
        /// </summary>
        private string _authQueryStringResults = string.Empty;
        private string _cursorDoneValue = string.Empty;
        private string _cursorTokenFromQueryString = string.Empty;
        private string _cursorTokenPath = string.Empty;
        private string _endPoint = string.Empty;
        private string _errorResponsePath = string.Empty;
        private List<Header> _headers = new List<Header>();
        private string _jsonPath = string.Empty;
        private WebRequestMethod _method;
        private bool _nextPageIsUrlBasedCursor;
        private List<XmlNamespace> _xmlNamespaces;
        private int _numberOfRetries;
        private string _postData;
        private int _roundTripPause;
        /// <summary>
        /// Package variable named by the Cookies Container Variable property; PrimeOutput reads its
        /// value as a CookieContainer before the call and writes the container back afterwards.
        /// </summary>
        private IDTSVariable100 _sendCookieContainer;
        private Enums.RestApiReturnFormat _resultFormatType;
        /// <summary>
        /// Endpoint parameters whose values have had variable references resolved; never null after
        /// SetupForExecute, which uses an empty list when the property is blank.
        /// </summary>
        private IList<EndpointParameterWithValue> _endpointParameters;
        /// <summary>
        /// Column name to resolved token path, handed to the unpacker so it knows which response
        /// value belongs to which column.
        /// </summary>
        private Dictionary<string, string> _tokenPaths;
        private RestApiToBuffer _restApiToBuffer;
        private IUnpacker _unpacker;

        public RestSource()
        {
        }

        protected override string InitialDescription => "Used to retrieve data from Rest API's";

        protected override string InitialName => "TF Rest Source";

        /// <summary>
        /// Resolves the runtime connection named RestConnection, then its connection manager, then
        /// the live IRestConnection, failing with a distinct HRESULT at each stage. It must run
        /// before SetupForExecute, which sets the timeout and headers on _connection and uses the
        /// authentication results captured here.
        /// </summary>
        public override void AcquireConnections(object transaction)
        {
            // Cleared first so that a failure below leaves no connection from an earlier
            // acquisition.
            _connection = null;
            IDTSRuntimeConnection100 runtimeConnection;
            try
            {
                // The collection indexer throws when no runtime connection has this name, which is
                // turned into the not-found error below.
                runtimeConnection = this.ComponentMetaData.RuntimeConnectionCollection["RestConnection"];
            }
            catch (Exception)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(RuntimeConnectionNotFound, out cancel, "RestConnection");
                throw new PipelineComponentHResultException(RuntimeConnectionNotFound);
            }

            _connectionManager = runtimeConnection.ConnectionManager;
            if (_connectionManager == null)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(ConnectionManagerNotFound, out cancel, runtimeConnection.ConnectionManagerID);
                throw new PipelineComponentHResultException(ConnectionManagerNotFound);
            }

            try
            {
                _connection = (IRestConnection)_connectionManager.AcquireConnection(null);

                // Only the concrete RestConnection exposes authentication results; for any other
                // IRestConnection the field keeps its previous value, empty at first.
                var restConnection = _connection as RestConnection;
                if (restConnection != null)
                {
                    _authQueryStringResults = restConnection.AuthenticationResults;
                }
            }
            catch (Exception ex)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(GeneralError, out cancel, ex.Message);
                // The message goes out under the general code, while the thrown code marks the
                // acquire failure specifically.
                throw new PipelineComponentHResultException(ConnectionAcquireFailed);
            }
        }

        /// <summary>
        /// Appends a DT_WSTR(50) column named NewColumn to the main output and gives it an empty
        /// Token Path property. Until that property gets a value, BuildBufferIndex skips the column
        /// and it is never filled.
        /// </summary>
        public override IDTSOutputColumn100 InsertOutputColumnAt(
            int outputId,
            int outputColumnIndex,
            string name,
            string description)
        {
            IDTSOutputColumn100 column = this.ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();
            column.Name = "NewColumn";
            column.SetDataTypeProperties(DataType.DT_WSTR, 50, 0, 0, 0);

            IDTSCustomProperty100 columnProperty = column.CustomPropertyCollection.New();
            columnProperty.Name = "Token Path";
            columnProperty.Value = string.Empty;

            return column;
        }

        /// <summary>
        /// Runs the whole extraction in one call: builds a RestApiToBuffer over the main buffer,
        /// lets it call the endpoint and fill rows, then copies the resulting cookies back to the
        /// variable. It relies on SetupForExecute having filled every field it passes.
        /// </summary>
        public override void PrimeOutput(int outputs, int[] outputIDs, PipelineBuffer[] buffers)
        {
            if (outputIDs == null)
            {
                throw new ArgumentNullException("outputIDs");
            }

            if (buffers == null)
            {
                throw new ArgumentNullException("buffers");
            }

            // With no buffers, or a null main buffer, there is nowhere to write rows, so the
            // method returns without calling the API.
            if (buffers.Length < 1)
            {
                return;
            }

            PipelineBuffer buffer = buffers[0];
            if (buffer == null)
            {
                return;
            }

            IPipelineBufferWrapper errorBuffer = null;
            // A second buffer, when present, becomes the target for HTTP error rows; with a single
            // buffer the error buffer stays null.
            if (buffers.Length == 2)
            {
                errorBuffer = new PipelineBufferWrapper(buffers[1]);
            }

            // A variable holding anything other than a CookieContainer, or no variable at all,
            // yields null here.
            var cookieContainer = _sendCookieContainer?.Value as System.Net.CookieContainer;
            // The cursor settings, error path and retry count are copied from the fields
            // SetupForExecute filled; the object is rebuilt on every PrimeOutput call.
            _restApiToBuffer = new RestApiToBuffer(_connection, new PipelineBufferWrapper(buffer), _unpacker, _bufferIndexes)
                               {
                                   ApiCursorDoneValue = _cursorDoneValue,
                                   ApiCursorQueryStringToken = _cursorTokenFromQueryString,
                                   ApiCursorTokenPath = _cursorTokenPath,
                                   ApiIsUrlBasedCursor = _nextPageIsUrlBasedCursor,
                                   HttpStatusErrorOutputBuffer = errorBuffer,
                                   ErrorResponsePath = _errorResponsePath,
                                   NumberOfRetries = _numberOfRetries,
                                   CookieContainer = cookieContainer
                               };
            // In debug mode, each diagnostic message from RestApiToBuffer is raised as an
            // information event under this component's name.
            if (DebugMode)
            {
                _restApiToBuffer.DebugInfo += (message) => this.FireInformation(0, this.ComponentMetaData.Name, message);
            }

            try
            {
                // Parameters whose value is null or renders as an empty string are dropped and not
                // sent. For example, of {a=1, b=""} only a is passed.
                this._restApiToBuffer.BuildBuffer(
                    this._endPoint,
                    this._endpointParameters.Where(p => !string.IsNullOrEmpty(p.Value?.ToString())).ToList(),
                    this._method,
                    this._postData,
                    this._contentType,
                    this._roundTripPause);

                // Writes the container back only when a cookie variable is configured, so cookies
                // gathered during the calls remain available in that variable after this
                // component.
                if (this._restApiToBuffer.CookieContainer != null && this._sendCookieContainer != null)
                {
                    this._sendCookieContainer.Value = this._restApiToBuffer.CookieContainer;
                }
            }
            catch (Exception ex)
            {
                // Two errors are raised: first one with the last URL tried and the cause, then a
                // component-failed one carrying the identification string. The data flow then
                // fails with the component-failed code.
                bool cancel;
                ErrorSupport.FireErrorWithArgs(
                    GeneralError,
                    out cancel,
                    string.Format(
                        CultureInfo.InvariantCulture,
                        "An error occurred processing calling url {0}. Error was {1}",
                        _connection.LastUrl,
                        ex.Message));
                ErrorSupport.FireErrorWithArgs(
                    ComponentFailed,
                    out cancel,
                    this.ComponentMetaData.IdentificationString);
                throw new PipelineComponentHResultException(ComponentFailed);
            }
        }

        /// <summary>
        /// Applies the requested type to one output column. If the pipeline rejects it, the error
        /// is reported, the previous type, length, precision, scale and code page are restored, and
        /// the exception is rethrown, so the designer sees the failure with the column as it was.
        /// </summary>
        public override void SetOutputColumnDataTypeProperties(
            int iOutputId,
            int iOutputColumnId,
            DataType eDataType,
            int iLength,
            int iPrecision,
            int iScale,
            int iCodePage)
        {
            IDTSOutput100 output = this.ComponentMetaData.OutputCollection.GetObjectByID(iOutputId);
            if (output == null)
            {
                throw new COMException("Unable to find Output.");
            }

            IDTSOutputColumn100 outputColumn = output.OutputColumnCollection.GetObjectByID(iOutputColumnId);
            if (outputColumn == null)
            {
                throw new COMException("Unable to find Output Column.");
            }

            // Captured before the change so the catch block below can put them back.
            DataType originalDataType = outputColumn.DataType;
            int originalLength = outputColumn.Length;
            int originalPrecision = outputColumn.Precision;
            int originalScale = outputColumn.Scale;
            int originalCodePage = outputColumn.CodePage;

            try
            {
                outputColumn.SetDataTypeProperties(eDataType, iLength, iPrecision, iScale, iCodePage);
            }
            catch (COMException ex)
            {
                bool cancel;
                this.ErrorSupport.FireError(ex.ErrorCode, out cancel);
                outputColumn.SetDataTypeProperties(
                    originalDataType,
                    originalLength,
                    originalPrecision,
                    originalScale,
                    originalCodePage);
                throw;
            }
        }

        /// <summary>
        /// Checks run in order and stop at the first failure: licence, base validation, shape (no
        /// inputs, exactly two outputs, at least one main-output column, dispositions on), then a
        /// non-empty End Point. Only after these pass does it look at the OAuth2 token expiry,
        /// which raises warnings but never changes the outcome.
        /// </summary>
        public override DTSValidationStatus Validate()
        {
            Licensing.CheckLicense("IsRestSourceEnabled");
            DTSValidationStatus triggeredOutcome = base.Validate();

            // Only a corrupt result from the base ends validation here; any other result still
            // goes through the checks below and is returned at the end if none of them fail.
            if (triggeredOutcome == DTSValidationStatus.VS_ISCORRUPT)
            {
                return triggeredOutcome;
            }

            if (this.ComponentMetaData.InputCollection.Count != 0)
            {
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            // SetupComponent creates the main output and the Http Error Output; any other count
            // means the metadata does not match this component.
            if (this.ComponentMetaData.OutputCollection.Count != 2)
            {
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            // Only the main output's columns count here; the error output always carries its three
            // fixed columns.
            if (this.ComponentMetaData.OutputCollection[0].OutputColumnCollection.Count == 0)
            {
                bool cancel;
                this.ErrorSupport.FireErrorWithArgs(GeneralError, out cancel, "No output columns have been defined.");
                return DTSValidationStatus.VS_ISBROKEN;
            }

            // SetupComponent turns dispositions on, so metadata with them off is treated as
            // corrupt.
            if (!this.ComponentMetaData.UsesDispositions)
            {
                bool cancel;
                this.ErrorSupport.FireError(NoOutputDispositions, out cancel);
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            // Only the stored, unresolved text is checked, so an endpoint made entirely of a
            // variable reference still passes.
            if (string.IsNullOrEmpty(ComponentBase.GetCustomPropertyValueInCollection(this.ComponentMetaData.CustomPropertyCollection, EndPoint, string.Empty)))
            {
                bool cancel;
                this.ErrorSupport.FireErrorWithArgs(GeneralError, out cancel, "End Point property has not been defined.");
                return DTSValidationStatus.VS_ISBROKEN;
            }

            // _connectionManager is set in AcquireConnections; when it is unset, is not an OAuth2
            // manager, or has no expiry date, validation ends here without a token check.
            var restOAuth2ConnectionManager = this._connectionManager as RestOAuth2ConnectionManager;
            if (string.IsNullOrEmpty(restOAuth2ConnectionManager?.AccessTokenExpirationDate))
            {
                return triggeredOutcome;
            }

            // The stored date is parsed with the invariant culture and compared with local time.
            // For example, an expiry 10 days ahead is under the 14-day threshold and gives the
            // coming-up warning, 20 days ahead gives none, and yesterday gives the has-passed
            // warning.
            DateTime expirationDateTime =
                Convert.ToDateTime(restOAuth2ConnectionManager.AccessTokenExpirationDate, CultureInfo.InvariantCulture);
            DateTime warningExpirationDate = DateTime.Now.AddDays(14);
            if (expirationDateTime < DateTime.Now)
            {
                this.ComponentMetaData.FireWarning(
                    0,
                    this.ComponentMetaData.Name,
                    $"The access token expiration date of {restOAuth2ConnectionManager.AccessTokenExpirationDate} has passed. You may receive errors from the web service.",
                    string.Empty,
                    0);
            }
            else if (expirationDateTime < warningExpirationDate)
            {
                this.ComponentMetaData.FireWarning(
                    0,
                    this.ComponentMetaData.Name,
                    $"The access token expiration date is coming up on {restOAuth2ConnectionManager.AccessTokenExpirationDate}. You should create a new access token.",
                    string.Empty,
                    0);
            }

            return triggeredOutcome;
        }

        /// <summary>
        /// These input hooks from ComponentBase have nothing to do in a source, which Validate
        /// requires to have no inputs.
        /// </summary>
        protected override void FinalizeInput(int inputId)
        {
        }

        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
        }

        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
        }

        /// <summary>
        /// Builds the design-time metadata when the component is first added: dispositions on, the
        /// RestConnection slot, every custom property with its default, the main output, and the
        /// Http Error Output with its three fixed columns. Any property or output added here must
        /// also be added in UpgradeComponent for older packages.
        /// </summary>
        protected override void SetupComponent()
        {
            this.ComponentMetaData.UsesDispositions = true;
            this.ComponentMetaData.Description = "Retrieve data from Rest API's";
            this.ComponentMetaData.ContactInfo =
                "TF Rest Source;Example Software, Inc; Task Factory (c) 2009 - 2017 Example Software, Inc; http://www.vendor.example;support@vendor.example";

            // The name given here is the one AcquireConnections looks up.
            IDTSRuntimeConnection100 connection = this.ComponentMetaData.RuntimeConnectionCollection.New();
            connection.Name = "RestConnection";
            connection.Description = "Task Factory Rest Connection";

            MetadataHelpers.CreateCustomPropertyInCollection(
                    this.ComponentMetaData.CustomPropertyCollection,
                    EndPoint,
                    "The end point used to retrieve data from the Rest API",
                    string.Empty,
                    string.Empty,
                    true);
            MetadataHelpers.CreateCustomPropertyInCollection(
                this.ComponentMetaData.CustomPropertyCollection,
                JsonPath,
                "The root json path used as a starting point when outputting data",
                string.Empty,
                string.Empty,
                true);
            MetadataHelpers.CreateCustomPropertyInCollection(
                this.ComponentMetaData.CustomPropertyCollection,
                AuthMappingStep,
                "The variable mapping step to execute after a successful authentication",
                string.Empty,
                string.Empty,
                true);
            MetadataHelpers.CreateCustomPropertyInCollection(
                    this.ComponentMetaData.CustomPropertyCollection,
                    ShowAdvanced,
                    "Sets whether to show the advanced settings in the UI or not",
                    false,
                    string.Empty,
                    true);
            // Defaults to JSON; SetupForExecute reads the stored value back as an int, casts it to
            // RestApiReturnFormat, and GetUnpacker picks the unpacker from it.
            MetadataHelpers.CreateCustomPropertyInCollection(
                this.ComponentMetaData.CustomPropertyCollection,
                ResultFormat,
                "The format (json or xml) in which the results from the rest call are returned.",
                Enums.RestApiReturnFormat.Json,
                string.Empty,
                true);
            MetadataHelpers.CreateCustomPropertyInCollection(
                this.ComponentMetaData.CustomPropertyCollection,
                CursorTokenPath,
                "The path to the token in the result set that defines the result set cursor value.",
                string.Empty,
                string.Empty,
                true);
            MetadataHelpers.CreateCustomPropertyInCollection(
                this.ComponentMetaData.CustomPropertyCollection,
                CursorTokenFromQueryString,
                "The query string parameter used to defined the cursor value of a result set.",
                string.Empty,
                string.Empty,
                true);
            MetadataHelpers.CreateCustomPropertyInCollection(
                this.ComponentMetaData.CustomPropertyCollection,
                CursorDoneValue,
                "The value returned in the result set that defines the result set cursor is finished.",
                string.Empty,
                string.Empty,
                true);
            // GET by default; read back in SetupForExecute as an int and cast to WebRequestMethod.
            MetadataHelpers.CreateCustomPropertyInCollection(
                this.ComponentMetaData.CustomPropertyCollection,
                Method,
                "The http method to use when calling the rest endpoint.",
                WebRequestMethod.GET,
                typeof(WebRequestMethod).AssemblyQualifiedName,
                true);
            MetadataHelpers.CreateCustomPropertyInCollection(
                this.ComponentMetaData.CustomPropertyCollection,
                PostData,
                "The post data to be used when calling the rest endpoint.",
                string.Empty,
                string.Empty,
                true);
            MetadataHelpers.CreateCustomPropertyInCollection(
                this.ComponentMetaData.CustomPropertyCollection,
                ContentType,
                "The content type of the post data.",
                "application/json",
                string.Empty,
                true);
            MetadataHelpers.CreateCustomPropertyInCollection(
                this.ComponentMetaData.CustomPropertyCollection,
                NextPageIsUrlBasedCursor,
                "Is the cursor token being used a URL?",
                false,
                string.Empty,
                true);
            MetadataHelpers.CreateCustomPropertyInCollection(
                this.ComponentMetaData.CustomPropertyCollection,
                Headers,
                "Headers to add to the rest api call",
                string.Empty,
                string.Empty,
                true);
            // 0 means no timeout; SetupForExecute copies the value straight onto the connection.
            MetadataHelpers.CreateCustomPropertyInCollection(
                this.ComponentMetaData.CustomPropertyCollection,
                ExecutionTimeout,
                "The number of seconds to wait before terminating execution of a rest api call. 0 = no timeout.",
                0,
                string.Empty,
                true);
            MetadataHelpers.CreateCustomPropertyInCollection(
                this.ComponentMetaData.CustomPropertyCollection,
                XmlNamespaces,
                "Xml Namespaces to use to parse column values",
                string.Empty,
                string.Empty,
                true);
            // Seconds between calls when paging; 0 means no pause. Passed to BuildBuffer at run
            // time.
            MetadataHelpers.CreateCustomPropertyInCollection(
                this.ComponentMetaData.CustomPropertyCollection,
                RoundTripPause,
                "The number of seconds to wait between subsequent calls when using paging / cursor",
                0,
                string.Empty,
                true);
            MetadataHelpers.CreateCustomPropertyInCollection(
                this.ComponentMetaData.CustomPropertyCollection,
                ErrorResponsePath,
                "Use this to define a path in the scenario where your endpoint sends back a valid response, but sends an error message instead of the proper response",
                string.Empty,
                string.Empty,
                true);
            MetadataHelpers.CreateCustomPropertyInCollection(
                this.ComponentMetaData.CustomPropertyCollection,
                NumberOfRetries,
                "The number of retries before failing the component.",
                0,
                string.Empty,
                true);
            MetadataHelpers.CreateCustomPropertyInCollection(
                this.ComponentMetaData.CustomPropertyCollection,
                CookieStorageVariable,
                "The variable to track the cookies container.",
                string.Empty,
                string.Empty,
                true);

            IDTSOutput100 output;
            // Index 0 becomes the data output and index 1 the HTTP error output. Other code
            // reaches them by index, so this order must hold.
            this.ComponentMetaData.OutputCollection.New();
            this.ComponentMetaData.OutputCollection[0].Name = "Rest Source Output";
            this.ComponentMetaData.ValidateExternalMetadata = false;

            this.ComponentMetaData.OutputCollection.New();
            this.ComponentMetaData.OutputCollection[1].Name = "Http Error Output";
            this.ComponentMetaData.ValidateExternalMetadata = false;

            // Error output columns: a 1024-character description, an integer HTTP status, and the
            // full response body as DT_NTEXT, which has no fixed length.
            IDTSOutputColumn100 errorDescriptionColumn = this.ComponentMetaData.OutputCollection[1].OutputColumnCollection.New();
            errorDescriptionColumn.Name = "ErrorDescription";
            errorDescriptionColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);

            IDTSOutputColumn100 errorCodeColumn = this.ComponentMetaData.OutputCollection[1].OutputColumnCollection.New();
            errorCodeColumn.Name = "Http Error Code";
            errorCodeColumn.SetDataTypeProperties(DataType.DT_I4, 0, 0, 0, 0);

            IDTSOutputColumn100 httpResponseColumn = this.ComponentMetaData.OutputCollection[1].OutputColumnCollection.New();
            httpResponseColumn.Name = "Error Response";
            httpResponseColumn.SetDataTypeProperties(DataType.DT_NTEXT, 0, 0, 0, 0);
        }

        /// <summary>
        /// Reads all run-time settings into fields, resolving variable references along the way. It
        /// prepares the column map, unpacker, headers and cookie variable that PrimeOutput uses. It
        /// needs AcquireConnections to have set _connection first, and the order of several steps
        /// below matters.
        /// </summary>
        protected override void SetupForExecute()
        {
            _jsonPath = MetadataHelpers.GetCustomPropertyValueInCollection(
                this.ComponentMetaData.CustomPropertyCollection,
                JsonPath,
                string.Empty);

            var endPointParams = MetadataHelpers.GetCustomPropertyValueInCollection(
                this.ComponentMetaData.CustomPropertyCollection,
                EndPointParameters,
                string.Empty);
            // An empty property yields an empty list rather than null, so PrimeOutput can always
            // filter it.
            if (!string.IsNullOrEmpty(endPointParams))
            {
                _endpointParameters = ListToXmlSerializer.DeserializeListObject<EndpointParameterWithValue>(endPointParams);

                // Only non-empty values are resolved; each is turned to text and run through
                // ReplaceVariableValue before being stored back on the parameter.
                foreach (EndpointParameterWithValue endpointParameter in _endpointParameters.Where(
                    p => !string.IsNullOrEmpty(p.Value?.ToString())))
                {
                    endpointParameter.Value = ReplaceVariableValue(
                        endpointParameter.Value.ToString(),
                        false);
                }
            }
            else
            {
                _endpointParameters = new List<EndpointParameterWithValue>();
            }

            var serializedAuthMap = MetadataHelpers.GetCustomPropertyValueInCollection(
                this.ComponentMetaData.CustomPropertyCollection,
                AuthMappingStep,
                string.Empty);
            if (!string.IsNullOrEmpty(serializedAuthMap))
            {
                // The authentication mapping step is stored as JSON, while headers, namespaces and
                // parameters use the XML list serializer. With an empty property the step stays
                // null and ProcessAuthenticationResults skips it.
                _authMappingStep = JsonConvert.DeserializeObject<RestExecutionMappingStep>(serializedAuthMap);
            }

            _cursorTokenPath =
                MetadataHelpers.GetCustomPropertyValueInCollection(
                    this.ComponentMetaData.CustomPropertyCollection,
                    CursorTokenPath,
                    string.Empty);
            _cursorTokenFromQueryString =
                MetadataHelpers.GetCustomPropertyValueInCollection(
                    this.ComponentMetaData.CustomPropertyCollection,
                    CursorTokenFromQueryString,
                    string.Empty);
            _cursorDoneValue =
                MetadataHelpers.GetCustomPropertyValueInCollection(
                    this.ComponentMetaData.CustomPropertyCollection,
                    CursorDoneValue,
                    string.Empty);
            // Enum properties are read as int, with the enum's int value as fallback, then cast
            // back to the enum.
            _resultFormatType =
                (Enums.RestApiReturnFormat)
                MetadataHelpers.GetCustomPropertyValueInCollection(
                    this.ComponentMetaData.CustomPropertyCollection,
                    ResultFormat,
                    (int)Enums.RestApiReturnFormat.Json);
            _method =
                (WebRequestMethod)
                MetadataHelpers.GetCustomPropertyValueInCollection(
                    this.ComponentMetaData.CustomPropertyCollection,
                    Method,
                    (int)WebRequestMethod.GET);
            // Variables in the post data are substituted here, so BuildBuffer receives the
            // resolved text.
            _postData =
                ReplaceVariableValue(
                    MetadataHelpers.GetCustomPropertyValueInCollection(this.ComponentMetaData.CustomPropertyCollection, PostData, string.Empty),
                    false);
            _contentType =
                MetadataHelpers.GetCustomPropertyValueInCollection(this.ComponentMetaData.CustomPropertyCollection, ContentType, string.Empty);
            _nextPageIsUrlBasedCursor =
                MetadataHelpers.GetCustomPropertyValueInCollection(
                    this.ComponentMetaData.CustomPropertyCollection,
                    NextPageIsUrlBasedCursor,
                    false);
            string headers = MetadataHelpers.GetCustomPropertyValueInCollection(
                this.ComponentMetaData.CustomPropertyCollection,
                Headers,
                string.Empty);
            // Written to the connection directly, so this needs the connection from
            // AcquireConnections; 0 means no timeout.
            _connection.ExecutionTimeout =
                MetadataHelpers.GetCustomPropertyValueInCollection(this.ComponentMetaData.CustomPropertyCollection, ExecutionTimeout, 0);

            // Headers are resolved and set on the connection only when the property has content;
            // otherwise the connection's headers are left as they are.
            if (!string.IsNullOrEmpty(headers))
            {
                this.DeserializeAndSetCustomHeaders(headers);
            }

            string serializedNamespaces =
                MetadataHelpers.GetCustomPropertyValueInCollection(this.ComponentMetaData.CustomPropertyCollection, XmlNamespaces, string.Empty);
            // Must be read before GetUnpacker below, because the XML unpacker receives
            // _xmlNamespaces; without the property it stays null.
            if (!string.IsNullOrEmpty(serializedNamespaces))
            {
                _xmlNamespaces = ListToXmlSerializer.DeserializeListObject<XmlNamespace>(serializedNamespaces);
            }

            // Fills _tokenPaths and _bufferIndexes, which the unpacker and RestApiToBuffer both
            // need, so it has to come before GetUnpacker.
            BuildBufferIndex();

            _unpacker = this.GetUnpacker(this._resultFormatType, this._tokenPaths, this._jsonPath);

            // Mapping steps write package variables from responses. Running them before the End
            // Point is resolved below lets the endpoint refer to those variables. Post data,
            // endpoint parameters and headers were resolved earlier and see the values from before
            // these steps.
            ProcessAuthenticationResults();
            ExecuteCachedMappingSteps();

            _endPoint =
                ReplaceVariableValue(
                    MetadataHelpers.GetCustomPropertyValueInCollection(this.ComponentMetaData.CustomPropertyCollection, EndPoint, string.Empty),
                    false);

            _roundTripPause =
                MetadataHelpers.GetCustomPropertyValueInCollection(
                    this.ComponentMetaData.CustomPropertyCollection,
                    RoundTripPause,
                    0);
            _numberOfRetries = MetadataHelpers.GetCustomPropertyValueInCollection(
                this.ComponentMetaData.CustomPropertyCollection,
                NumberOfRetries,
                0);
            _errorResponsePath = MetadataHelpers.GetCustomPropertyValueInCollection(
                this.ComponentMetaData.CustomPropertyCollection,
                ErrorResponsePath,
                string.Empty);
            var cookieContainerVariable = MetadataHelpers.GetCustomPropertyValueInCollection(
                this.ComponentMetaData.CustomPropertyCollection,
                CookieStorageVariable,
                string.Empty);

            // A lookup failure is rethrown as a COMException that names the variable, so the error
            // shows which setting is wrong.
            if (!string.IsNullOrEmpty(cookieContainerVariable))
            {
                try
                {
                    _sendCookieContainer = this.GetVariable(cookieContainerVariable);
                }
                catch (COMException ex)
                {
                    throw new COMException(
                        $"Could not get variable '{cookieContainerVariable}'. Error was '{ex.Message}'");
                }
            }
        }


        /// <summary>
        /// Brings metadata saved by an older build up to the CurrentVersion in the class attribute.
        /// Each block adds what that version introduced, and the blocks are not else-if, so every
        /// gate above the stored version runs. For example, stored version 5 runs the &lt;6, &lt;7,
        /// &lt;8 and &lt;9 blocks, adding the Http Error Output with its columns, Error Response
        /// Path, Number Of Retries and Cookies Container Variable; Version then becomes 9.
        /// </summary>
        protected override void UpgradeComponent(int version)
        {
            int buildNumberInAttribute = ((DtsPipelineComponentAttribute)Attribute.GetCustomAttribute(
                this.GetType(),
                typeof(DtsPipelineComponentAttribute),
                false)).CurrentVersion;
            int buildNumberInMetadata = this.ComponentMetaData.Version;

            // Equal versions mean nothing to do. A stored version higher than the attribute also
            // enters this branch, runs none of the blocks, and is set back to the attribute's
            // value.
            if (buildNumberInAttribute != buildNumberInMetadata)
            {
                if (buildNumberInMetadata < 1)
                {
                    MetadataHelpers.CreateCustomPropertyInCollection(
                        this.ComponentMetaData.CustomPropertyCollection,
                        Method,
                        "The http method to use when calling the rest endpoint.",
                        WebRequestMethod.GET,
                        typeof(WebRequestMethod).AssemblyQualifiedName,
                        true);
                    MetadataHelpers.CreateCustomPropertyInCollection(
                        this.ComponentMetaData.CustomPropertyCollection,
                        PostData,
                        "The post data to be used when calling the rest endpoint.",
                        string.Empty,
                        string.Empty,
                        true);
                    MetadataHelpers.CreateCustomPropertyInCollection(
                        this.ComponentMetaData.CustomPropertyCollection,
                        ContentType,
                        "The content type of the post data.",
                        "application/json",
                        string.Empty,
                        true);
                    MetadataHelpers.CreateCustomPropertyInCollection(
                        this.ComponentMetaData.CustomPropertyCollection,
                        NextPageIsUrlBasedCursor,
                        "Is the cursor token being used a URL?",
                        false,
                        string.Empty,
                        true);
                }

                if (buildNumberInMetadata < 2)
                {
                    MetadataHelpers.CreateCustomPropertyInCollection(
                        this.ComponentMetaData.CustomPropertyCollection,
                        Headers,
                        "Headers to add to the rest api call",
                        string.Empty,
                        string.Empty,
                        true);
                }

                if (buildNumberInMetadata < 3)
                {
                    MetadataHelpers.CreateCustomPropertyInCollection(
                        this.ComponentMetaData.CustomPropertyCollection,
                        ExecutionTimeout,
                        "The number of seconds to wait before terminating execution of a rest api call. 0 = no timeout.",
                        0,
                        string.Empty,
                        true);
                }

                if (buildNumberInMetadata < 4)
                {
                    MetadataHelpers.CreateCustomPropertyInCollection(
                        this.ComponentMetaData.CustomPropertyCollection,
                        XmlNamespaces,
                        "Xml Namespaces to use to parse column values",
                        string.Empty,
                        string.Empty,
                        true);
                }

                if (buildNumberInMetadata < 5)
                {
                    MetadataHelpers.CreateCustomPropertyInCollection(
                        this.ComponentMetaData.CustomPropertyCollection,
                        RoundTripPause,
                        "The number of seconds to wait between subsequent calls when using paging / cursor",
                        0,
                        string.Empty,
                        true);
                }

                // Creates the second output at index 1 with the same columns as SetupComponent, so
                // upgraded packages meet the two-output rule in Validate.
                if (buildNumberInMetadata < 6)
                {
                    this.ComponentMetaData.OutputCollection.New();
                    this.ComponentMetaData.OutputCollection[1].Name = "Http Error Output";
                    this.ComponentMetaData.ValidateExternalMetadata = false;

                    IDTSOutputColumn100 errorDescriptionColumn = this.ComponentMetaData.OutputCollection[1].OutputColumnCollection.New();
                    errorDescriptionColumn.Name = "ErrorDescription";
                    errorDescriptionColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);

                    IDTSOutputColumn100 errorCodeColumn = this.ComponentMetaData.OutputCollection[1].OutputColumnCollection.New();
                    errorCodeColumn.Name = "Http Error Code";
                    errorCodeColumn.SetDataTypeProperties(DataType.DT_I4, 0, 0, 0, 0);

                    IDTSOutputColumn100 httpResponseColumn = this.ComponentMetaData.OutputCollection[1].OutputColumnCollection.New();
                    httpResponseColumn.Name = "Error Response";
                    httpResponseColumn.SetDataTypeProperties(DataType.DT_NTEXT, 0, 0, 0, 0);
                }

                if (buildNumberInMetadata < 7)
                {
                    MetadataHelpers.CreateCustomPropertyInCollection(
                        this.ComponentMetaData.CustomPropertyCollection,
                        ErrorResponsePath,
                        "Use this to define a path in the scenario where your endpoint sends back a valid response, but sends an error message instead of the proper response",
                        string.Empty,
                        string.Empty,
                        true);
                }

                if (buildNumberInMetadata < 8)
                {
                    MetadataHelpers.CreateCustomPropertyInCollection(
                        this.ComponentMetaData.CustomPropertyCollection,
                        NumberOfRetries,
                        "The number of retries before failing the component.",
                        0,
                        string.Empty,
                        true);
                }

                if (buildNumberInMetadata < 9)
                {
                    MetadataHelpers.CreateCustomPropertyInCollection(
                        this.ComponentMetaData.CustomPropertyCollection,
                        CookieStorageVariable,
                        "The variable to track the cookies container.",
                        string.Empty,
                        string.Empty,
                        true);
                }

                //Set Version to the most recent
                this.ComponentMetaData.Version = buildNumberInAttribute;
            }
        }

        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
        }

        /// <summary>
        /// Walks the main output's columns. Each column with a Token Path value gets its resolved
        /// path in _tokenPaths and its buffer index in _bufferIndexes, both keyed by column name.
        /// Columns without a path are skipped and receive no data, and Dictionary.Add throws if two
        /// such columns share a name.
        /// </summary>
        private void BuildBufferIndex()
        {
            _tokenPaths = new Dictionary<string, string>();
            _bufferIndexes = new Dictionary<string, int>();

            IDTSOutput100 output = this.ComponentMetaData.OutputCollection[0];
            foreach (IDTSOutputColumn100 column in output.OutputColumnCollection)
            {
                IDTSCustomProperty100 tokenpath =
                    MetadataHelpers.GetCustomPropertyInCollection(
                        column.CustomPropertyCollection,
                        TokenPathCustomPropertyName);

                if (!MetadataHelpers.DoesPropertyHaveValue(tokenpath))
                {
                    continue;
                }

                _tokenPaths.Add(column.Name, ReplaceVariableValue(tokenpath.Value.ToString(), false));
                // FindColumnByLineageID maps the column's lineage ID to its position in the
                // output's buffer; that index is where RestApiToBuffer writes the column's values.
                _bufferIndexes.Add(column.Name, this.BufferManager.FindColumnByLineageID(output.Buffer, column.LineageID));
            }
        }

        /// <summary>
        /// Picks the unpacker for the given format, handing it the column-to-token-path map and the
        /// root path; the XML one also takes the namespaces read in SetupForExecute. A format
        /// outside the three cases gives null.
        /// </summary>
        private IUnpacker GetUnpacker(
            Enums.RestApiReturnFormat resultFormat,
            Dictionary<string, string> tokenPaths,
            string jsonPath)
        {
            switch (resultFormat)
            {
                case Enums.RestApiReturnFormat.Xml:
                    return new XmlUnpacker(tokenPaths, jsonPath, _xmlNamespaces);
                case Enums.RestApiReturnFormat.Json:
                    return new JsonUnpacker(tokenPaths, jsonPath);
                case Enums.RestApiReturnFormat.String:
                    return new StringUnpacker(jsonPath, tokenPaths);
                default:
                    return null;
            }
        }

        /// <summary>
        /// Runs the configured authentication mapping against the response captured at connection
        /// time, parsed in the connection's own return format. It does nothing unless both a step
        /// and a non-empty response exist.
        /// </summary>
        private void ProcessAuthenticationResults()
        {
            if (this._authMappingStep == null)
            {
                return;
            }

            if (string.IsNullOrEmpty(this._authQueryStringResults))
            {
                return;
            }

            this.GetAndProcessAuthResults(
                this._authMappingStep,
                (Enums.RestApiReturnFormat)this._connection.ApiReturnFormat,
                this._authQueryStringResults);
        }

        /// <summary>
        /// Each step here fetches its own endpoint through the one-argument overload and copies
        /// values into variables; a null list means nothing runs.
        /// </summary>
        private void ExecuteCachedMappingSteps()
        {
            if (this._cachedMappingSteps == null)
            {
                return;
            }

            foreach (RestExecutionMappingStep mappingStep in this._cachedMappingSteps)
            {
                this.GetAndProcessAuthResults(mappingStep);
            }
        }

         /// <summary>
         /// Resolves variables in the step's URL, calls it with no parameters, and parses the
         /// result in the component's Results Format rather than the connection's.
         /// </summary>
         private void GetAndProcessAuthResults(RestExecutionMappingStep restAuthenticationMappingStep)
        {
            string results = this._connection.GetStringFromEndPoint(this.ReplaceVariableValue(restAuthenticationMappingStep.RestEndpointUrl, false), new List<EndpointParameterWithValue>());
            this.GetAndProcessAuthResults(restAuthenticationMappingStep, this._resultFormatType, results);
        }

        /// <summary>
        /// Turns the stored header list into the connection's header list: each value has its
        /// variable references substituted, and names stay as stored. The connection's whole list
        /// is replaced, and any substitution error fails the component.
        /// </summary>
        private void DeserializeAndSetCustomHeaders(string serializedHeaders)
        {
            // This matches variable references of the form Namespace::Name, with an optional
            // ",word" suffix. Each matching reference within a header value is replaced by that
            // variable's value; any other text is sent literally.
            var regex = new Regex("([\\$a-zA-Z0-9_]+::[a-zA-Z0-9_]+)(,([a-zA-Z]+))?");
            // _headers keeps the raw, unresolved list, while the connection receives the resolved
            // copy built below.
            this._headers = ListToXmlSerializer.DeserializeListObject<Header>(serializedHeaders);
            var headers = new List<Header>();
            foreach (var tempHeader in this._headers)
{
                string headerValue;
                try
                {
                    // The full match, including any ",word" suffix, is passed to GetVariableValue,
                    // and the result is converted with ToString.
                    headerValue = regex.Replace(tempHeader.Value, m => this.GetVariableValue(m.Value).ToString());
                }
                catch (Exception ex)
                {
                    bool cancel;
                    this.ErrorSupport.FireErrorWithArgs(GeneralError, out cancel, ex.Message);
                    throw new PipelineComponentHResultException(GeneralError);
                }

                headers.Add(new Header(tempHeader.Name, headerValue));
            }

            this._connection.Headers = headers;
        }

        /// <summary>
        /// Applies one mapping step: builds a variable-name-to-token-path map from the step's
        /// mappings, unpacks the response with no root path, and writes every returned value to its
        /// variable. Duplicate variable names make ToDictionary throw. No mappings, or a null or
        /// empty result, leave variables untouched.
        /// </summary>
        private void GetAndProcessAuthResults(RestExecutionMappingStep mappingStep, Enums.RestApiReturnFormat resultsFormat, string results)
        {
            if (mappingStep.VariableMappings == null)
            {
                return;
            }

            var tokenPaths = mappingStep.VariableMappings
                                        .ToDictionary(v => v.VariableName, v => v.TokenPath);

            var unpackedData = this.GetUnpacker(resultsFormat, tokenPaths, string.Empty);

            var returnedValues = unpackedData.UnpackData(results);

            if (returnedValues == null)
            {
                return;
            }

            if (returnedValues.Count <= 0)
            {
                return;
            }

            // Results come as rows of name/value pairs; flattening them writes each pair in order,
            // so a variable that appears in several rows is set once per row, in row order.
            foreach (var kv in returnedValues.SelectMany(v => v))
            {
                this.SetVariable(kv.Key, kv.Value);
            }
        }
    }
}
