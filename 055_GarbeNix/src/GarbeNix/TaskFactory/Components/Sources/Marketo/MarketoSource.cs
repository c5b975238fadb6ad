/*
 * Implements a data-flow source adapter that pulls JSON from a REST connection and feeds a single
 * output. SetupComponent creates the connection slot, the custom properties and the output at
 * design time, and Validate checks that layout. At run time AcquireConnections stores the
 * connection, and SetupForExecute resolves the properties into fields and builds the column maps
 * and JSON unpacker. PrimeOutput then uses those fields to fetch a starting page token when one is
 * configured, and passes the buffer, unpacker and lineage map to RestApiToBuffer. The
 * input-related overrides are empty because the component has no inputs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using GarbeNix.TaskFactory.Components.Sources.Rest;

namespace GarbeNix.TaskFactory.Components.Sources.Marketo
{
    /// <summary>
    /// CurrentVersion here is read back in UpgradeComponent, so raising it makes metadata saved at
    /// a lower version run the upgrade steps there.
    /// </summary>
    [Microsoft.SqlServer.Dts.Pipeline.DtsPipelineComponent(
       DisplayName = "TF Marketo Source",
       IconResource = "GarbeNix.TaskFactory.Components.Resources.MarketoSource.ico",
       ComponentType = ComponentType.SourceAdapter,
       UITypeName =
          "GarbeNix.TaskFactory.Components.UI.Sources.Marketo.MarketoSourceUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
       CurrentVersion = 1,
       LocalizationType = typeof (MarketoSource))]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    [System.Runtime.InteropServices.ComVisible(false)]
    public class MarketoSource : ComponentBase
    {
        #region Fields ================================================================================
        /// <summary>
        /// Set by AcquireConnections and used by PrimeOutput for both the paging-token call and the
        /// buffer fill; it is reset to null at the start of each acquire, so a failed attempt
        /// leaves no earlier connection behind.
        /// </summary>
        private IRestConnection        _restConnection        = null;

        /// <summary>
        /// Query parameters deserialized from the End Point Parameters property; PrimeOutput may
        /// append a nextPageToken entry and sends only entries with a non-empty value.
        /// </summary>
        private IList<EndpointParameterWithValue>                          _endPointParameters = null;
        /// <summary>
        /// Maps output column name to JSON token path, for example Email to $.email; built by
        /// LoadDefaultSettings and handed to the JSON unpacker.
        /// </summary>
        private Dictionary<string, string>  _outputColumns         = null;
        /// <summary>
        /// Maps output column name to the buffer column index found from its lineage ID; it holds
        /// the same keys as _outputColumns.
        /// </summary>
        private Dictionary<string, int >    _outputLineages        = null;
        private string _endPoint                      = string.Empty;

        /// <summary>
        /// Root Token Path property, read without variable replacement, unlike End Point and the
        /// parameter values.
        /// </summary>
        private string _rootJsonPath                  = string.Empty;
        private Transforms.UnpackData.IUnpacker         _unpacker                    = null;

        private RestApiToBuffer                         _apiProcessor                = null;

        /// <summary>
        /// Start time taken from the paging token variable and formatted as a UTC timestamp; when
        /// it is empty, PrimeOutput skips the token request.
        /// </summary>
        private string                      _pagingToken               = string.Empty;
        /// <summary>
        /// Endpoint queried for the first nextPageToken; it is read only when a paging token
        /// variable is named.
        /// </summary>
        private string                      _tokenEndPoint             = string.Empty;

        /// <summary>
        /// Pause passed to RestApiToBuffer for paged calls; defaults to 0 when the property is
        /// absent.
        /// </summary>
        private int _roundTripPauseSeconds        = 0;
        #endregion

        #region Connection Handling ===================================================================
        /// <summary>
        /// Resolves the runtime connection named MarketoConnection to its connection manager and
        /// casts the acquired object to IRestConnection. Each failure fires an error and throws a
        /// PipelineComponentHResultException, so execution stops with _restConnection still null.
        /// </summary>
        public override void AcquireConnections(object transaction)
        {
            _restConnection = null;

            IDTSRuntimeConnection100 connection;

            try
            {
                // Any exception from this lookup, such as a missing name, is reported as a
                // pipeline error that names the expected connection.
                connection = ComponentMetaData.RuntimeConnectionCollection["MarketoConnection"];
            }
            catch
            {
                bool bCancel;
                ErrorSupport.FireErrorWithArgs(-1071611878, out bCancel,
                                                                 "MarketoConnection");
                throw new PipelineComponentHResultException(-1071611878);
            }

            var connectionManger = connection.ConnectionManager;

            // A runtime connection can exist without a connection manager assigned; that case is
            // reported with the manager ID.
            if (connectionManger == null)
            {
                bool bCancel;
                ErrorSupport.FireErrorWithArgs(-1071611877, out bCancel, connection.ConnectionManagerID);
                throw new PipelineComponentHResultException(-1071611877);
            }

            // The cast throws if the manager returns something other than an IRestConnection; that
            // failure and any acquire failure are reported with the exception message.
            try { _restConnection = (IRestConnection)connectionManger.AcquireConnection(null); }
            catch (Exception ex)
            {
                bool bCancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out bCancel, ex.Message);
                throw new PipelineComponentHResultException(-1071611876);
            }
        }
        #endregion

        #region Setup methods =========================================================================
        /// <summary>
        /// Applies a data type change to one output column. If the change is rejected with a
        /// COMException, the error is fired, the saved properties are put back and the exception is
        /// rethrown, so the column keeps its old type. Exceptions of other types are not caught and
        /// skip the restore.
        /// </summary>
        public override void SetOutputColumnDataTypeProperties(int iOutputId, int iOutputColumnId, DataType eDataType,
                                                               int iLength, int iPrecision,
                                                               int iScale, int iCodePage)
        {
            var output = ComponentMetaData.OutputCollection.GetObjectByID(iOutputId);

            if (output == null)
                throw new System.Runtime.InteropServices.COMException("Unable to find Output.");

            var outputColumn = output.OutputColumnCollection.GetObjectByID(iOutputColumnId);
            if (outputColumn == null)
                throw new System.Runtime.InteropServices.COMException("Unable to find Output Column.");

            // Store previous data type properties of the column
            var oldDataType   = outputColumn.DataType;
            var oldLength     = outputColumn.Length;
            var oldPrecision  = outputColumn.Precision;
            var oldScale      = outputColumn.Scale;
            var oldCodePage   = outputColumn.CodePage;

            try
            {
                outputColumn.SetDataTypeProperties(eDataType, iLength, iPrecision, iScale, iCodePage);
            }
            catch (System.Runtime.InteropServices.COMException ex)
            {
                bool cancel;
                ErrorSupport.FireError(ex.ErrorCode, out cancel);
                outputColumn.SetDataTypeProperties(oldDataType, oldLength, oldPrecision, oldScale, oldCodePage);
                throw;
            }
        }

        /// <summary>
        /// Rebuilds both column maps from the output on every call. A column is mapped only when
        /// its Token Path property has a value, and variable references in the path are replaced
        /// first. Example: a column Id with path $.id and a column Notes with no path give one
        /// entry, for Id; Notes is never filled. Dictionary.Add throws if two mapped columns share
        /// a name.
        /// </summary>
        private void LoadDefaultSettings()
        {
            _outputColumns = new Dictionary<string,string>();
            _outputLineages = new Dictionary<string, int>();
  
            // Only the first output is read; Validate requires exactly one.
            var output = ComponentMetaData.OutputCollection[0];
           
            foreach (IDTSOutputColumn100 outputColumn in output.OutputColumnCollection)
            {
                var tokenPath = MetadataHelpers.GetCustomPropertyInCollection(outputColumn.CustomPropertyCollection, "Token Path");

                if (MetadataHelpers.DoesPropertyHaveValue(tokenPath))
                {
                    _outputColumns.Add(outputColumn.Name, ReplaceVariableValue(tokenPath.Value.ToString(), false));
                    
                    // The lineage ID is turned into the column's index in the output buffer, and
                    // that index is what the buffer writer receives.
                    _outputLineages.Add(outputColumn.Name, BufferManager.FindColumnByLineageID(output.Buffer, outputColumn.LineageID));
                }
            }
        }

        /// <summary>
        /// Reads the custom properties into fields before execution. The order at the end matters:
        /// LoadDefaultSettings must run before the JsonUnpacker is created, because the unpacker
        /// receives the filled _outputColumns map.
        /// </summary>
        protected override void SetupForExecute()
        {
            _endPoint = ReplaceVariableValue(MetadataHelpers.GetCustomPropertyValueInCollection(
                                                ComponentMetaData.CustomPropertyCollection,
                                                "End Point", string.Empty), false);

            _rootJsonPath = MetadataHelpers.GetCustomPropertyValueInCollection(
                                                ComponentMetaData.CustomPropertyCollection,
                                                "Root Token Path", string.Empty);

            var pagingTokenVariable = MetadataHelpers.GetCustomPropertyValueInCollection(
                                                ComponentMetaData.CustomPropertyCollection,
                                                "Paging Token Variable", string.Empty);

            // The paging token endpoint is read only when a paging variable is named.
            if (!string.IsNullOrEmpty(pagingTokenVariable))
            {
                // Convert.ToDateTime throws when the variable does not hold a date; the value is
                // converted to UTC so that the literal Z suffix is accurate.
                _pagingToken   = Convert.ToDateTime(GetVariableValue(pagingTokenVariable)).ToUniversalTime().ToString("yyyy-MM-ddTHH:mm:ssZ");
                _tokenEndPoint = MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                                                                                      "Paging Token Endpoint", string.Empty);
            }

            
            var endPointParameters = MetadataHelpers.GetCustomPropertyValueInCollection(
                                                ComponentMetaData.CustomPropertyCollection,
                                                "End Point Parameters", string.Empty);
            // An empty property gives an empty list rather than null, so the later Add and Where
            // calls in PrimeOutput always have a list to work on.
            if (!string.IsNullOrEmpty(endPointParameters))
            {
                _endPointParameters = ListToXmlSerializer.DeserializeListObject<EndpointParameterWithValue>(endPointParameters);

                // Entries whose value is null or empty skip variable replacement, and they are
                // filtered out again when the request is built.
                foreach (var item in _endPointParameters.Where(c => !string.IsNullOrEmpty(c.Value?.ToString())))
                {
                    item.Value = ReplaceVariableValue(item.Value.ToString(), false);
                }
            }
            else
                _endPointParameters = new List<EndpointParameterWithValue>();

            // The default of 0 covers metadata that lacks this property.
            _roundTripPauseSeconds   = MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                                                                                          "Round Trip Pause In Seconds", 0);
            LoadDefaultSettings();
            
            _unpacker = new Transforms.UnpackData.Unpackers.JsonUnpacker(_outputColumns, _rootJsonPath);
        }

        #endregion

        #region Validate Components ===================================================================
        /// <summary>
        /// Checks the component layout in a fixed order and returns at the first problem.
        /// Structural faults, such as any input, an output count other than one, or dispositions
        /// turned off, give VS_ISCORRUPT. A missing column list, End Point or Paging Token Endpoint
        /// fires an error and gives VS_NEEDSNEWMETADATA.
        /// </summary>
        public override DTSValidationStatus Validate()
        {
            Licensing.CheckLicense("IsMarketoSourceEnabled");

            // A corrupt result from the base class ends validation at once; any other base result
            // is returned only if every later check passes.
            var status = base.Validate();

            if (status == DTSValidationStatus.VS_ISCORRUPT)
                return status;

            if (ComponentMetaData.InputCollection.Count != 0)
                return DTSValidationStatus.VS_ISCORRUPT;

            if (ComponentMetaData.OutputCollection.Count != 1)
                return DTSValidationStatus.VS_ISCORRUPT;

            if (ComponentMetaData.OutputCollection[0].OutputColumnCollection.Count == 0)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel,
                                                                 "No output columns have been defined.");
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            if (!ComponentMetaData.UsesDispositions)
            {
                bool cancel;
                ErrorSupport.FireError(-1073450961, out cancel);
                return DTSValidationStatus.VS_ISCORRUPT;
            }
            
            if (GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "End Point", string.Empty) == string.Empty)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel,
                                                                 "End Point property has not been defined.");
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            var pagingTokenVariable = MetadataHelpers.GetCustomPropertyValueInCollection(
                                                ComponentMetaData.CustomPropertyCollection,
                                                "Paging Token Variable", string.Empty);

            // Converting the variable here makes validation throw when the variable holds nothing
            // Convert.ToDateTime accepts. A named paging variable also requires the Paging Token
            // Endpoint property to be filled.
            if (!string.IsNullOrEmpty(pagingTokenVariable))
            {
                _pagingToken = Convert.ToDateTime(GetVariableValue(pagingTokenVariable)).ToString("yyyy-MM-ddTHH:mm:ssZ");   
                if (MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                                                                      "Paging Token Endpoint", string.Empty) == string.Empty)
                {
                    bool cancel;
                    ErrorSupport.FireErrorWithArgs(-1073548540, out cancel,
                                                                     "The endpoint requires a paging token call before executing and the Paging Token Endpoint is empty.");
                    return DTSValidationStatus.VS_NEEDSNEWMETADATA;
                }
            }
            
            return status;
        }
        #endregion

        #region Initialization and Setup Methods ======================================================
        protected override string InitialName
        {
            get { return "TF Marketo Source"; }
        }

        protected override string InitialDescription
        {
            get { return "Used to retrieve data from Marketo's Rest API's"; }
        }

        /// <summary>
        /// Adds the new column at the end of the first output with the name NewColumn, as a DT_WSTR
        /// of length 50 with an empty Token Path property; LoadDefaultSettings skips the column
        /// until a path is given.
        /// </summary>
        public override IDTSOutputColumn100 InsertOutputColumnAt(int outputId, int outputColumnIndex, string name, string description)
        {
            var outputColumn = ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();

            // Set the output column name.
            outputColumn.Name = "NewColumn";

            // Set the DataType, Codepage, and Length.
            outputColumn.SetDataTypeProperties(DataType.DT_WSTR, 50, 0, 0, 0);

            var ccp = outputColumn.CustomPropertyCollection.New();

            ccp.Name = "Token Path";
            ccp.Value = string.Empty;

            return outputColumn;
        }

        /// <summary>
        /// Design-time setup: it turns on dispositions, which Validate requires, and creates the
        /// MarketoConnection slot that AcquireConnections looks up. It also creates every custom
        /// property that SetupForExecute and Validate read, and the single output.
        /// </summary>
        protected override void SetupComponent()
        {
            ComponentMetaData.UsesDispositions = true;

            ComponentMetaData.Description = "Retrieve data from Marketo Rest API's";
            ComponentMetaData.ContactInfo = "TF Marketo Source;Example Vendor, Inc; Task Factory (c) 2009 - 2017 Example Vendor, Inc; http://www.vendor.example;support@vendor.example";

            var connection = ComponentMetaData.RuntimeConnectionCollection.New();
            connection.Name = "MarketoConnection";
            connection.Description = "Task Factory Marketo Connection";

            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                                                                            "End Point",
                                                                            "The end point used to retrieve data from the Marketo API",
                                                                            string.Empty, string.Empty, true);

            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                                                                            "Selected End Point",
                                                                            "The end point selected in the UI. This is not used by the Marketo source to retrieve data.",
                                                                            string.Empty, string.Empty, true);

            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                                                                                      "End Point Parameters",
                                                                                      "Parameters used to build the query string used to retrieve data from the Marketo API",
                                                                                      string.Empty, string.Empty, true);


            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                                                                                "Root Token Path",
                                                                                "The root json path used as a starting point when outputting data",
                                                                                string.Empty, string.Empty, true);

            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                                                                                "Paging Token Variable",
                                                                                "The variable used to retrieve the paging token from the server before calling an endpoint that requires a paging token.",
                                                                                string.Empty, string.Empty, true);

            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                                                                                "Paging Token Endpoint",
                                                                                "The endpoint used to retrieve the paging token from the server before calling an endpoint that requires a paging token.",
                                                                                string.Empty, string.Empty, true);

            // UpgradeComponent also creates this property for metadata saved before version 1, so
            // new and upgraded components carry the same property.
            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                                                                                          "Round Trip Pause In Seconds",
                                                                                          "The number of seconds to wait between subsequent calls when using paging / cursor",
                                                                                          0, string.Empty, true);
            
            ComponentMetaData.OutputCollection.New();
            ComponentMetaData.OutputCollection[0].Name = "Marketo Source Output";

            // External metadata validation is switched off, so the output columns are not checked
            // against an external column list.
            ComponentMetaData.ValidateExternalMetadata = false;
        }

        /// <summary>
        /// The component has no inputs, which Validate enforces, so this override and the input and
        /// buffer overrides below have nothing to do.
        /// </summary>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
        }

        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
        }
        #endregion

        #region Compile Methods =======================================================================
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
        }

        protected override void FinalizeInput(int inputId)
        {
        }

        /// <summary>
        /// Compares the version in the component attribute with the version stored in the metadata.
        /// Example: metadata at version 0 with CurrentVersion 1 gets the Round Trip Pause In
        /// Seconds property added and is then stamped as version 1; metadata already at version 1
        /// is left unchanged.
        /// </summary>
        protected override void UpgradeComponent(int version)
        {
            var currentVersion = ((DtsPipelineComponentAttribute)Attribute.GetCustomAttribute(GetType(),
                                    typeof(DtsPipelineComponentAttribute), false)).CurrentVersion;

            var metaVersion = ComponentMetaData.Version;

            if (currentVersion != metaVersion)
            {
                if (metaVersion < 1)
                {
                    MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection,
                                                                                          "Round Trip Pause In Seconds",
                                                                                          "The number of seconds to wait between subsequent calls when using paging / cursor",
                                                                                          0, string.Empty, true);
                }

                ComponentMetaData.Version = currentVersion;
            }
        }

        /// <summary>
        /// Forwards RestApiToBuffer debug messages as information events; it is subscribed only
        /// when DebugMode is on.
        /// </summary>
        public void WriteDebugInfo(string message)
        {
            bool cancel = false;
            ComponentMetaData.FireInformation(0, ComponentMetaData.Name, message, string.Empty, 0, ref cancel);
        }

        /// <summary>
        /// Fills the single output, returning without work when no buffer is supplied. When a
        /// paging start time is set, it first calls the token endpoint with sinceDatetime and adds
        /// the returned nextPageToken as a query parameter. It then has RestApiToBuffer request the
        /// main endpoint with GET, using the stored connection, unpacker and lineage map.
        /// </summary>
        public override void PrimeOutput(int outputs, int[] outputIDs, PipelineBuffer[] buffers)
        {
            if (outputIDs == null)
                throw new ArgumentNullException("outputIDs");
            if (buffers == null)
                throw new ArgumentNullException("buffers");

            if (buffers.Length < 1)
                return;

            // Only the first buffer is used, matching the single output created in SetupComponent.
            var buffer = buffers[0];

            if (buffer == null)
                return;

            if (!string.IsNullOrEmpty(_pagingToken))
            {
                var pagingEndPoint = new List<EndpointParameterWithValue>();
                pagingEndPoint.Add(new EndpointParameterWithValue("sinceDatetime", _pagingToken));

                var response    = _restConnection.GetStringFromEndPoint(_tokenEndPoint, pagingEndPoint);
                // A separate unpacker with no column map and no root path is used only to read one
                // top-level token from the token response.
                var unpacker    = new Transforms.UnpackData.Unpackers.JsonUnpacker(new Dictionary<string, string>(), string.Empty);
                var pagingToken = Convert.ToString(unpacker.GetSingleToken(response, "nextPageToken"));

                // The token is appended to the shared parameter list so that it is sent with the
                // main request. If the token comes back null, Convert.ToString yields an empty
                // string and the filter in the BuildBuffer call drops the entry.
                _endPointParameters.Add(new EndpointParameterWithValue("nextPageToken", pagingToken));
            }

            // The cursor token name matches the parameter added above, so the first request and
            // later pages use the same query-string key, nextPageToken.
            _apiProcessor = new RestApiToBuffer(_restConnection, new PipelineBufferWrapper(buffer), _unpacker, _outputLineages)
                                {
                                    ApiCursorDoneValue      = string.Empty,
                                    ApiCursorQueryStringToken   = "nextPageToken",
                                    ApiCursorTokenPath           = "nextPageToken"
                                };

            if (DebugMode)
                _apiProcessor.DebugInfo += WriteDebugInfo;

            try
            {
                // Only parameters with a non-empty value are sent, so parameters left blank do not
                // appear in the query string.
                _apiProcessor.BuildBuffer(_endPoint, _endPointParameters.Where(c => !string.IsNullOrEmpty( c.Value?.ToString())).ToList(),
                                          GarbeNix.TaskFactory.ConnectionManagers.Enums.WebRequestMethod.GET, null, null, _roundTripPauseSeconds);
            }
            catch (Exception exc)
            {
                // A failure is reported twice, first with the last URL the connection called and
                // the error message, then as a component error, before the HResult exception is
                // thrown.
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, string.Format(System.Globalization.CultureInfo.InvariantCulture, "An error occurred processing calling url {0}. Error was {1}", _restConnection.LastUrl, exc.Message));
                ErrorSupport.FireErrorWithArgs(-1071607563, out cancel, ComponentMetaData.IdentificationString);
                throw new PipelineComponentHResultException(-1071607563);
            }
        }
        #endregion
    }
}
