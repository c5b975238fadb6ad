/*
 * Implements an SSIS data flow destination that sends incoming rows to a REST endpoint through a
 * REST connection manager, with a synchronous response output and an error output. At design time
 * SetupComponent creates the input, both outputs and the custom properties. Validate checks the
 * {{#id|name}} column references held in the endpoint, post body and headers, and
 * ReinitializeMetaData rewrites those references when columns change. At run time
 * AcquireConnections must store the connection before SetupForExecute resolves buffer indexes,
 * passes the endpoint, post body and header values through ReplaceVariableValue, and builds a
 * RestDestinationBufferHandler, which ProcessBuffer then feeds one buffer at a time. A cookie
 * container kept in an optional package variable is handed to the handler before each buffer and
 * written back after it.
 */
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.Common.Rest;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using IRestConnection = GarbeNix.TaskFactory.ConnectionManagers.RestConnection.IRestConnection;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Net;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;

namespace GarbeNix.TaskFactory.Components.Destinations.Rest
{
    /// <summary>
    /// CurrentVersion here is the value UpgradeComponent reads back and stamps onto older metadata,
    /// so raising it needs a matching upgrade step there.
    /// </summary>
    [ComVisible(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [DtsPipelineComponent(DisplayName = "TF REST Destination",
        IconResource = "GarbeNix.TaskFactory.Components.Resources.RestDestination.ico",
        ComponentType = ComponentType.DestinationAdapter,
        CurrentVersion = 3,
        UITypeName =
            "GarbeNix.TaskFactory.Components.UI.Destinations.Rest.RestDestinationUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
        LocalizationType = typeof(RestDestination))]
    public class RestDestination : ComponentBase, IDisposable
    {
        #region Fields
        /// <summary>
        /// Set only by AcquireConnections; SetupForExecute dereferences it, so AcquireConnections
        /// must have run first or a NullReferenceException follows.
        /// </summary>
        private IRestConnection _connection;
        /// <summary>
        /// Endpoint after ReplaceVariableValue, computed once per execution in SetupForExecute and
        /// passed to the buffer handler.
        /// </summary>
        private string _endpoint;
        /// <summary>
        /// Post body after XML unescaping and ReplaceVariableValue, computed once in
        /// SetupForExecute.
        /// </summary>
        private string _postBody = null;
        /// <summary>
        /// Maps each selected input column's lineage ID to its column index in the input buffer;
        /// filled by InitializeColumns, where Add throws on a duplicate lineage ID.
        /// </summary>
        private Dictionary<int, int> _columns;
        /// <summary>
        /// Buffer indexes of the response and error output columns; both outputs are synchronous
        /// with the input, so their columns live in the input buffer.
        /// </summary>
        private OutputBufferIndexes _indexes;
        /// <summary>
        /// Does the per-buffer work; built in SetupForExecute and used by ProcessBuffer.
        /// </summary>
        private RestDestinationBufferHandler _bufferHandler;
        /// <summary>
        /// Stays null when no cookie variable is configured, which makes ProcessBuffer skip writing
        /// cookies back.
        /// </summary>
        IDTSVariable100 _cookieContainerVariable;

        #endregion


        #region Get Property Values

        /// <summary>
        ///     gets the end point uri
        /// </summary>
        private string EndPoint =>
            GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "End Point",
                string.Empty);


        /// <summary>
        ///     Gets the HttpMethod to use
        /// </summary>
        private ConnectionManagers.Enums.WebRequestMethod HttpMethod =>
            (ConnectionManagers.Enums.WebRequestMethod)
            GetCustomPropertyValueInCollection(
                ComponentMetaData.CustomPropertyCollection, "Http Method", (int)ConnectionManagers.Enums.WebRequestMethod.Post);

        /// <summary>
        ///     Gets the value for the post body
        /// </summary>
        private string PostBody => Common.UnescapeXml(GetCustomPropertyValueInCollection(
            ComponentMetaData.CustomPropertyCollection, "Post Body", string.Empty));

        /// <summary>
        ///     gets the headers to send to the end point
        /// </summary>
        private string Headers => GetCustomPropertyValueInCollection(
            ComponentMetaData.CustomPropertyCollection, "Headers", string.Empty);

        /// <summary>
        ///     gets the valid http status codes
        /// </summary>
        private string ValidStatusCodes => GetCustomPropertyValueInCollection(
            ComponentMetaData.CustomPropertyCollection, "Valid Status Codes", "200");

        /// <summary>
        ///     gets the cookie container variable
        /// </summary>
        private string CookieContainerVariable => GetCustomPropertyValueInCollection(
            ComponentMetaData.CustomPropertyCollection, "Cookies Container Variable", string.Empty);

        /// <summary>
        ///     gets the timeout setting
        /// </summary>
        private int ExecutionTimeout => GetCustomPropertyValueInCollection(
            ComponentMetaData.CustomPropertyCollection, "Execution Timeout", 0);

        /// <summary>
        ///     gets the number of retries
        /// </summary>
        private int NumberOfRetries => GetCustomPropertyValueInCollection(
            ComponentMetaData.CustomPropertyCollection, "Number Of Retries", 0);

        /// <summary>
        ///     Gets the content type value
        /// </summary>
        private string ContentType => GetCustomPropertyValueInCollection(
            ComponentMetaData.CustomPropertyCollection, "Content Type", "application/json");


        #endregion


        #region SetupForExecute
        /// <summary>
        /// Prepares run-time state in dependency order: output column indexes, the substituted
        /// endpoint, headers and body, status codes, the input column map, the cookie variable and
        /// the connection timeout, and finally the buffer handler that takes all of them.
        /// </summary>
        protected override void SetupForExecute()
        {
            _indexes = new OutputBufferIndexes();

            // Each index lookup sits in its own try, so a column that cannot be found leaves only
            // that index unset instead of stopping execution; the names looked up must match those
            // created in SetupComponent.
            try
            {
                // Output 0 is the response output, created in SetupComponent before the error
                // output, so the error columns below are looked up on output 1.
                _indexes.ExecutionResultsIndex = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer,
                    ComponentMetaData.OutputCollection[0].OutputColumnCollection["ExecutionResults"].LineageID);
            }
            catch
            {
                //fall through
            }

            try
            {
                _indexes.HttpErrorCodeIndex = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer,
                    ComponentMetaData.OutputCollection[1].OutputColumnCollection["Http Error Code"].LineageID);
            }
            catch
            {
                //fall through
            }

            try
            {
                _indexes.HttpErrorCodeDescriptionIndex = BufferManager.FindColumnByLineageID(
                    ComponentMetaData.InputCollection[0].Buffer, ComponentMetaData.OutputCollection[1].OutputColumnCollection["Http Error Code Description"].LineageID);
            }
            catch
            {
                //fall through
            }

            try
            {
                _indexes.ErrorResponseIndex = BufferManager.FindColumnByLineageID(
                    ComponentMetaData.InputCollection[0].Buffer, ComponentMetaData.OutputCollection[1].OutputColumnCollection["Error Response"].LineageID);
            }
            catch
            {
                //fall through
            }

            // Substitution happens once here, and the handler receives the resulting string rather
            // than the raw property.
            _endpoint = ReplaceVariableValue(EndPoint, false);

            // Headers are stored as a serialized list; ForEach with ReplaceHeaderValues rewrites
            // each Header's Value in place, so the same list carries the substituted values into
            // the handler.
            var headers = ListToXmlSerializer.DeserializeListObject<Header>(Headers);
            headers.ForEach(ReplaceHeaderValues);

            // PostBody is XML-unescaped before the substitution runs.
            _postBody = ReplaceVariableValue(PostBody, false);

            var codes = GetValidStatusCodes();

            InitializeColumns();

            // A COMException from the lookup is rethrown with the variable's name in the message,
            // so a wrong name is reported clearly.
            if (!string.IsNullOrEmpty(CookieContainerVariable))
            {
                try
                {
                    _cookieContainerVariable = GetVariable(CookieContainerVariable);
                }
                catch (COMException ce)
                {
                    throw new COMException($"Could not get variable '{CookieContainerVariable}'. Error was '{ce.Message}'");
                }
            }

            //now set execution timemot
            _connection.ExecutionTimeout = ExecutionTimeout;

            // Receives everything resolved above plus the IDs of both outputs, the input's error
            // row disposition and the retry count.
            _bufferHandler = new RestDestinationBufferHandler(_connection, _columns, _endpoint, headers,
                _postBody, HttpMethod, ContentType,
                _indexes, ComponentMetaData.OutputCollection[0].ID, ComponentMetaData.OutputCollection[1].ID, codes,
                ComponentMetaData.InputCollection[0].ErrorRowDisposition, NumberOfRetries);

            // Handler debug messages are forwarded as information events only when DebugMode is
            // set.
            if (DebugMode) _bufferHandler.DebugInfo += DebugInfo;
        }

        /// <summary>
        /// Parses the pipe-delimited Valid Status Codes property. An empty value yields {200};
        /// otherwise non-numeric parts are skipped, so "200|abc|405" gives {200, 405}, while "abc"
        /// alone gives an empty array rather than the default.
        /// </summary>
        private int[] GetValidStatusCodes()
        {
            var codes = new List<int>();
            if (string.IsNullOrEmpty(ValidStatusCodes))
                return new[] {200};

            foreach (var code in ValidStatusCodes.Split(new[] { '|' }))
            {
                int currentCode;
                if (int.TryParse(code, out currentCode))
                {
                    codes.Add(currentCode);
                }
            }

            return codes.ToArray();
        }


        /// <summary>
        /// Builds _columns from InputInfos, resolving each column's lineage ID to its index in the
        /// buffer of the runtime input with the same ID.
        /// </summary>
        private void InitializeColumns()
        {
            _columns = new Dictionary<int, int>();

            foreach (var inputInfo in InputInfos.Values)
            {
                var runTimeInput = ComponentMetaData.InputCollection.GetObjectByID(inputInfo.Id);

                foreach (var info in inputInfo.ColumnInfos.Values)
                {
                    var index = BufferManager.FindColumnByLineageID(runTimeInput.Buffer, info.LineageId);
                    _columns.Add(info.LineageId, index);
                }
            }
        }
        #endregion

        /// <summary>
        /// Resolves the runtime connection named RestConnection and stores the acquired object as
        /// the IRestConnection that SetupForExecute and the handler use. Each failure fires an
        /// error event and then throws, so execution stops here.
        /// </summary>
        public override void AcquireConnections(object transaction)
        {
            IDTSRuntimeConnection100 runTimeConnection;

            try
            {
                // The indexer throws when no connection has that name, and the catch turns this
                // into an error event.
                runTimeConnection = ComponentMetaData.RuntimeConnectionCollection["RestConnection"];
            }
            catch (Exception)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1071611878, out cancel, "RestConnection");
                throw new PipelineComponentHResultException(-1071611878);
            }

            var connMgr = runTimeConnection.ConnectionManager;
            if (connMgr == null)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1071611877, out cancel, runTimeConnection.ConnectionManagerID);
                throw new PipelineComponentHResultException(-1071611877);
            }

            try
            {
                // A connection manager of another kind makes this cast throw, which the catch
                // reports with the exception's message.
                _connection = (IRestConnection)connMgr.AcquireConnection(null);
            }
            catch (Exception exception)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, exception.Message);
                throw new PipelineComponentHResultException(-1071611876);
            }
        }
        #region Reinitialize

        /// <summary>
        /// Rewrites the column references in the endpoint, post body and headers so they name
        /// existing columns, then lets the base class reinitialize the rest.
        /// </summary>
        public override void ReinitializeMetaData()
        {
            ComponentMetaData.CustomPropertyCollection["End Point"].Value = FixDataFlowValueReferences(EndPoint);
            // Reads the raw stored post body rather than PostBody, so the value written back keeps
            // its stored XML-escaped form instead of the unescaped text.
            ComponentMetaData.CustomPropertyCollection["Post Body"].Value = FixDataFlowValueReferences(GetCustomPropertyValueInCollection(
                ComponentMetaData.CustomPropertyCollection, "Post Body", string.Empty));
            // Headers is processed as its serialized text, so references inside header values are
            // fixed without deserializing the list.
            ComponentMetaData.CustomPropertyCollection["Headers"].Value = FixDataFlowValueReferences(Headers);
            base.ReinitializeMetaData();
        }

        /// <summary>
        /// Resolves each {{#lineageId|columnName}} reference in order: selected input column by ID,
        /// then by name, then virtual column by ID, then virtual column by name. A virtual hit is
        /// added to the input as read-only. References matching by ID and name stay as they are;
        /// others are rewritten to the found column or marked COULD_NOT_FIND_COLUMN_.
        /// </summary>
        private string FixDataFlowValueReferences(string value)
        {
            string returnValue = value;

            // The name group allows letters, digits, whitespace and . - _ @ $ [ ]; a reference
            // whose name has any other character does not match and is left untouched.
            Regex regex = new Regex(@"\{\{#([0-9]+)\|([a-zA-Z0-9\.\-_@$\s\[\]]+)\}\}", RegexOptions.IgnoreCase);
            foreach (Match match in regex.Matches(value))
            {
                int id = System.Convert.ToInt32(match.Groups[1].Value, CultureInfo.InvariantCulture);
                string columnName = match.Groups[2].Value;

                IDTSVirtualInput100 virtInput = ComponentMetaData.InputCollection[0].GetVirtualInput();

                IDTSInputColumn100 inputColumn = null;
                try
                {
                    // These collection lookups throw rather than return null when nothing matches,
                    // so the empty catches leave inputColumn null for the next step.
                    inputColumn = ComponentMetaData.InputCollection[0].InputColumnCollection.GetInputColumnByLineageID(id);
                }
                catch { }

                if (inputColumn == null)
                {
                    try
                    {
                        inputColumn = ComponentMetaData.InputCollection[0].InputColumnCollection.GetInputColumnByName(null, columnName);
                    }
                    catch { }
                }


                if (inputColumn == null)
                {
                    IDTSVirtualInputColumn100 virtInputColumn = null;
                    try
                    {
                        virtInputColumn = virtInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(id);
                    }
                    catch { }

                    if (virtInputColumn != null)
                    {
                        // SetUsageType selects the virtual column as read-only, adding it to the
                        // input so later passes find it in the input column collection.
                        inputColumn = SetUsageType(ComponentMetaData.InputCollection[0].ID, virtInput, id,
                            DTSUsageType.UT_READONLY);
                    }
                }

                if (inputColumn == null)
                {
                    IDTSVirtualInputColumn100 virtInputColumn = null;

                    try
                    {
                        virtInputColumn = virtInput.VirtualInputColumnCollection.GetVirtualInputColumnByName(null, columnName);
                    }
                    catch { }

                    if (virtInputColumn != null)
                    {
                        // The virtual column was found by name, so SetUsageType is passed that
                        // column's lineage ID.
                        inputColumn = SetUsageType(ComponentMetaData.InputCollection[0].ID, virtInput, virtInputColumn.LineageID,
                            DTSUsageType.UT_READONLY);
                    }

                }

                // Found under the same ID with a name equal ignoring case: the reference is
                // current and stays unchanged.
                if (inputColumn != null && inputColumn.LineageID == id)
                {
                    if (string.Compare(inputColumn.Name, columnName, StringComparison.OrdinalIgnoreCase) == 0)
                        continue;
                }

                if (inputColumn != null)
                {
                    // When the column was renamed, or found by name under a new lineage ID, the
                    // reference is rewritten with the column's current ID and name. For example,
                    // {{#42|OldName}} becomes {{#42|NewName}}. match.Value is replaced as literal
                    // text, so characters the name may contain, such as '$', '|', '.', '[' and
                    // ']', need no escaping.
                    returnValue = returnValue.Replace(match.Value,
                        string.Format(CultureInfo.InvariantCulture, "{{{{#{0}|{1}}}}}", inputColumn.LineageID, inputColumn.Name));
                    continue;
                }

                // A reference that does not resolve is marked COULD_NOT_FIND_COLUMN_. Validate
                // then reports it as missing on the next pass, because that name no longer exists.
                returnValue = returnValue.Replace(match.Value,
                    string.Format(CultureInfo.InvariantCulture, "{{{{#{0}|COULD_NOT_FIND_COLUMN_{1}}}}}", id, columnName));
            }

            return returnValue;
        }
        #endregion


        /// <summary>
        /// Checks structure first and column references second. Structural problems return
        /// VS_ISCORRUPT, while the first unresolved reference fires an error and returns
        /// VS_NEEDSNEWMETADATA, which leads the designer to call ReinitializeMetaData.
        /// </summary>
        public override DTSValidationStatus Validate()
        {
            Licensing.CheckLicense("IsRestDestinationEnabled");
            DTSValidationStatus status = base.Validate();

            // A corrupt base result is returned as is; any other base status is kept and returned
            // at the end unless a later check fails.
            if (status == DTSValidationStatus.VS_ISCORRUPT)
                return status;

            // ReSharper disable once PossibleNullReferenceException
            if (ComponentMetaData.InputCollection.Count != 1)
                return DTSValidationStatus.VS_ISCORRUPT;

            // ReSharper disable once PossibleNullReferenceException
            if (ComponentMetaData.OutputCollection.Count != 2)
                return DTSValidationStatus.VS_ISCORRUPT;

            // SetupComponent turns UsesDispositions on, so metadata without it counts as corrupt.
            if (!ComponentMetaData.UsesDispositions)
            {
                bool cancel;
                ErrorSupport.FireError(-1073450961, out cancel);

                return DTSValidationStatus.VS_ISCORRUPT;
            }

            // The endpoint is checked as stored, before variable substitution.
            var missingColumn = ValidateDataFlowColumnReference(EndPoint, "the endpoint url");
            if (!string.IsNullOrEmpty(missingColumn))
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, missingColumn);
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            // The post body is checked after XML unescaping, the same text SetupForExecute works
            // from.
            missingColumn = ValidateDataFlowColumnReference(PostBody, "the post body");
            if (!string.IsNullOrEmpty(missingColumn))
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, missingColumn);
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            var headers = ListToXmlSerializer.DeserializeListObject<Header>(Headers);
            foreach (var header in headers)
            {
                // The area text names the header, so the message states which header holds the
                // missing reference.
                missingColumn = ValidateDataFlowColumnReference(header.Value, string.Format(CultureInfo.InvariantCulture, "'{0}' header", header.Name));

                if (!string.IsNullOrEmpty(missingColumn))
                {
                    bool cancel;
                    ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, missingColumn);
                    return DTSValidationStatus.VS_NEEDSNEWMETADATA;
                }
            }
            return status;
        }


        /// <summary>
        /// Returns an empty string when every reference in value resolves to a selected input
        /// column by ID or by name, and otherwise the not-found messages joined together; null or
        /// empty input is returned unchanged, which callers treat as no error. Unlike
        /// FixDataFlowValueReferences it ignores the virtual input, so an unselected column counts
        /// as missing.
        /// </summary>
        private string ValidateDataFlowColumnReference(string value, string area)
        {
            if (string.IsNullOrEmpty(value))
                return value;

            Regex regex = new Regex(@"\{\{#([0-9]+)\|([a-zA-Z0-9\.\-_@$\s\[\]]+)\}\}", RegexOptions.IgnoreCase);
            var matches = regex.Matches(value);
            var messages = new StringBuilder(100);
            foreach (Match match in matches)
            {
                int id = Convert.ToInt32(match.Groups[1].Value, CultureInfo.InvariantCulture);
                string columnName = match.Groups[2].Value;

                IDTSInputColumn100 inputColumn = null;
                try
                {
                    inputColumn = ComponentMetaData.InputCollection[0].InputColumnCollection.GetInputColumnByLineageID(id);
                }
                catch { }

                if (inputColumn == null)
                {
                    try
                    {
                        inputColumn = ComponentMetaData.InputCollection[0].InputColumnCollection.GetInputColumnByName(null, columnName);
                    }
                    catch { }
                }

                if (inputColumn == null)
                {
                    // Messages are appended with no separator, so several missing columns end up
                    // in one string.
                    messages.AppendFormat("Could not find column named '{0}' being used in '{1}'.", columnName, area);
                }
            }
            return messages.ToString();
        }


        #region Initialize Metadata
        protected override string InitialName => "TF REST Destination";

        protected override string InitialDescription => "Sends data to a rest endpoint.";

        /// <summary>
        /// Builds the design-time metadata. The names set here are the ones AcquireConnections and
        /// SetupForExecute look up later, so renaming one needs the same change there.
        /// </summary>
        protected override void SetupComponent()
        {
            ComponentMetaData.UsesDispositions = true;

            ComponentMetaData.Description = "TF REST Destination";
            ComponentMetaData.ContactInfo = "TF REST Destination;Example Vendor, Inc; Task Factory (c) " + DateTime.Now.Year +
                                            " Example Vendor, Inc; http://www.vendor.example;support@vendor.example";

            // The name RestConnection is the key AcquireConnections uses to find this connection.
            var runTimeConnection = ComponentMetaData.RuntimeConnectionCollection.New();
            runTimeConnection.Name = "RestConnection";
            runTimeConnection.Description = "REST Connection";

            AddProperties();

            // now set up the actual input
            var input = ComponentMetaData.InputCollection.New();
            input.Name = "REST Destination Input";

            // this component has side effects
            input.HasSideEffects = true;

            input.ExternalMetadataColumnCollection.IsUsed = false;

            input.ErrorOrTruncationOperation = "Insert";
            // Failed rows are redirected to the error output by default.
            input.ErrorRowDisposition = DTSRowDisposition.RD_RedirectRow;


            var output = ComponentMetaData.OutputCollection.New();
            output.Name = "REST Destination Response Output";
            // SynchronousInputID makes this output synchronous: its rows are the input rows and
            // its column shares the input buffer, which is why SetupForExecute searches the input
            // buffer for output columns.
            output.SynchronousInputID = input.ID;
            output.ExclusionGroup = 1; // set the exclusion so that one output can not go to both rows

            var outputColumn = output.OutputColumnCollection.New();
            outputColumn.Name = "ExecutionResults";
            // Length 0 with DT_NTEXT makes the column unbounded text, so responses of any length
            // fit.
            outputColumn.SetDataTypeProperties(DataType.DT_NTEXT, 0, 0, 0, 0);

            // The error output becomes OutputCollection[1], and the three columns below are added
            // to it through that index.
            AddErrorOutput("REST Destination Error Output", input.ID, 1);

            // ReSharper disable once PossibleNullReferenceException
            var httpErrorCodeOutputColumn = ComponentMetaData.OutputCollection[1].OutputColumnCollection.New();
            httpErrorCodeOutputColumn.Name = "Http Error Code";
            httpErrorCodeOutputColumn.SetDataTypeProperties(DataType.DT_I4, 0, 0, 0, 0);

            // ReSharper disable once PossibleNullReferenceException
            var httpErrorDescriptionOutputColumn = ComponentMetaData.OutputCollection[1].OutputColumnCollection.New();
            httpErrorDescriptionOutputColumn.Name = "Http Error Code Description";
            // The description is capped at 1024 characters, while the error response body below is
            // unbounded text.
            httpErrorDescriptionOutputColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);

            // ReSharper disable once PossibleNullReferenceException
            var errorResponseOutputColumn = ComponentMetaData.OutputCollection[1].OutputColumnCollection.New();
            errorResponseOutputColumn.Name = "Error Response";
            errorResponseOutputColumn.SetDataTypeProperties(DataType.DT_NTEXT, 0, 0, 0, 0);
        }

        /// <summary>
        /// Creates all custom properties. End Point, Post Body and Headers are flagged ContainsID
        /// because their text can hold lineage-ID references.
        /// </summary>
        private void AddProperties()
        {
            this.CreateCustomProperty("End Point", "The endpoint url", string.Empty, string.Empty, true).ContainsID = true;
            this.CreateCustomProperty("Post Body", "The body of the request", string.Empty, string.Empty, true).ContainsID = true;
            this.CreateCustomProperty("Content Type", "The content-type header value", string.Empty, string.Empty, true);
            this.CreateCustomProperty("Execution Timeout", "The number of seconds to wait before stopping execution of the REST execution", 0, string.Empty, true);
            this.CreateCustomProperty("Number Of Retries", "The number of times to retry before failing the component", 0, string.Empty, true);
            this.CreateCustomProperty("Valid Status Codes", "Pipe delimited valid status codes (e.g. 200|405)", "200", string.Empty, true);
            this.CreateCustomProperty("Cookies Container Variable", "The variable to track the cookies container.", string.Empty, string.Empty, true);

            // Stored as the WebRequestMethod enum with its type converter so the designer can
            // offer the method names; the HttpMethod getter casts the stored value to
            // ConnectionManagers.Enums.WebRequestMethod.
            var httpMethod = this.CreateCustomProperty("Http Method", "The Http Method used to send the content to the REST endpoint", WebRequestMethod.Post, string.Empty, true);
            httpMethod.TypeConverter = typeof(WebRequestMethod).AssemblyQualifiedName;

            this.CreateCustomProperty("Headers", "Headers to include in the REST destination execution", string.Empty, string.Empty, true).ContainsID = true;

        }


        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
            // nothing to post process
        }

        /// <summary>
        /// Any usage type is accepted for any column.
        /// </summary>
        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
            // nothing to validate here
        }

        #endregion

        /// <summary>
        /// Hands each data buffer to the buffer handler along with the cookie container, then
        /// stores the container, possibly updated by the handler, back in the variable so later
        /// buffers and anything else reading it share the cookies.
        /// </summary>
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            // IF this is the end of the rows, return...
            if (buffer.EndOfRowset)
                return;

            // Wrap the buffer for bufferhandler source
            IPipelineBufferWrapper buffWrapper = new PipelineBufferWrapper(buffer);

            // Send the wrapped buffer to the RowHandler
            try
            {
                // A missing variable, or one holding something other than a CookieContainer, gives
                // null here.
                var container = _cookieContainerVariable?.Value as CookieContainer;
                _bufferHandler.CookieContainer = container;
                _bufferHandler.HandleBuffer(buffWrapper);
                if (_cookieContainerVariable != null)
                {
                    _cookieContainerVariable.Value = _bufferHandler.CookieContainer;
                }
            }
            catch (Exception exception)
            {
                // Any handler failure fires an error with its message and throws an HRESULT
                // exception, failing the component; the cookie variable is not written back in
                // that case.
                bool fail;
                ErrorSupport.FireErrorWithArgs(-1073548540, out fail, exception.Message);
                throw new PipelineComponentHResultException(-1071607563);
            }

        }

        protected override void FinalizeInput(int inputId)
        {
            // nothing to finalize here
        }


        /// <summary>
        /// Brings older metadata up to CurrentVersion from the class attribute by adding each
        /// property introduced since the stored version. The checks are cumulative: version 1
        /// metadata gains both properties, version 2 only the cookie variable, and then Version is
        /// set to 3.
        /// </summary>
        protected override void UpgradeComponent(int version)
        {
            var currentVersion = ((DtsPipelineComponentAttribute)Attribute.GetCustomAttribute(GetType(),
                typeof(DtsPipelineComponentAttribute), false)).CurrentVersion;
            var metaDataVersion = ComponentMetaData.Version;

            if (currentVersion == metaDataVersion) return;

            if (metaDataVersion <= 1)
            {
                this.CreateCustomProperty("Number Of Retries", "The number of times to retry before failing the component", 0, string.Empty, true);
            }

            if (metaDataVersion <= 2)
            {
                this.CreateCustomProperty("Cookies Container Variable", "The variable to track the cookies container.", string.Empty, string.Empty, true);
            }

            ComponentMetaData.Version = currentVersion;
        }

        #region Close

        /// <summary>
        ///     Called from SSIS Engine when the task is completed
        /// </summary>
        public void Close()
        {
        }

        #endregion
        

        #region IDisposable
        /// <summary>
        /// Dispose(false) returns at once, so finalization does no work.
        /// </summary>
        ~RestDestination()
        {
            Dispose(false);
        }

        /// <summary>
        ///     Explicit dispose call from SSIS
        /// </summary>
        public void Dispose()
        {
            // clean up code for components should go here
            // use this to dispose of things like network connections and file resources
            // DON'T use it to close ADO.NET connections because that isn't the correct behavior for SSIS packages
            // ADO.NET connection lifetimes should be managed via SSIS

            Dispose(true);
            // Stops the finalizer from running once disposal has been done explicitly.
            GC.SuppressFinalize(this);
        }


        /// <summary>
        /// Only an explicit Dispose call reaches Close.
        /// </summary>
        private void Dispose(bool disposing)
        {
            if (!disposing) return;

            Close();
        }


        #endregion


        /// <summary>
        /// Used with List.ForEach; it changes the Header object itself, which is how the
        /// substituted values reach the list passed to the handler.
        /// </summary>
        private void ReplaceHeaderValues(Header header)
        {
            header.Value = ReplaceVariableValue(header.Value, false);
        }

        /// <summary>
        /// Event target for the handler's DebugInfo in debug mode; reports each message as an
        /// information event under the component's name.
        /// </summary>
        private void DebugInfo(string info)
        {
            FireInformation(0, ComponentMetaData.Name, info);
        }
    }
}
