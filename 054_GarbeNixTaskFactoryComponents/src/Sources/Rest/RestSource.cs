/*
 * Implements an SSIS pipeline source that calls a REST endpoint and writes the parsed response
 * into output rows. At design time SetupComponent creates the custom properties, a runtime
 * connection slot and two outputs (data and HTTP error), and UpgradeComponent adds the same items
 * to older saved metadata. At run time AcquireConnections must run first to obtain the REST
 * connection. SetupForExecute then reads the custom properties into fields, resolves variable
 * references, maps columns to buffer indexes, builds the unpacker and runs variable mapping steps.
 * PrimeOutput finally hands those fields to RestApiToBuffer to fetch the data and fill the
 * buffers; the input overrides are empty because the component has no input.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlTypes;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using System.ComponentModel;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using System.Text.RegularExpressions;
using GarbeNix.TaskFactory.ConnectionManagers.Enums;
using Microsoft.SqlServer.Dts.Runtime;
using Newtonsoft.Json;
using GarbeNix.TaskFactory.ConnectionManagers.RestOAuth2ConnectionManager;

using System.Globalization;
using GarbeNix.TaskFactory.ConnectionManagers;
using GarbeNix.Common;


namespace GarbeNix.TaskFactory.Components.Sources.Rest
{
    #region Component



    /// <summary>
    /// A Rest Source component that can be used to call Rest API's.
    /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
    [DtsPipelineComponent(
            ComponentType = ComponentType.SourceAdapter,
            DisplayName = "TF Rest Source",
            IconResource = "GarbeNix.TaskFactory.Components.Resources.RestSource.ico",
            UITypeName = "GarbeNix.TaskFactory.Components.UI.Sources.Rest.RestSourceUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
            LocalizationType = typeof(RestSource),
            CurrentVersion = 8)]
    [ComVisible(false)]
    public class RestSource : ComponentBase
    {
        /// <summary>
        /// Endpoint URL with variable references replaced. It is read near the end of
        /// SetupForExecute, after the authentication mapping step has run.
        /// </summary>
        private string _endPoint = string.Empty;
        /// <summary>
        /// Root token path given to the unpacker as the starting point for the column token paths.
        /// </summary>
        private string _rootJsonPath = string.Empty;
        /// <summary>
        /// Raw authentication response copied from a RestConnection in AcquireConnections.
        /// ProcessAuthenticationResults does nothing while this is empty.
        /// </summary>
        private string _authenticationResults = string.Empty;
        /// <summary>
        /// These three cursor settings, plus _isUrlBasedCursor, are copied unchanged onto
        /// RestApiToBuffer in PrimeOutput; this class does not interpret them itself.
        /// </summary>
        private string _cursorTokenPath = string.Empty;
        private string _cursorQueryStringToken = string.Empty;
        private string _cursorDoneValue = string.Empty;
        /// <summary>
        /// Passed to RestApiToBuffer as ErrorResponsePath.
        /// </summary>
        private string _errorResponsePath = string.Empty;
        /// <summary>
        /// Header list as deserialised from the Headers property, before variable substitution. The
        /// connection receives substituted copies instead.
        /// </summary>
        private List<Header> _headers = new List<Header>();
        /// <summary>
        /// Set in AcquireConnections. SetupForExecute and PrimeOutput dereference it, so both need
        /// that call to have succeeded first.
        /// </summary>
        private IRestConnection _connection;
        /// <summary>
        /// Also read by Validate to check OAuth2 token expiry. It is null until AcquireConnections
        /// has run.
        /// </summary>
        private IDTSConnectionManager100 _connectionManager;
        /// <summary>
        /// Endpoint parameters whose non-empty values have had their variables resolved. It is an
        /// empty list when the property is empty, and PrimeOutput sends only entries with a
        /// non-empty value.
        /// </summary>
        private IList<EndpointParameterWithValue> _parameters;
        /// <summary>
        /// Maps each output column name to its Token Path, with variables resolved. Only columns
        /// that have a Token Path appear here.
        /// </summary>
        private Dictionary<string, string> _queries;
        /// <summary>
        /// Maps each output column name to its index in the runtime buffer, using the same keys as
        /// _queries.
        /// </summary>
        private Dictionary<string, int> _bufferIndexes;
        /// <summary>
        /// Parser chosen from the Results Format property and built from _queries and
        /// _rootJsonPath.
        /// </summary>
        private IUnpacker _unpacker;
        private RestApiToBuffer _restToBuffer;
        /// <summary>
        /// Deserialised from JSON in SetupForExecute. An empty property leaves it as it was,
        /// normally null, and authentication mapping is then skipped.
        /// </summary>
        private RestExecutionMappingStep _authenticationExecutionMappingStep;

        private readonly List<RestExecutionMappingStep> _preOutputExecutionMappingSteps;
        private bool _isUrlBasedCursor;
        private Enums.RestApiReturnFormat _restApiResultsFormat;

        /// <summary>
        /// Request settings read in SetupForExecute and passed to RestApiToBuffer.BuildBuffer in
        /// PrimeOutput.
        /// </summary>
        private WebRequestMethod _httpMethod;
        private string _postData;
        private string _contentType;
        private List<XmlNamespace> _namespaces;
        /// <summary>
        /// Pause in seconds between paging or cursor calls; the property's default is 0.
        /// </summary>
        private int _numberOfSecondsToWaitBetweenCalls;
        /// <summary>
        /// Copied onto RestApiToBuffer.NumberOfRetries; the property's default is 0.
        /// </summary>
        private int _numberOfRetries;

        #region component initialization

        /// <summary>
        /// Acquires the rest connection
        /// </summary>
        public override void AcquireConnections(object transaction)
        {
            // Cleared first so that a failure below leaves no connection from an earlier call.
            _connection = null;

            IDTSRuntimeConnection100 runtimeConnection;

            try
            {
                // The slot name must match the one SetupComponent creates. A missing slot throws
                // here, and that exception is turned into a component error.
                runtimeConnection = ComponentMetaData.RuntimeConnectionCollection["RestConnection"];
            }
            catch (Exception)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1071611878,
                    out cancel, "RestConnection");
                throw new PipelineComponentHResultException(-1071611878);
            }


            _connectionManager = runtimeConnection.ConnectionManager;

            // A slot that has no connection manager assigned fails here, before any cast is tried.
            if (_connectionManager == null)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1071611877, out cancel,
                    runtimeConnection.ConnectionManagerID);
                throw new PipelineComponentHResultException(-1071611877);
            }

            try
            {
                // The acquired object is cast to IRestConnection. Any other type throws
                // InvalidCastException, which the catch below reports like any other acquire
                // failure.
                _connection = (IRestConnection) _connectionManager.AcquireConnection(null);

                var restConnection = _connection as RestConnection;

                // Only the concrete RestConnection exposes the authentication response. Other
                // implementations leave _authenticationResults unchanged.
                if (restConnection != null)
                {
                    _authenticationResults = restConnection.AuthenticationResults;
                }
            }
            catch (Exception ex)
            {
                bool cancel;
                // The exception message is reported through the error event before the HRESULT
                // exception ends the call.
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, ex.Message);
                throw new PipelineComponentHResultException(-1071611876);
            }
        }

        /// <summary>
        /// Set the output column data type properties
        /// I created this override to resolve an issue with removeing and CBA (string)source to a decimal destination
        /// </summary>
        public override void SetOutputColumnDataTypeProperties(int iOutputId, int iOutputColumnId, DataType eDataType,
            int iLength, int iPrecision, int iScale, int iCodePage)
        {
            var output = ComponentMetaData.OutputCollection.GetObjectByID(iOutputId);

            if (output == null)
            {
                throw new COMException("Unable to find Output.");
            }

            var outputColumn = output.OutputColumnCollection.GetObjectByID(iOutputColumnId);

            if (outputColumn == null)
            {
                throw new COMException("Unable to find Output Column.");
            }

            // The current type settings are saved so they can be put back if the new combination
            // is rejected.
            DataType currentDataType = outputColumn.DataType;
            int currentLength = outputColumn.Length;
            int currentPrecision = outputColumn.Precision;
            int currentscale = outputColumn.Scale;
            int currentCodePage = outputColumn.CodePage;

            try
            {
                outputColumn.SetDataTypeProperties(eDataType, iLength, iPrecision, iScale, iCodePage);
            }
            catch (COMException exception)
            {
                bool cancel;
                ErrorSupport.FireError(exception.ErrorCode, out cancel);
                // Puts back the saved settings so the column keeps its earlier type, then rethrows
                // the original exception.
                outputColumn.SetDataTypeProperties(currentDataType, currentLength, currentPrecision, currentscale,
                    currentCodePage);
                throw;
            }
        }

        /// <summary>
        /// Maps each data-output column that has a Token Path to both that path and its buffer
        /// position. It uses BufferManager and the output's runtime buffer, so it is called from
        /// SetupForExecute. Column names are the keys, so Dictionary.Add throws if two mapped
        /// columns share a name.
        /// </summary>
        private void BuildQueriesAndBufferIndexes()
        {
            _queries = new Dictionary<string, string>();
            _bufferIndexes = new Dictionary<string, int>();

            // Only the data output at index 0 is mapped here.
            IDTSOutput100 output = ComponentMetaData.OutputCollection[0];

            foreach (IDTSOutputColumn100 outputColumn in output.OutputColumnCollection)
            {
                IDTSCustomProperty100 tokenPath =
                    MetadataHelpers.GetCustomPropertyInCollection(outputColumn.CustomPropertyCollection, "Token Path");

                // Columns with no Token Path value get no entry in either map.
                if (MetadataHelpers.DoesPropertyHaveValue(tokenPath))
                {
                    _queries.Add(outputColumn.Name, ReplaceVariableValue(tokenPath.Value.ToString(),false));
                    _bufferIndexes.Add(outputColumn.Name,
                        BufferManager.FindColumnByLineageID(output.Buffer, outputColumn.LineageID));
                }
            }
        }

        /// <summary>
        /// Sets up the component for execution
        /// </summary>
        protected override void SetupForExecute()
        {
            _rootJsonPath =
                MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                    "Root Token Path", string.Empty);

            var endPointParametersString =
                    MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                        "End Point Parameters", string.Empty);

            // The parameter list is stored as XML. Each non-empty value has its variable
            // references replaced once here, before the mapping steps below run, so values those
            // steps set are not seen in parameters.
            if (!string.IsNullOrEmpty(endPointParametersString))
            {
                _parameters = ListToXmlSerializer.DeserializeListObject<EndpointParameterWithValue>(endPointParametersString);
                // The ?. operator covers a null Value, so parameters without a value are left
                // untouched.
                foreach (var p in _parameters.Where(x=>!string.IsNullOrEmpty(x.Value?.ToString())))
                {
                    p.Value = ReplaceVariableValue(p.Value.ToString(),false);
                }
                
            }
            else
            {
                _parameters = new List<EndpointParameterWithValue>();
            }

            var authenticationStepAsString =
                MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                    "Authentication Results Mapping Step", string.Empty);

            if (!string.IsNullOrEmpty(authenticationStepAsString))
            {
                _authenticationExecutionMappingStep =
                    JsonConvert.DeserializeObject<RestExecutionMappingStep>(authenticationStepAsString);
            }
            
            _cursorTokenPath =
                MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                    "Result Set Cursor Token Path", string.Empty);

            _cursorQueryStringToken =
                MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                    "Cursor Query String Parameter", string.Empty);

            _cursorDoneValue =
                MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                    "Result Set Cursor Finished Value", string.Empty);

            // The enum is stored as an int, and Json is the default passed to the helper.
            _restApiResultsFormat =
                (Enums.RestApiReturnFormat)
                    MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                        "Results Format", (int)Enums.RestApiReturnFormat.Json);

            _httpMethod =
                (WebRequestMethod)
                    MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                        "Http Method", (int)WebRequestMethod.GET);

            // Post data gets the same variable substitution as the endpoint, but it happens before
            // the authentication and pre-output mapping steps run.
            _postData = ReplaceVariableValue(
                MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                    "Post Data", string.Empty),false);

            _contentType =
                MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                    "Content Type", string.Empty);

            _isUrlBasedCursor =
                MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                    "Is Cursor Url Based", false);

            var connectionHeaders =
                MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                    "Headers", string.Empty);

            // Needs _connection from AcquireConnections. The property's description states that 0
            // means no timeout.
            _connection.ExecutionTimeout =
                MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                    "Execution Timeout", 0);

            // Headers are replaced only when the property is non-empty; otherwise the connection
            // keeps the headers it already has.
            if (!string.IsNullOrEmpty(connectionHeaders))
            {
                SetConnectionHeaders(connectionHeaders);
            }



            var namespaces =
                MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                    "Xml Namespaces", string.Empty);

            // Must be read before GetUnpacker runs, because XmlUnpacker receives _namespaces when
            // it is constructed.
            if (!string.IsNullOrEmpty(namespaces))
            {
                _namespaces = ListToXmlSerializer.DeserializeListObject<XmlNamespace>(namespaces);
            }

            // Fills _queries and _bufferIndexes before the unpacker is built from _queries.
            BuildQueriesAndBufferIndexes();

            // This is null for any format other than Xml, Json or String.
            _unpacker = GetUnpacker(_restApiResultsFormat, _queries, _rootJsonPath);

            // Runs before the End Point property is read below. This lets variables set from the
            // authentication response be used in the endpoint URL.
            ProcessAuthenticationResults();

            // Runs any pre-output mapping steps, each of which may also set variables before the
            // endpoint is resolved.
            ProcessOutputExecutionSteps();

            _endPoint =
                ReplaceVariableValue(
                    MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                        "End Point", string.Empty),false);

            _numberOfSecondsToWaitBetweenCalls =
                MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                    "Round Trip Pause In Seconds", 0);

            _numberOfRetries =
                MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                    "Number Of Retries", 0);

            _errorResponsePath =
                (string)
                    MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                        "Error Response Path", string.Empty);
        }

        /// <summary>
        /// Deserialises the header list and gives the connection a copy with variable references
        /// replaced. For example, the header value "Bearer User::Token", with User::Token holding
        /// abc, becomes "Bearer abc".
        /// </summary>
        private void SetConnectionHeaders(string headers)
        {
            // This pattern matches a variable reference such as "User::Token" or "$Package::Id",
            // optionally followed by a comma and a word. Each matching reference within a header
            // value is replaced by that variable's value; any other text is sent literally.
            var variableRegex = new Regex(@"([\$a-zA-Z0-9_]+::[a-zA-Z0-9_]+)(,([a-zA-Z]+))?");

            _headers = ListToXmlSerializer.DeserializeListObject<Header>(headers);

            var headersWithValuesSubstituted = new List<Header>();

            foreach (var header in _headers)
            {
                string val;

                try
                {
                    // If the variable lookup fails, an error is raised and the component fails,
                    // instead of sending requests without that header.
                    val = variableRegex.Replace(header.Value, m => GetVariableValue(m.Value).ToString());
                }
                catch (Exception ex)
                {
                    bool cancel;
                    ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, ex.Message);
                    throw new PipelineComponentHResultException(-1073548540);
                }

                // Header names are kept as they are; only the values are substituted.
                headersWithValuesSubstituted.Add(new Header(header.Name, val));
            }

            // Replaces the connection's whole header list with the substituted copies.
            _connection.Headers = headersWithValuesSubstituted;
        }


        /// <summary>
        /// Picks the parser for a response format. Both the column mapping and the variable mapping
        /// use it, each with its own query map and root path. StringUnpacker takes the root path
        /// and queries in the opposite order to the other two.
        /// </summary>
        private IUnpacker GetUnpacker(Enums.RestApiReturnFormat packedDataFormat,
            Dictionary<string, string> queries, string rootPath)
        {
            switch (packedDataFormat)
            {
                case Enums.RestApiReturnFormat.Xml:
                    return new XmlUnpacker(queries, rootPath, _namespaces);
                case Enums.RestApiReturnFormat.Json:
                    return new JsonUnpacker(queries, rootPath);
                case Enums.RestApiReturnFormat.String:
                    return new StringUnpacker(rootPath, queries);
                // Any other format value yields null.
                default:
                    return null;
            }
        }

        /// <summary>
        /// Runs each pre-output step in list order. Each step calls its own endpoint and sets
        /// variables from the result. The method returns at once when the list is null.
        /// </summary>
        private void ProcessOutputExecutionSteps()
        {
            if (_preOutputExecutionMappingSteps == null)
            {
                return;
            }

            foreach (var mappingStep in _preOutputExecutionMappingSteps)
            {
                SetVariablesToRestResults(mappingStep);
            }
        }

        /// <summary>
        /// Parses the stored authentication response in the connection's ApiReturnFormat, not the
        /// component's Results Format, and copies the mapped values into variables. It is skipped
        /// when there is no mapping step or no response.
        /// </summary>
        private void ProcessAuthenticationResults()
        {
            if (_authenticationExecutionMappingStep == null || string.IsNullOrEmpty(_authenticationResults))
            {
                return;
            }
            SetVariablesToRestResults(_authenticationExecutionMappingStep, _connection.ApiReturnFormat,
                _authenticationResults);
        }

        /// <summary>
        /// Turns each variable mapping into a query keyed by the variable name, unpacks the
        /// response with an empty root path, and assigns each unpacked value to the variable of
        /// that name. When the response yields several rows, they are applied in order, so the
        /// values from the last row remain.
        /// </summary>
        private void SetVariablesToRestResults(RestExecutionMappingStep mappingStep, Enums.RestApiReturnFormat format, string results)
        {
            if (mappingStep.VariableMappings == null)
            {
                return;
            }

            // ToDictionary throws ArgumentException if two mappings name the same variable.
            var varMappingToJsonPath = mappingStep.VariableMappings.ToDictionary(x => x.VariableName,
                y => y.TokenPath);

            var unpacker = GetUnpacker(format, varMappingToJsonPath, string.Empty);

            var unpackedStepResults = unpacker.UnpackData(results);

            // A null or empty result sets no variables and leaves their existing values in place.
            if (unpackedStepResults != null && unpackedStepResults.Count > 0)
            {
                foreach (var result in unpackedStepResults)
                {
                    foreach (var r in result)
                    {
                        SetVariable(r.Key, r.Value);
                    }
                }
            }
        }

        /// <summary>
        /// Calls the step's own URL, after variable substitution, with no parameters. The reply is
        /// parsed in the component's Results Format rather than the connection's format.
        /// </summary>
        private void SetVariablesToRestResults(RestExecutionMappingStep mappingStep)
        {
            var mappingStepResults = _connection.GetStringFromEndPoint(ReplaceVariableValue(mappingStep.RestEndpointUrl,false),
                new List<EndpointParameterWithValue>());

            SetVariablesToRestResults(mappingStep,_restApiResultsFormat,mappingStepResults);
        }

        /// <summary>
        /// Validates that there are no inputs and exactly two outputs
        /// </summary>
        public override DTSValidationStatus Validate()
        {
            // The licence check runs before any metadata check.
            Licensing.CheckLicense("IsRestSourceEnabled");

            var validationStatus = base.Validate();

            // A corrupt result from the base class is returned at once. Other base results are
            // carried through and returned unless a later check fails.
            if (validationStatus == DTSValidationStatus.VS_ISCORRUPT)
            {
                return validationStatus;
            }

            // These layout checks match what SetupComponent builds: no input, and exactly the data
            // output and the HTTP error output.
            if (ComponentMetaData.InputCollection.Count > 0)
            {
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            if (ComponentMetaData.OutputCollection.Count != 2)
            {
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            // Only the data output must have columns; the error output's fixed columns are not
            // checked here.
            if (ComponentMetaData.OutputCollection[0].OutputColumnCollection.Count == 0)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "No output columns have been defined.");
                return DTSValidationStatus.VS_ISBROKEN;
            }

            // SetupComponent turns dispositions on, so metadata without them is treated as
            // corrupt.
            if (ComponentMetaData.UsesDispositions == false)
            {
                bool cancel;
                ErrorSupport.FireError(-1073450961, out cancel);
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            // The raw property text is checked here, before any variable substitution.
            if (
                string.IsNullOrEmpty(GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                    "End Point", string.Empty)))
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "End Point property has not been defined.");
                return DTSValidationStatus.VS_ISBROKEN;
            }

            // _connectionManager is set only by AcquireConnections. Validation ends here while it
            // is null, when it is not an OAuth2 manager, or when it has no expiration date.
            var restOAuth2ConnectionManager = _connectionManager as RestOAuth2ConnectionManager;

            if (string.IsNullOrEmpty(restOAuth2ConnectionManager?.AccessTokenExpirationDate))
            {
                return validationStatus;
            }

            // The date is parsed with the invariant culture, so the stored value must be in a
            // format that culture accepts.
            var expirationDate =
                Convert.ToDateTime(restOAuth2ConnectionManager.AccessTokenExpirationDate,
                    CultureInfo.InvariantCulture);

            // Warning window example: an expiry 10 days from now falls inside the 14-day threshold
            // and gives the renewal warning. One 20 days out gives no warning, and a past date
            // gives the "has passed" warning instead.
            var dateAlertThreshold = DateTime.Now.AddDays(14);

            if (expirationDate < DateTime.Now)
            {
                ComponentMetaData.FireWarning(0, ComponentMetaData.Name,
                    String.Format(CultureInfo.InvariantCulture,
                        "The access token expiration date of {0} has passed. You may receive errors from the web service.",
                        restOAuth2ConnectionManager.AccessTokenExpirationDate), string.Empty, 0);
            }
            else if (expirationDate < dateAlertThreshold)
            {
                ComponentMetaData.FireWarning(0, ComponentMetaData.Name,
                    string.Format(CultureInfo.InvariantCulture,
                        "The access token expiration date is coming up on {0}. You should create a new access token.",
                            restOAuth2ConnectionManager.AccessTokenExpirationDate), string.Empty, 0);
            }

            // The warnings never change the status that is returned.
            return validationStatus;
        }


        /// <summary>
        /// Gets the initial name when the component is dragged into the canvas.
        /// </summary>
        protected override string InitialName
        {
            get { return "TF Rest Source"; }
        }

        /// <summary>
        /// Gets the initial description when the component is dragged into the canvas.
        /// </summary>
        protected override string InitialDescription
        {
            get { return "Used to retrieve data from Rest API's"; }
        }



        /// <summary>
        /// Adds a column to the output.
        /// </summary>
        public override IDTSOutputColumn100 InsertOutputColumnAt(int outputId,
            int outputColumnIndex, string name, string description)
        {
            // The requested output, index, name and description are not used. The column is always
            // created in output 0, named NewColumn, as a 50-character Unicode string.
            var column = ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();
            column.Name = "NewColumn";
            column.SetDataTypeProperties(DataType.DT_WSTR, 50, 0, 0, 0);
            // Every data column carries a Token Path property. While it is left empty,
            // BuildQueriesAndBufferIndexes ignores the column.
            IDTSCustomProperty100 tokenPath = column.CustomPropertyCollection.New();
            tokenPath.Name = "Token Path";
            tokenPath.Value = string.Empty;

            return column;
        }


        /// <summary>
        /// Sets up the component
        /// </summary>
        protected override void SetupComponent()
        {
            // Validate reports the component as corrupt when dispositions are off.
            ComponentMetaData.UsesDispositions = true;
            ComponentMetaData.Description = "Retrieve data from Rest API's";
            ComponentMetaData.ContactInfo =
                "TF Rest Source;GarbeNix, Inc; Task Factory (c) 2009 - 2016 GarbeNix, Inc; http://www.vendor.example;support@vendor.example";


            // This slot name must match the lookup done in AcquireConnections.
            IDTSRuntimeConnection100 connection = ComponentMetaData.RuntimeConnectionCollection.New();
            connection.Name = "RestConnection";
            connection.Description = "Task Factory Rest Connection";



            // Properties added after the first version are also created in UpgradeComponent, so
            // the two lists must stay in step.
            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                "End Point", "The end point used to retrieve data from the Rest API", string.Empty, string.Empty, true);
            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                "Root Token Path", "The root json path used as a starting point when outputting data", string.Empty, string.Empty, true);
            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                "Authentication Results Mapping Step", "The variable mapping step to execute after a successful authentication", string.Empty,
                string.Empty, true);

            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                "Show Advanced Settings In UI", "Sets whether to show the advanced settings in the UI or not", false, string.Empty,
                true);

            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                "Results Format", "The format (json or xml) in which the results from the rest call are returned.",
                Enums.RestApiReturnFormat.Json, string.Empty, true);

            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                "Result Set Cursor Token Path",
                "The path to the token in the result set that defines the result set cursor value.", string.Empty,
                string.Empty, true);

            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                "Cursor Query String Parameter",
                "The query string parameter used to defined the cursor value of a result set.", string.Empty,
                string.Empty, true);

            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                "Result Set Cursor Finished Value",
                "The value returned in the result set that defines the result set cursor is finished.", string.Empty,
                string.Empty, true);

            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                "Http Method", "The http method to use when calling the rest endpoint.", WebRequestMethod.GET,
                typeof(WebRequestMethod).AssemblyQualifiedName, true);

            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                "Post Data", "The post data to be used when calling the rest endpoint.", string.Empty,
                string.Empty, true);

            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                "Content Type", "The content type of the post data.", "application/json",
                string.Empty, true);

            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                "Is Cursor Url Based", "Is the cursor token being used a URL?", false,
                string.Empty, true);


            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                "Headers", "Headers to add to the rest api call", string.Empty,
                string.Empty, true);

            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                "Execution Timeout", "The number of seconds to wait before terminating execution of a rest api call. 0 = no timeout.", 0,
                string.Empty, true);

            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                "Xml Namespaces", "Xml Namespaces to use to parse column values", string.Empty,
                string.Empty, true);

            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                "Round Trip Pause In Seconds", "The number of seconds to wait between subsequent calls when using paging / cursor", 0,
                string.Empty, true);

            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                "Error Response Path", "Use this to define a path in the scenario where your endpoint sends back a valid response, but sends an error message instead of the proper response", string.Empty,
                string.Empty, true);

            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                "Number Of Retries", "The number of retries before failing the component.", 0,
                string.Empty, true);




            // Output order matters. Index 0 is the data output read by
            // BuildQueriesAndBufferIndexes, and index 1 is the error output that PrimeOutput wraps
            // when two buffers arrive.
            ComponentMetaData.OutputCollection.New();
            ComponentMetaData.OutputCollection[0].Name = "Rest Source Output";
            ComponentMetaData.ValidateExternalMetadata = false;

            ComponentMetaData.OutputCollection.New();
            ComponentMetaData.OutputCollection[1].Name = "Http Error Output";
            ComponentMetaData.ValidateExternalMetadata = false;

            // These three error columns match the ones created by the version 6 upgrade block.
            var errorDescriptionColumn =  ComponentMetaData.OutputCollection[1].OutputColumnCollection.New();
            errorDescriptionColumn.Name = "ErrorDescription";
            errorDescriptionColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);

            var errorResponseCode = ComponentMetaData.OutputCollection[1].OutputColumnCollection.New();
            errorResponseCode.Name = "Http Error Code";
            errorResponseCode.SetDataTypeProperties(DataType.DT_I4, 0, 0, 0, 0);

            var errorResponseColumn = ComponentMetaData.OutputCollection[1].OutputColumnCollection.New();
            errorResponseColumn.Name = "Error Response";
            errorResponseColumn.SetDataTypeProperties(DataType.DT_NTEXT,0,0,0,0);
        }


        #endregion


        #region input methods

        /// <summary>
        /// Does nothing for a input column as we do not use an input
        /// </summary>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
        }

        /// <summary>
        /// Does nothing as we do not use an input
        /// </summary>
        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
        }

        /// <summary>
        /// Does nothing for buffer as we do not use an input
        /// </summary>
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
        }

        /// <summary>
        /// Does nothing as we do not use an input
        /// </summary>
        protected override void FinalizeInput(int inputId)
        {
        }

        #endregion


        #region component upgrades

        /// <summary>
        /// Brings saved metadata up to the attribute's CurrentVersion by applying each later step
        /// in turn. The blocks are cumulative: metadata at version 5 gets the error output (below
        /// 6), Error Response Path (below 7) and Number Of Retries (below 8), and is then stamped
        /// with 8.
        /// </summary>
        protected override void UpgradeComponent(int version)
        {
            var currentComponentVersion =
                ((DtsPipelineComponentAttribute) Attribute.GetCustomAttribute(GetType(),
                    typeof(DtsPipelineComponentAttribute), false)).CurrentVersion;
            var componentMetaDataVersion = ComponentMetaData.Version;

            // The saved ComponentMetaData.Version decides which blocks run; equal versions mean
            // there is nothing to do.
            if (currentComponentVersion != componentMetaDataVersion)
            {
                if (componentMetaDataVersion < 1)
                {
                    MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                        "Http Method", "The http method to use when calling the rest endpoint.", WebRequestMethod.GET,
                        typeof(WebRequestMethod).AssemblyQualifiedName, true);

                    MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                        "Post Data", "The post data to be used when calling the rest endpoint.", string.Empty,
                        string.Empty, true);

                    MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                        "Content Type", "The content type of the post data.", "application/json",
                        string.Empty, true);

                    MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                        "Is Cursor Url Based", "Is the cursor token being used a URL?", false,
                        string.Empty, true);
                }

                if (componentMetaDataVersion < 2)
                {
                    MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                        "Headers", "Headers to add to the rest api call", string.Empty,
                        string.Empty, true);
                }

                if (componentMetaDataVersion < 3)
                {
                    MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                        "Execution Timeout", "The number of seconds to wait before terminating execution of a rest api call. 0 = no timeout.", 0,
                        string.Empty, true);
                }

                if (componentMetaDataVersion < 4)
                {
                    MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                        "Xml Namespaces", "Xml Namespaces to use to parse column values", string.Empty,
                        string.Empty, true);
                }

                if (componentMetaDataVersion < 5)
                {
                    MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                        "Round Trip Pause In Seconds", "The number of seconds to wait between subsequent calls when using paging / cursor", 0,
                        string.Empty, true);
                }

                // Adds the second output. Validate requires exactly two outputs, so older metadata
                // needs this block to pass validation.
                if (componentMetaDataVersion < 6)
                {
                    ComponentMetaData.OutputCollection.New();
                    ComponentMetaData.OutputCollection[1].Name = "Http Error Output";
                    ComponentMetaData.ValidateExternalMetadata = false;

                    var errorDescriptionColumn = ComponentMetaData.OutputCollection[1].OutputColumnCollection.New();
                    errorDescriptionColumn.Name = "ErrorDescription";
                    errorDescriptionColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);

                    var errorResponseCode = ComponentMetaData.OutputCollection[1].OutputColumnCollection.New();
                    errorResponseCode.Name = "Http Error Code";
                    errorResponseCode.SetDataTypeProperties(DataType.DT_I4, 0, 0, 0, 0);

                    var errorResponseColumn = ComponentMetaData.OutputCollection[1].OutputColumnCollection.New();
                    errorResponseColumn.Name = "Error Response";
                    errorResponseColumn.SetDataTypeProperties(DataType.DT_NTEXT, 0, 0, 0, 0);
                }

                if (componentMetaDataVersion < 7)
                {
                    MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                        "Error Response Path", "Use this to define a path in the scenario where your endpoint sends back a valid response, but sends an error message instead of the proper response", string.Empty,
                        string.Empty, true);
                }

                if (componentMetaDataVersion < 8)
                {
                    MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                        "Number Of Retries", "The number of retries before failing the component.", 0,
                        string.Empty, true);
                }

                // The version is stamped last, so each block runs only once for a given piece of
                // metadata.
                ComponentMetaData.Version = currentComponentVersion;
            }
        }
        #endregion

        #region data processing framework

        /// <summary>
        /// When data is added to a buffer then this is called as we have no inputs
        /// but we do need to dump the results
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

            // With no buffers there is nothing to fill, and the method returns without making any
            // REST call.
            if (buffers.Length < 1)
            {
                return;
            }

            PipelineBuffer outputBuffer = buffers[0];

            // A null data buffer also ends the call before any request is made.
            if (outputBuffer == null)
            {
                return;
            }

            IPipelineBufferWrapper httpErrorBuffer = null;

            // The error buffer is wired only when two buffers are passed; otherwise
            // HttpStatusErrorOutputBuffer stays null.
            if (buffers.Length == 2)
            {
                httpErrorBuffer = new PipelineBufferWrapper(buffers[1]);
            }

            // A new RestApiToBuffer is built for each call, carrying the connection, unpacker,
            // buffer indexes and the settings prepared in SetupForExecute.
            _restToBuffer = new RestApiToBuffer(_connection, new PipelineBufferWrapper(outputBuffer), _unpacker,
                _bufferIndexes)
            {
                ApiCursorDoneValue = _cursorDoneValue,
                ApiCursorQueryStringToken = _cursorQueryStringToken,
                ApiCursorTokenPath = _cursorTokenPath,
                ApiIsUrlBasedCursor = _isUrlBasedCursor,
                HttpStatusErrorOutputBuffer = httpErrorBuffer,
                ErrorResponsePath = _errorResponsePath,
                NumberOfRetries = _numberOfRetries
            };

            // In debug mode, each message from RestApiToBuffer is raised as an information event
            // under the component's name.
            if (DebugMode)
            {
                _restToBuffer.DebugInfo += message =>
                {
                    FireInformation(0, ComponentMetaData.Name, message);

                };
            }

            try
            {
                // Parameters are filtered again so that those whose value is null or empty are not
                // sent.
                _restToBuffer.BuildBuffer(_endPoint,
                    _parameters.Where(x => !string.IsNullOrEmpty(x.Value?.ToString())).ToList(),
                    _httpMethod, _postData, _contentType, _numberOfSecondsToWaitBetweenCalls);
            }
            catch (Exception ex)
            {
                bool cancel;
                
                // The first error names the last URL the connection called, together with the
                // exception message. The second error identifies the component, and the HRESULT
                // exception then fails it.
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel,
                    String.Format(CultureInfo.InvariantCulture,"An error occurred processing calling url {0}. Error was {1}", _connection.LastUrl,ex.Message));


                ErrorSupport.FireErrorWithArgs(-1071607563, out cancel,
                    ComponentMetaData.IdentificationString);

                throw new PipelineComponentHResultException(-1071607563);
            }
        }

        #endregion
    }

    #endregion
}
