/*
 * Implements an SSIS data-flow destination that passes pipeline buffers to a handler which calls a
 * REST endpoint through a REST connection manager, with a response output and an error output. At
 * design time SetupComponent builds one input, a synchronous response output and an error output.
 * Validate and ReinitializeMetaData check and rewrite the {{#lineageId|name}} column references
 * stored in the endpoint, body and header properties. At run time AcquireConnections must run
 * before SetupForExecute, which resolves property values, maps lineage IDs to buffer positions and
 * builds a RestDestinationBufferHandler from all of them. ProcessBuffer then hands each buffer to
 * that handler.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.Common.Rest;
using GarbeNix.TaskFactory.ConnectionManagers.Enums;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using WebRequestMethod = GarbeNix.Common.Rest.WebRequestMethod;

namespace GarbeNix.TaskFactory.Components.Destinations.Rest
{
    /// <summary>
    /// Registers the class as a destination adapter with its designer UI; UpgradeComponent reads
    /// CurrentVersion 2 back from this attribute and compares it with the version stored in a
    /// package.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [ComVisible(false)]
    [DtsPipelineComponent(IconResource = "GarbeNix.TaskFactory.Components.Resources.RestDestination.ico", ComponentType = ComponentType.DestinationAdapter, UITypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.Rest.RestDestinationUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39", CurrentVersion = 2, LocalizationType = typeof(RestDestination), DisplayName = "TF REST Destination")]
    public class RestDestination : ComponentBase, IDisposable
    {
        /// <summary>
        /// Error codes: each failure path fires an error through ErrorSupport and then throws a
        /// PipelineComponentHResultException carrying one of these codes; GenericError is fired
        /// with a free-text message argument.
        /// </summary>
        private const int RuntimeConnectionNotFoundError = -1071611878;
        private const int ConnectionManagerNotFoundError = -1071611877;
        private const int AcquireConnectionFailedError = -1071611876;
        private const int GenericError = -1073548540;
        private const int UsesDispositionsError = -1073450961;
        private const int ProcessInputFailedError = -1071607563;

        /// <summary>
        /// Set only by AcquireConnections; SetupForExecute dereferences it, so connections must be
        /// acquired before execution setup.
        /// </summary>
        private IRestConnection _connection;

        /// <summary>
        /// These getters read the custom property on every access through
        /// GetCustomPropertyValueInCollection, passing the third argument as a default; the values
        /// still contain unreplaced {{#id|name}} references.
        /// </summary>
        private string EndpointUrl
        {
            get { return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "End Point", string.Empty); }
        }

        /// <summary>
        /// The property holds a WebRequestMethod from GarbeNix.Common.Rest, converted through int
        /// into the ConnectionManagers enum, so both enums must keep the same numeric values.
        /// </summary>
        private GarbeNix.TaskFactory.ConnectionManagers.Enums.WebRequestMethod HttpAction
        {
            get { return (GarbeNix.TaskFactory.ConnectionManagers.Enums.WebRequestMethod)GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Http Method", (int)WebRequestMethod.POST); }
        }

        private string PostBody
        {
            get { return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Post Body", string.Empty); }
        }

        private string Headers
        {
            get { return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Headers", string.Empty); }
        }

        private string ValidStatusCodes
        {
            // Pipe-delimited list such as "200|405", parsed by GetValidStatusCodes.
            get { return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Valid Status Codes", "200"); }
        }

        private int ExecutionTimeout
        {
            // Described to users as seconds; SetupForExecute assigns it to the connection's
            // ExecutionTimeout unchanged.
            get { return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Execution Timeout", 0); }
        }

        private int NumberOfRetries
        {
            get { return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Number Of Retries", 0); }
        }

        private string ContentType
        {
            get { return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Content Type", "application/json"); }
        }

        /// <summary>
        /// Execution-time state set in SetupForExecute: endpoint and body after
        /// ReplaceVariableValue, the lineage-ID-to-buffer-index map, the output column positions
        /// and the handler built from them.
        /// </summary>
        private string _endpointUrl;
        private string _postBody;
        private Dictionary<int, int> _bufferIndexes;
        private OutputBufferIndexes _outputBufferIndexes;
        private RestDestinationBufferHandler _handler;

        protected override void SetupForExecute()
        {
            // Each lookup sits in its own try, so a missing output column or failed lookup leaves
            // only that one position at -1.
            _outputBufferIndexes = new OutputBufferIndexes();

            try
            {
                // Both outputs are synchronous with the input, so their columns live in the input
                // buffer and are found there by lineage ID; output 0 is the response output and
                // output 1 the error output, as built in SetupComponent.
                _outputBufferIndexes.ExecutionResultsIndex = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer, ComponentMetaData.OutputCollection[0].OutputColumnCollection["ExecutionResults"].LineageID);
            }
            catch { }
            try
            {
                _outputBufferIndexes.HttpErrorCodeIndex = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer, ComponentMetaData.OutputCollection[1].OutputColumnCollection["Http Error Code"].LineageID);
            }
            catch { }
            try
            {
                _outputBufferIndexes.HttpErrorCodeDescriptionIndex = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer, ComponentMetaData.OutputCollection[1].OutputColumnCollection["Http Error Code Description"].LineageID);
            }
            catch { }
            try
            {
                _outputBufferIndexes.ErrorResponseIndex = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer, ComponentMetaData.OutputCollection[1].OutputColumnCollection["Error Response"].LineageID);
            }
            catch { }

            // References in the endpoint, headers and body go through ReplaceVariableValue once
            // here, before any buffer is processed.
            _endpointUrl = ReplaceVariableValue(EndpointUrl, false);

            // Headers are stored as an XML-serialized list of Header objects inside one string
            // property.
            var headers = ListToXmlSerializer.DeserializeListObject<Header>(Headers);
            headers.ForEach(x => x.Value = ReplaceVariableValue(x.Value, false));

            _postBody = ReplaceVariableValue(PostBody, false);
            var validStatusCodes = GetValidStatusCodes();

            // Must run before the handler is built, because the handler receives _bufferIndexes.
            SetupBufferIndex();

            // Requires _connection from AcquireConnections; without it this line throws
            // NullReferenceException.
            _connection.ExecutionTimeout = ExecutionTimeout;
            // The handler receives output IDs rather than output indexes, along with the input's
            // ErrorRowDisposition; HttpAction, ContentType and NumberOfRetries are read from the
            // properties at this point.
            _handler = new RestDestinationBufferHandler(_connection, _bufferIndexes, _endpointUrl, headers, _postBody, HttpAction, ContentType, _outputBufferIndexes, ComponentMetaData.OutputCollection[0].ID, ComponentMetaData.OutputCollection[1].ID, validStatusCodes, ComponentMetaData.InputCollection[0].ErrorRowDisposition, NumberOfRetries);

            // Handler debug messages become information events only in debug mode; otherwise
            // nothing subscribes to DebugInfo.
            if (DebugMode)
            {
                _handler.DebugInfo += message => FireInformation(0, ComponentMetaData.Name, message);
            }
        }

        protected override string InitialName => "TF REST Destination";
        protected override string InitialDescription => "Sends data to a rest endpoint.";

        /// <summary>
        /// Turns the pipe-delimited property into codes: "200|405" gives {200, 405}, "200|abc"
        /// gives {200} because unparsable parts are dropped, and an empty value gives {200}. A
        /// value with no numeric part, such as "abc", gives an empty array. Int32.TryParse accepts
        /// surrounding whitespace, so "200 | 405" also gives {200, 405}.
        /// </summary>
        private int[] GetValidStatusCodes()
        {
            var validStatusCodes = new List<int>();
            if (string.IsNullOrEmpty(ValidStatusCodes))
            {
                return new int[] { 200 };
            }

            foreach (var statusCode in ValidStatusCodes.Split('|'))
            {
                int code;
                if (Int32.TryParse(statusCode, out code))
                {
                    validStatusCodes.Add(code);
                }
            }
            return validStatusCodes.ToArray();
        }

        /// <summary>
        /// Maps each input column's lineage ID to its position in its input's buffer, across every
        /// input recorded in InputInfos; Dictionary.Add throws if a lineage ID repeats.
        /// </summary>
        private void SetupBufferIndex()
        {
            _bufferIndexes = new Dictionary<int, int>();
            foreach (var inputInfo in InputInfos.Values)
            {
                var inputColumns = ComponentMetaData.InputCollection.GetObjectByID(inputInfo.Id);

                foreach (var columnInfo in inputInfo.ColumnInfos.Values)
                {
                    var bufferIndex = BufferManager.FindColumnByLineageID(inputColumns.Buffer, columnInfo.LineageId);
                    _bufferIndexes.Add(columnInfo.LineageId, bufferIndex);
                }
            }
        }

        /// <summary>
        /// Resolves the "RestConnection" runtime connection, the connection manager behind it and
        /// the IRestConnection it returns; a failure at any stage fires an error event and throws,
        /// so execution stops before SetupForExecute.
        /// </summary>
        public override void AcquireConnections(object transaction)
        {
            IDTSRuntimeConnection100 runtimeConnection;
            try
            {
                // The name must match the runtime connection created in SetupComponent; the
                // indexer throws when it is absent.
                runtimeConnection = ComponentMetaData.RuntimeConnectionCollection["RestConnection"];
            }
            catch (Exception)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(RuntimeConnectionNotFoundError, out cancel, "RestConnection");
                throw new PipelineComponentHResultException(RuntimeConnectionNotFoundError);
            }

            // A runtime connection with no manager assigned yields null here; the error then
            // reports its ConnectionManagerID.
            IDTSConnectionManager100 connectionManagerInterface = runtimeConnection.ConnectionManager;

            if (connectionManagerInterface == null)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(ConnectionManagerNotFoundError, out cancel, runtimeConnection.ConnectionManagerID);
                throw new PipelineComponentHResultException(ConnectionManagerNotFoundError);
            }

            try
            {
                // A failed cast to IRestConnection lands in the same catch as a failing
                // AcquireConnection call; the message is fired under GenericError, while the
                // thrown code is AcquireConnectionFailedError.
                _connection = (IRestConnection)connectionManagerInterface.AcquireConnection(null);
            }
            catch (Exception ex)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(GenericError, out cancel, ex.Message);
                throw new PipelineComponentHResultException(AcquireConnectionFailedError);
            }
        }

        /// <summary>
        /// Rewrites stale column references in the three properties that carry them before the base
        /// class rebuilds metadata; Validate returns VS_NEEDSNEWMETADATA for unresolved references,
        /// which leads the designer here.
        /// </summary>
        public override void ReinitializeMetaData()
        {
            ComponentMetaData.CustomPropertyCollection["End Point"].Value = RenameReplacementColumn(EndpointUrl);
            ComponentMetaData.CustomPropertyCollection["Post Body"].Value = RenameReplacementColumn(PostBody);
            ComponentMetaData.CustomPropertyCollection["Headers"].Value = RenameReplacementColumn(Headers);
            base.ReinitializeMetaData();
        }

        /// <summary>
        /// For each {{#lineageId|name}} reference, looks the column up by lineage ID, then by name
        /// among selected input columns, then the same two ways among virtual input columns,
        /// selecting a virtual match as read-only input. A reference whose ID and name both agree
        /// stays as it is. A found column rewrites the reference with its current ID and name;
        /// otherwise the reference is marked COULD_NOT_FIND_COLUMN_. A marked reference such as
        /// "{{#5|COULD_NOT_FIND_COLUMN_Id}}" still matches the pattern, so a later pass can restore
        /// it once lineage 5 exists.
        /// </summary>
        private string RenameReplacementColumn(string propertyValue)
        {
            string columnRenamedPropertyValue = propertyValue;
            // The name part allows letters, digits, '.', '-', '_', '@', '$', whitespace and square
            // brackets, so a name with other characters is not seen as a reference;
            // ValidateInputReplacements uses the same pattern, and the two must change together.
            Regex columnReplacementRegex = new Regex(@"\{\{#([0-9]+)\|([a-zA-Z0-9\.\-_@$\s\[\]]+)\}\}", RegexOptions.IgnoreCase);
            var matches = columnReplacementRegex.Matches(propertyValue);

            foreach (Match columnReferenceMatch in matches)
            {
                // Group 1 is digits only, so conversion succeeds unless the number exceeds the
                // Int32 range, which throws OverflowException.
                int lineageId = Convert.ToInt32(columnReferenceMatch.Groups[1].Value, CultureInfo.InvariantCulture);
                string columnName = columnReferenceMatch.Groups[2].Value;

                var virtualInput = ComponentMetaData.InputCollection[0].GetVirtualInput();
                IDTSInputColumn100 inputColumn = null;

                try
                {
                    inputColumn = ComponentMetaData.InputCollection[0].InputColumnCollection.GetInputColumnByLineageID(lineageId);
                }
                catch
                {
                    //Could not find input column
                }

                if (inputColumn == null)
                {
                    try
                    {
                        inputColumn = ComponentMetaData.InputCollection[0].InputColumnCollection.GetInputColumnByName(null, columnName);
                    }
                    catch
                    {
                        //could not find input column by name
                    }
                }

                if (inputColumn == null)
                {
                    IDTSVirtualInputColumn100 virtualInputColumn = null;

                    try
                    {
                        virtualInputColumn = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(lineageId);
                    }
                    catch
                    {
                        //Could not find virtual input column
                    }

                    if (virtualInputColumn != null)
                    {
                        // Selecting the virtual column adds it to the input, so
                        // ReinitializeMetaData can change the component's input columns as a side
                        // effect.
                        inputColumn = SetUsageType(ComponentMetaData.InputCollection[0].ID, virtualInput, lineageId, DTSUsageType.UT_READONLY);
                    }
                }

                if (inputColumn == null)
                {
                    IDTSVirtualInputColumn100 virtualInputColumn = null;

                    try
                    {
                        virtualInputColumn = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByName(null, columnName);
                    }
                    catch
                    {
                        //Could not find virtual input column
                    }

                    if (virtualInputColumn != null)
                    {
                        inputColumn = SetUsageType(ComponentMetaData.InputCollection[0].ID, virtualInput, virtualInputColumn.LineageID, DTSUsageType.UT_READONLY);
                    }
                }

                // Matching ID and name (ignoring case) leaves this reference as it is.
                if (inputColumn != null && inputColumn.LineageID == lineageId && string.Compare(inputColumn.Name, columnName, StringComparison.OrdinalIgnoreCase) == 0)
                {
                    //Keep the original reference unless something else is found to be wrong with it
                    continue;
                }

                if (inputColumn != null)
                {
                    // The matched text is replaced as literal text. A renamed column is
                    // rewritten, e.g. "{{#57|CustId}}" becomes "{{#57|CustomerId}}".
                    columnRenamedPropertyValue = columnRenamedPropertyValue.Replace(
                        columnReferenceMatch.Value,
                        string.Format(CultureInfo.InvariantCulture, "{{{{#{0}|{1}}}}}", inputColumn.LineageID, inputColumn.Name)
                    );
                }
                else
                {
                    // In the format string "{{{{" and "}}}}" produce "{{" and "}}"; string.Replace
                    // swaps every occurrence of the matched text, so repeats of one reference are
                    // rewritten together.
                    columnRenamedPropertyValue = columnRenamedPropertyValue.Replace(
                        columnReferenceMatch.Value,
                        string.Format(CultureInfo.InvariantCulture, "{{{{#{0}|COULD_NOT_FIND_COLUMN_{1}}}}}", lineageId, columnName)
                    );
                }
            }

            return columnRenamedPropertyValue;
        }

        /// <summary>
        /// Checks in order: base status, exactly one input and two outputs, error dispositions,
        /// then column references in the endpoint, body and each header. The first failing
        /// reference check returns VS_NEEDSNEWMETADATA, and later areas are not checked.
        /// </summary>
        public override DTSValidationStatus Validate()
        {
            Licensing.CheckLicense("IsRestDestinationEnabled");

            // A corrupt base result is returned at once; any other base status, warnings included,
            // is what the method returns when all later checks pass.
            var baseStatus = base.Validate();
            if (DTSValidationStatus.VS_ISCORRUPT == baseStatus)
            {
                return baseStatus;
            }

            if (ComponentMetaData.InputCollection.Count != 1)
            {
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            if (ComponentMetaData.OutputCollection.Count != 2)
            {
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            // The error output and per-row dispositions depend on this flag, which SetupComponent
            // sets.
            if (!ComponentMetaData.UsesDispositions)
            {
                bool cancel;
                ErrorSupport.FireError(UsesDispositionsError, out cancel);
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            var endpointReplacementValidationResult = ValidateInputReplacements(EndpointUrl, "the endpoint url");
            if (!string.IsNullOrEmpty(endpointReplacementValidationResult))
            {
                bool cancel = false;
                ErrorSupport.FireErrorWithArgs(GenericError, out cancel, endpointReplacementValidationResult);
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            var postBodyReplacementValidationResult = ValidateInputReplacements(PostBody, "the post body");
            if (!string.IsNullOrEmpty(postBodyReplacementValidationResult))
            {
                bool cancel = false;
                ErrorSupport.FireErrorWithArgs(GenericError, out cancel, postBodyReplacementValidationResult);
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            var headers = ListToXmlSerializer.DeserializeListObject<Header>(Headers);

            foreach (var header in headers)
            {
                // The area text names the header, e.g. "'Accept' header", so the error message
                // says which header holds the bad reference.
                var headerReplacementValidation = ValidateInputReplacements(header.Value, string.Format(CultureInfo.InvariantCulture, "'{0}' header", header.Name));
                if (!string.IsNullOrEmpty(headerReplacementValidation))
                {
                    bool cancel = false;
                    ErrorSupport.FireErrorWithArgs(GenericError, out cancel, headerReplacementValidation);
                    return DTSValidationStatus.VS_NEEDSNEWMETADATA;
                }
            }

            return baseStatus;
        }

        /// <summary>
        /// Returns an empty string when every {{#id|name}} reference in value resolves to a
        /// selected input column by lineage ID or, failing that, by name; otherwise it returns one
        /// sentence per unresolved reference, joined with no separator. Null or empty input is
        /// returned as is, which callers treat as valid. Unlike RenameReplacementColumn, this does
        /// not consult virtual input columns, so a reference to an unselected column fails here.
        /// </summary>
        private string ValidateInputReplacements(string value, string areaBeingUsed)
        {
            if (string.IsNullOrEmpty(value))
            {
                return value;
            }

            var pathReplacementRegex = new Regex(@"\{\{#([0-9]+)\|([a-zA-Z0-9\.\-_@$\s\[\]]+)\}\}", RegexOptions.IgnoreCase);
            var pathInputColumnMatches = pathReplacementRegex.Matches(value);
            var sb = new StringBuilder(100);

            foreach (Match pathInputColumnMatch in pathInputColumnMatches)
            {
                var lineageId = Convert.ToInt32(pathInputColumnMatch.Groups[1].Value, CultureInfo.InvariantCulture);
                var columnName = pathInputColumnMatch.Groups[2].Value;

                IDTSInputColumn100 inputColumn = null;

                try
                {
                    inputColumn = ComponentMetaData.InputCollection[0].InputColumnCollection
                        .GetInputColumnByLineageID(lineageId);
                }
                catch
                {
                    //Could not find input column
                }

                if (inputColumn == null)
                {
                    try
                    {
                        inputColumn = ComponentMetaData.InputCollection[0].InputColumnCollection
                            .GetInputColumnByName(null, columnName);
                    }
                    catch
                    {
                        //could not find input column by name
                    }
                }

                if (inputColumn == null)
                {
                    sb.AppendFormat("Could not find column named '{0}' being used in '{1}'.", columnName, areaBeingUsed);
                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// Builds the shape the rest of the class indexes into: runtime connection
        /// "RestConnection", the custom properties, one input, output 0 for responses, and output 1
        /// as the error output with its three columns.
        /// </summary>
        protected override void SetupComponent()
        {
            ComponentMetaData.UsesDispositions = true;
            ComponentMetaData.Description = "TF REST Destination";
            ComponentMetaData.ContactInfo = "TF REST Destination;Example Vendor, Inc; Task Factory (c) 2009 - 2016 Example Vendor, Inc; http://www.vendor.example;support@vendor.example";

            var speedBumpRuntimeConnection = ComponentMetaData.RuntimeConnectionCollection.New();
            speedBumpRuntimeConnection.Name = "RestConnection";
            speedBumpRuntimeConnection.Description = "REST Connection";
            this.CreateCustomProperties();

            IDTSInput100 input = ComponentMetaData.InputCollection.New();
            input.Name = "REST Destination Input";
            // HasSideEffects keeps the component in the data flow even when nothing downstream
            // uses its outputs.
            input.HasSideEffects = true;
            input.ExternalMetadataColumnCollection.IsUsed = false;
            input.ErrorOrTruncationOperation = "Insert";
            // The default row disposition fails the component; SetupForExecute passes it to the
            // handler.
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent;

            var executionResult = ComponentMetaData.OutputCollection.New();
            executionResult.Name = "REST Destination Response Output";
            // Synchronous with the input, so its columns are added to the input buffer; exclusion
            // group 1 means rows reach this output only when directed to it.
            executionResult.SynchronousInputID = input.ID;
            executionResult.ExclusionGroup = 1;

            var executionResults = executionResult.OutputColumnCollection.New();
            executionResults.Name = "ExecutionResults";
            executionResults.SetDataTypeProperties(DataType.DT_NTEXT, 0, 0, 0, 0);

            // Added second, so it becomes OutputCollection[1], which the following lines and
            // SetupForExecute rely on.
            this.AddErrorOutput("REST Destination Error Output", input.ID, 1);

            var httpErrorCode = ComponentMetaData.OutputCollection[1].OutputColumnCollection.New();
            httpErrorCode.Name = "Http Error Code";
            httpErrorCode.SetDataTypeProperties(DataType.DT_I4, 0, 0, 0, 0);

            var httpErrorCodeDescription = ComponentMetaData.OutputCollection[1].OutputColumnCollection.New();
            httpErrorCodeDescription.Name = "Http Error Code Description";
            // Holds at most 1024 characters.
            httpErrorCodeDescription.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);

            var errorResponse = ComponentMetaData.OutputCollection[1].OutputColumnCollection.New();
            errorResponse.Name = "Error Response";
            errorResponse.SetDataTypeProperties(DataType.DT_NTEXT, 0, 0, 0, 0);
        }

        /// <summary>
        /// End Point, Post Body and Headers are marked ContainsID because they hold #lineageId
        /// references, which SSIS remaps when lineage IDs change.
        /// </summary>
        private void CreateCustomProperties()
        {
            this.CreateCustomProperty("End Point", "The endpoint url", string.Empty).ContainsID = true;
            this.CreateCustomProperty("Post Body", "The body of the request", string.Empty).ContainsID = true;
            this.CreateCustomProperty("Content Type", "The content-type header value", string.Empty);
            this.CreateCustomProperty("Execution Timeout", "The number of seconds to wait before stopping execution of the REST execution", 0);
            this.CreateCustomProperty("Number Of Retries", "The number of times to retry before failing the component", 0);
            this.CreateCustomProperty("Valid Status Codes", "Pipe delimited valid status codes (e.g. 200|405)", "200");
            // TypeConverter names the enum type, so the property is edited as a choice of
            // WebRequestMethod values.
            this.CreateCustomProperty("Http Method", "The Http Method used to send the content to the REST endpoint", WebRequestMethod.POST).TypeConverter = typeof(WebRequestMethod).AssemblyQualifiedName;
            this.CreateCustomProperty("Headers", "Headers to include in the REST destination execution", string.Empty).ContainsID = true;
        }

        /// <summary>
        /// Empty overrides: no extra work or checks run when input columns are selected or their
        /// usage changes.
        /// </summary>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
            
        }

        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
            
        }

        /// <summary>
        /// Skips the end-of-rowset buffer entirely; any other buffer is wrapped and handed to the
        /// handler built in SetupForExecute.
        /// </summary>
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            if (buffer.EndOfRowset)
            {
                return;
            }

            var bufferWrapper = new PipelineBufferWrapper(buffer);

            try
            {
                _handler.HandleBuffer(bufferWrapper);
            }
            catch (Exception ex)
            {
                // An exception escaping the handler is fired with its message as an error and
                // rethrown as ProcessInputFailedError, failing the component.
                bool cancel;
                ErrorSupport.FireErrorWithArgs(GenericError, out cancel, ex.Message);
                throw new PipelineComponentHResultException(ProcessInputFailedError);
            }
        }

        /// <summary>
        /// Nothing is done when the input ends.
        /// </summary>
        protected override void FinalizeInput(int inputId)
        {
          
        }

        /// <summary>
        /// Compares CurrentVersion from the class attribute with the version stored in the package
        /// metadata. A package below version 1 gains the Number Of Retries property, and any
        /// package whose version differs is then stamped as current. For example, version 0 gets
        /// the property and becomes 2, while version 1 only becomes 2.
        /// </summary>
        protected override void UpgradeComponent(int version)
        {
            var attr = (DtsPipelineComponentAttribute)Attribute.GetCustomAttribute(GetType(), typeof(DtsPipelineComponentAttribute), false);
            int currentVersion = attr.CurrentVersion;
            int metadataVersion = ComponentMetaData.Version;

            if (currentVersion != metadataVersion)
            {
                if (metadataVersion < 1)
                {
                    this.CreateCustomProperty("Number Of Retries", "The number of times to retry before failing the component", 0);
                }

                ComponentMetaData.Version = currentVersion;
            }
        }

        public void Close()
        {
        }

        /// <summary>
        /// The finalizer passes false, so Close is called only through Dispose().
        /// </summary>
        ~RestDestination()
        {
            this.Dispose(false);
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        private void Dispose(bool disposing)
        {
            if (disposing)
            {
                Close();
            }
        }
    }
}
