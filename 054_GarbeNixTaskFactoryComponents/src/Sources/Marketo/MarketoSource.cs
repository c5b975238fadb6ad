/*
 * Implements a pipeline source adapter that pulls JSON from Marketo's REST API through a REST
 * connection manager and writes it to its one output. At design time, SetupComponent creates the
 * connection slot, custom properties and output, InsertOutputColumnAt adds columns carrying a
 * Token Path, and Validate checks that shape. At run time, AcquireConnections fetches the
 * connection and SetupForExecute resolves the properties and builds the column-to-path and
 * column-to-buffer-index maps. PrimeOutput depends on the fields those two methods set; it can
 * first fetch a starting paging token and then hands the paged calls to RestApiToBuffer.
 */
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.Components;
using GarbeNix.TaskFactory.ConnectionManagers.Enums;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using GarbeNix.TaskFactory.Components.Sources.Rest;
using GarbeNix.TaskFactory.Components.Sources.Marketo;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;

namespace GarbeNix.TaskFactory.Components.Sources.Marketo
{
    [
        EditorBrowsable(EditorBrowsableState.Never),
        DtsPipelineComponent(
            DisplayName = "TF Marketo Source",
            ComponentType = ComponentType.SourceAdapter,
            CurrentVersion = 1,            
            UITypeName = "GarbeNix.TaskFactory.Components.UI.Sources.Marketo.MarketoSourceUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
            LocalizationType = typeof(MarketoSource),
            IconResource = "GarbeNix.TaskFactory.Components.Resources.MarketoSource.ico")
    ]

    [ComVisible(false)]
    public class MarketoSource : ComponentBase
    {
        /// <summary>
        /// Set by AcquireConnections and used by PrimeOutput for both the paging-token call and the
        /// data calls.
        /// </summary>
        private IRestConnection _connection;
        private string _endPoint = string.Empty;
        private string _rootJsonPath = string.Empty;
        /// <summary>
        /// Formatted paging date; when it is non-empty, PrimeOutput first calls
        /// _pagingTokenEndpoint to obtain a starting nextPageToken.
        /// </summary>
        private string _pagingTokenValue = string.Empty;
        private string _pagingTokenEndpoint = string.Empty;
        private IList<EndpointParameterWithValue> _parameters;
        /// <summary>
        /// Both maps are keyed by output column name: _queries holds the column's Token Path after
        /// variable substitution and _bufferIndexes holds its index in the runtime buffer. Only
        /// columns with a Token Path appear in either.
        /// </summary>
        private Dictionary<string, string> _queries;
        private Dictionary<string, int> _bufferIndexes;
        private IUnpacker _unpacker;
        private RestApiToBuffer _restToBuffer;
        private int _numberOfSecondsToWaitBetweenCalls;

        public override void AcquireConnections(object transaction)
        {
            // Cleared first so that a failed lookup leaves no connection from an earlier
            // acquisition.
            _connection = null;
            IDTSRuntimeConnection100 item;
            IDTSConnectionManager100 managerInformation;
            try
            {
                // The name must match the runtime connection created in SetupComponent; a missing
                // entry is reported as an error event and then thrown as an HRESULT exception.
                item = base.ComponentMetaData.RuntimeConnectionCollection["MarketoConnection"];
            }
            catch (Exception)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1071611878, out cancel, new object[] { "MarketoConnection" });
                throw new PipelineComponentHResultException(-1071611878);
            }
            managerInformation = item.ConnectionManager;
            if (managerInformation == null)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1071611877, out cancel, new object[] { item.ConnectionManagerID });
                throw new PipelineComponentHResultException(-1071611877);
            }
            try
            {
                // Any failure from the connection manager is reported with its message and
                // rethrown, so execution does not continue without a connection.
                _connection = (IRestConnection)managerInformation.AcquireConnection(null);
            }
            catch (Exception ex)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { ex.Message });
                throw new PipelineComponentHResultException(-1071611876);
            }
        }

        public override void SetOutputColumnDataTypeProperties(
            int iOutputId,
            int iOutputColumnId,
            DataType eDataType,
            int iLength,
            int iPrecision,
            int iScale,
            int iCodePage)
        {
            var output = ComponentMetaData.OutputCollection.GetObjectByID(iOutputId);
            if (output == null) throw new COMException("Unable to find Output.");

            var outputColumn = output.OutputColumnCollection.GetObjectByID(iOutputColumnId);
            if (outputColumn == null) throw new COMException("Unable to find Output Column.");

            // The current settings are kept so they can be put back if the new ones are rejected.
            var oldDataType = outputColumn.DataType;
            var oldLength = outputColumn.Length;
            var oldPrecision = outputColumn.Precision;
            var oldScale = outputColumn.Scale;
            var oldCodePage = outputColumn.CodePage;

            try
            {
                outputColumn.SetDataTypeProperties(
                    eDataType,
                    iLength,
                    iPrecision,
                    iScale,
                    iCodePage);
            }
            catch (COMException ce)
            {
                bool cancel;
                ErrorSupport.FireError(ce.ErrorCode, out cancel);

                outputColumn.SetDataTypeProperties(
                    oldDataType,
                    oldLength,
                    oldPrecision,
                    oldScale,
                    oldCodePage);

                // The column is restored before rethrowing, so the caller still sees the failure
                // but the metadata is left as it was.
                throw;
            }
        }

        private void BuildQueriesAndBufferIndexes()
        {
            _queries = new Dictionary<string, string>();
            _bufferIndexes = new Dictionary<string, int>();
            // Only the first output is read, matching Validate's rule of exactly one output.
            var output = ComponentMetaData.OutputCollection[0];
            foreach (IDTSOutputColumn100 column in output.OutputColumnCollection)
            {
                var tokenPath = MetadataHelpers.GetCustomPropertyInCollection(column.CustomPropertyCollection, "Token Path");
                // Columns without a Token Path value are skipped and so are left out of both maps.
                if (!MetadataHelpers.DoesPropertyHaveValue(tokenPath)) continue;
                _queries.Add(column.Name, ReplaceVariableValue(tokenPath.Value.ToString(), false));
                // The buffer index is looked up by the column's lineage ID in the output's buffer;
                // Dictionary.Add throws if two columns share a name.
                _bufferIndexes.Add(column.Name, BufferManager.FindColumnByLineageID(output.Buffer, column.LineageID));
            }
        }

        protected override void SetupForExecute()
        {
            // The End Point is variable-substituted, while the Root Token Path is used as stored.
            _endPoint = ReplaceVariableValue(MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "End Point", string.Empty), false);
            _rootJsonPath = MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Root Token Path", string.Empty);
            string pagingTokenVaarible = MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Paging Token Variable", string.Empty);
            // A non-empty Paging Token Variable turns on the extra token call in PrimeOutput,
            // where the formatted date is sent as the sinceDatetime parameter.
            if (!string.IsNullOrEmpty(pagingTokenVaarible))
            {
                // Convert.ToDateTime throws when the variable does not hold a date. The value is
                // converted to UTC before the literal "Z" is written.
                _pagingTokenValue = Convert.ToDateTime(GetVariableValue(pagingTokenVaarible)).ToUniversalTime().ToString("yyyy-MM-ddTHH:mm:ssZ");
                _pagingTokenEndpoint = MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Paging Token Endpoint", string.Empty);
            }

            var parameters = MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "End Point Parameters", string.Empty);
            if (!string.IsNullOrEmpty(parameters))
            {
                // Parameters are stored as a serialized list. Only entries with a non-empty value
                // get variable substitution; the rest keep their empty value and are filtered out
                // in PrimeOutput.
                _parameters = ListToXmlSerializer.DeserializeListObject<EndpointParameterWithValue>(parameters);
                foreach (var item in _parameters.Where(x => !string.IsNullOrEmpty(x.Value?.ToString())))
                {
                    item.Value = ReplaceVariableValue(item.Value.ToString(), false);
                }
            }
            else
            {
                // An empty list rather than null, since PrimeOutput both adds to and filters this
                // list.
                _parameters = new List<EndpointParameterWithValue>();
            }

            // Defaults to 0 when the property has no value, and is passed to RestApiToBuffer as
            // the wait between paged calls.
            _numberOfSecondsToWaitBetweenCalls = MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Round Trip Pause In Seconds", 0);

            BuildQueriesAndBufferIndexes();
            // The unpacker is built after the query map because it receives that map along with
            // the root path.
            _unpacker = new JsonUnpacker(_queries, _rootJsonPath);
        }

        public override DTSValidationStatus Validate()
        {
            // The license check runs before any metadata checks.
            Licensing.CheckLicense("IsMarketoSourceEnabled");
            var status = base.Validate();
            // The checks return at the first failure, in this order: broken base status, any
            // input, not exactly one output, no columns, dispositions off, empty End Point, then a
            // missing Paging Token Endpoint. The last four fire an error event first.
            if (status == DTSValidationStatus.VS_ISBROKEN)
                return status;
            if (ComponentMetaData.InputCollection.Count != 0)
                return DTSValidationStatus.VS_ISBROKEN;
            if (ComponentMetaData.OutputCollection.Count != 1)
                return DTSValidationStatus.VS_ISBROKEN;
            if (ComponentMetaData.OutputCollection[0].OutputColumnCollection.Count == 0)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { "No output columns have been defined." });
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }
            if (!ComponentMetaData.UsesDispositions)
            {
                bool cancel;
                ErrorSupport.FireError(-1073450961, out cancel);
                return DTSValidationStatus.VS_ISBROKEN;
            }
            // Only the stored value is tested for emptiness; variable substitution happens later
            // in SetupForExecute.
            if (GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "End Point", string.Empty) == string.Empty)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { "End Point property has not been defined." });
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }
            var pagingTokenVaarible = MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Paging Token Variable", string.Empty);
            if (!string.IsNullOrEmpty(pagingTokenVaarible))
            {
                // Here the date is formatted without the UTC conversion that SetupForExecute
                // applies when it overwrites this field. A variable that does not hold a date
                // makes Validate throw instead of returning a status.
                _pagingTokenValue = Convert.ToDateTime(GetVariableValue(pagingTokenVaarible)).ToString("yyyy-MM-ddTHH:mm:ssZ");
                // With a paging variable set, a missing Paging Token Endpoint is reported, because
                // PrimeOutput would call that endpoint.
                if (MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Paging Token Endpoint", string.Empty) == string.Empty)
                {
                    bool cancel;
                    ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { "The endpoint requires a paging token call before executing and the Paging Token Endpoint is empty." });
                    return DTSValidationStatus.VS_NEEDSNEWMETADATA;
                }
            }


            return status;
        }

        /// <summary>
        /// Default name and description given to a new instance.
        /// </summary>
        protected override string InitialName
        {
            get
            {
                return "TF Marketo Source";
            }
        }

        protected override string InitialDescription
        {
            get
            {
                return "Used to retrieve data from Marketo's Rest API's";
            }
        }

        public override IDTSOutputColumn100 InsertOutputColumnAt(int outputId, int outputColumnIndex, string name, string description)
        {
            // Every new column is appended to the first output as NewColumn, a 50-character
            // DT_WSTR. Its empty Token Path keeps it out of the query map until a path is entered.
            var column = ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();
            column.Name = "NewColumn";
            column.SetDataTypeProperties(DataType.DT_WSTR, 50, 0, 0, 0);
            var tokenPath = column.CustomPropertyCollection.New();
            tokenPath.Name = "Token Path";
            tokenPath.Value = string.Empty;
            return column;
        }

        protected override void SetupComponent()
        {
            // Dispositions are switched on here because Validate rejects the component without
            // them.
            ComponentMetaData.UsesDispositions = true;
            ComponentMetaData.Description = "Retrieve data from Marketo Rest API's";
            ComponentMetaData.ContactInfo = "TF Marketo Source;GarbeNix, Inc; Task Factory (c) 2009 - 2016 GarbeNix, Inc; http://www.vendor.example;support@vendor.example";

            // AcquireConnections looks up this runtime connection by name. The custom property
            // names created below are the keys read by Validate and SetupForExecute, so they must
            // stay in step.
            var runtimeConnection = ComponentMetaData.RuntimeConnectionCollection.New();
            runtimeConnection.Name = "MarketoConnection";
            runtimeConnection.Description = "Task Factory Marketo Connection";

            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "End Point", "The end point used to retrieve data from the Marketo API", string.Empty, string.Empty, true);
            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Selected End Point", "The end point selected in the UI. This is not used by the Marketo source to retrieve data.", string.Empty, string.Empty, true);
            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "End Point Parameters", "Parameters used to build the query string used to retrieve data from the Marketo API", string.Empty, string.Empty, true);
            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Root Token Path", "The root json path used as a starting point when outputting data", string.Empty, string.Empty, true);
            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Paging Token Variable", "The variable used to retrieve the paging token from the server before calling an endpoint that requires a paging token.", string.Empty, string.Empty, true);
            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Paging Token Endpoint", "The endpoint used to retrieve the paging token from the server before calling an endpoint that requires a paging token.", string.Empty, string.Empty, true);
            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Round Trip Pause In Seconds", "The number of seconds to wait between subsequent calls when using paging / cursor", 0, string.Empty, true);


            ComponentMetaData.OutputCollection.New();
            ComponentMetaData.OutputCollection[0].Name = "Marketo Source Output";
            ComponentMetaData.ValidateExternalMetadata = false;
        }

        /// <summary>
        /// A source has no inputs, so the input-side hooks do nothing.
        /// </summary>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType) { }
        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType) { }
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer) { }
        protected override void FinalizeInput(int inputId) { }

        protected override void UpgradeComponent(int version)
        {
            // The target version comes from the DtsPipelineComponent attribute on this class,
            // currently 1.
            var dtsAttribute = (DtsPipelineComponentAttribute)System.Attribute.GetCustomAttribute(this.GetType(), typeof(DtsPipelineComponentAttribute), false);
            var currentVersion = dtsAttribute.CurrentVersion;
            var oldVersion = base.ComponentMetaData.Version;
            if (currentVersion != oldVersion)
            {
                // Components saved before version 1 lack the Round Trip Pause In Seconds property,
                // so it is created with its default of 0. For example, a stored version 0 gains
                // the property and is then stamped as version 1.
                if (oldVersion < 1)
                {
                    MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Round Trip Pause In Seconds", "The number of seconds to wait between subsequent calls when using paging / cursor", 0, string.Empty, true);
                }
                base.ComponentMetaData.Version = currentVersion;
            }
        }

        /// <summary>
        /// Raises an information event; PrimeOutput subscribes it to RestApiToBuffer's DebugInfo
        /// only in debug mode.
        /// </summary>
        public void WriteDebugInfo(string message)
        {
            bool cancel = false;
            ComponentMetaData.FireInformation(0, ComponentMetaData.Name, message, string.Empty, 0, ref cancel);
        }

        public override void PrimeOutput(int outputs, int[] outputIDs, PipelineBuffer[] buffers)
        {
            if (outputIDs == null) throw new ArgumentNullException("outputIDs");
            if (buffers == null) throw new ArgumentNullException("buffers");
            // Only the first buffer is used; with none, nothing is written.
            if (buffers.Length < 1) return;
            var buffer = buffers[0];
            if (buffer == null) return;

            // do the call to get the pagingtoken
            if (!string.IsNullOrEmpty(_pagingTokenValue))
            {
                // The paging call sends the formatted date as sinceDatetime and reads
                // nextPageToken from the reply, using an unpacker with no column queries. The
                // token is appended to _parameters so the first data call starts from it.
                var pagingParms = new List<EndpointParameterWithValue>
                {
                    new EndpointParameterWithValue("sinceDatetime", _pagingTokenValue)
                };
                var pagingTokenResults = _connection.GetStringFromEndPoint(_pagingTokenEndpoint, pagingParms);
                var unpacker = new JsonUnpacker(new Dictionary<string, string>(), string.Empty);
                string nextToken = Convert.ToString(unpacker.GetSingleToken(pagingTokenResults, "nextPageToken"));
                _parameters.Add(new EndpointParameterWithValue("nextPageToken", nextToken));
            }

            // The cursor settings name nextPageToken both as the JSON path read from each response
            // and as the query-string parameter sent back, with an empty string as the done value.
            _restToBuffer = new RestApiToBuffer(_connection, new PipelineBufferWrapper(buffer), _unpacker, _bufferIndexes)
            {
                ApiCursorDoneValue = string.Empty,
                ApiCursorQueryStringToken = "nextPageToken",
                ApiCursorTokenPath = "nextPageToken",

            };
            if (DebugMode)
            {
                _restToBuffer.DebugInfo += WriteDebugInfo;
            }
            try
            {
                // Parameters with empty values are dropped, and a new filtered list is passed, so
                // _parameters itself is not changed by the paged calls.
                _restToBuffer.BuildBuffer(_endPoint, _parameters.Where(x => !string.IsNullOrEmpty(x.Value?.ToString())).ToList(), WebRequestMethod.GET, null, null, _numberOfSecondsToWaitBetweenCalls);
            }
            catch (Exception e)
            {
                // Any failure is reported with the connection's last URL and the message, followed
                // by a second error naming the component. It is then rethrown as an HRESULT
                // exception so the data flow fails.
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[]
				{
					string.Format(CultureInfo.InvariantCulture, "An error occurred processing calling url {0}. Error was {1}", new object[]
					{
						_connection.LastUrl,
						e.Message
					})
				});
                ErrorSupport.FireErrorWithArgs(-1071607563, out cancel, new object[]
				{
					base.ComponentMetaData.IdentificationString
				});
                throw new PipelineComponentHResultException(-1071607563);
            }
        }
    }
}
