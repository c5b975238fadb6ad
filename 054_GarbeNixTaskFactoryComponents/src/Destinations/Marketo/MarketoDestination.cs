/*
 * Sends rows from an SSIS data flow to the Marketo REST API in batches. Each row is then routed to
 * a success output or an error output, based on Marketo's result for that record. At design time
 * the component validates its properties, and when metadata is reinitialized it calls a describe
 * endpoint on the acquired REST connection to rebuild the external columns that input columns can
 * be mapped to. At run time SetupForExecute caches property values and buffer column indexes into
 * fields, and ProcessBuffer gathers rows into dictionaries until a batch is full.
 * SendDataToMarketo posts the JSON built from each batch and hands the response back for per-row
 * handling, which moves the buffer cursor back over the rows just sent. That handling needs one
 * result entry per sent row, in the same order, and it needs AcquireConnections to have stored a
 * connection first.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Web;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using GarbeNix.TaskFactory.ConnectionManagers.Enums;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;

namespace GarbeNix.TaskFactory.Components.Destinations.Marketo
{
    /// <summary>
    /// Destination adapter registered for the pipeline designer with a custom UI type; the
    /// CurrentVersion in this attribute is the number UpgradeComponent compares the saved metadata
    /// version against.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [System.Runtime.InteropServices.ComVisible(false)]
    [DtsPipelineComponent(DisplayName = "TF Marketo Destination",
        ComponentType = ComponentType.DestinationAdapter,
        IconResource = "GarbeNix.TaskFactory.Components.Resources.MarketoDestination.ico",
        CurrentVersion = 2,
        LocalizationType = typeof(MarketoDestination),
        UITypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.Marketo.MarketoDestinationUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39")]
    public class MarketoDestination : ComponentBase
    {
        #region Private Fields

        /// <summary>
        /// Error codes passed to ErrorSupport and to PipelineComponentHResultException; the values
        /// are used as given.
        /// </summary>
        private const int ConnectionNotAssignedError = -1071611878;
        private const int ConnectionManagerNullError = -1071611877;
        private const int ConnectionAcquireError = -1071611876;
        private const int SystemExceptionError = -1073548540;
        private const int ComponentFailedError = -1071607559;
        private const int InvalidInputCountError = -1071636454;
        private const int InvalidOutputCountError = -1071636456;
        private const int ArgumentNullError = -1071636414;
        private const int BadPropertyError = -1071636447;
        /// <summary>
        /// Performance counter id passed to IncrementPipelinePerfCounter once per buffer, together
        /// with the number of rows sent from that buffer.
        /// </summary>
        private const uint RowsWrittenCounter = 103;

        /// <summary>
        /// Set by AcquireConnections and cleared by ReleaseConnections; ReinitializeMetaData reads
        /// the describe endpoint through it.
        /// </summary>
        private IRestConnection _connection;
        /// <summary>
        /// The same connection object seen through the posting interface; the as-cast leaves it
        /// null when the connection does not implement ICanPostData.
        /// </summary>
        private ICanPostData _connectionPostData;
        private MarketoDestinationJsonBuilder _jsonBuilder;
        /// <summary>
        /// Parallel arrays filled by SetupForExecute: entry i holds the external column name and
        /// the buffer index of the i-th mapped input column, so GetDictionaryRow can key each value
        /// by its destination field name.
        /// </summary>
        private string[] _mInputNames;
        private int[] _mInputIds;
        /// <summary>
        /// Overwritten by SetupForExecute from the Batch Size property, which Validate only accepts
        /// from 1 to 300.
        /// </summary>
        private int _batchSize = 300;
        private int _roundTripPauseInSeconds = 0;
        private string _action = string.Empty;
        private string _destinationObject = string.Empty;
        private string _destinationObjectEndPoint = string.Empty;
        /// <summary>
        /// Buffer indexes of the error output's Id and ErrorDescription columns; -1 means the
        /// lookup in SetupForExecute failed, and that column is then not written.
        /// </summary>
        private int _idIndex = -1;
        private int _errorIndex = -1;
        /// <summary>
        /// Output IDs and buffer column indexes resolved in SetupForExecute from output 0 (error)
        /// and output 1 (success).
        /// </summary>
        private int _errorOutputId = -1;
        private int _successOutputId = -1;
        private int _successOutputIndexColumnId = -1;
        private int _successStatusColumnIndex = -1;
        private int _successStatusMessageIndex = -1;

        #endregion Private Fields

        #region Public Methods

        /// <summary>
        /// Looks up the runtime connection by the name SetupComponent gave it, asks its connection
        /// manager for a connection, and keeps that connection for the rest of the run. Each
        /// failure fires an error through ErrorSupport and then throws, so the pipeline stops
        /// before any data is read.
        /// </summary>
        public override void AcquireConnections(object transaction)
        {
            _connection = null;
            IDTSRuntimeConnection100 runtimeConnection;
            try
            {
                // Indexing the collection by a name it does not contain throws, which is why a
                // missing connection is reported from the catch block rather than by a null check.
                runtimeConnection = ComponentMetaData.RuntimeConnectionCollection["MarketoConnection"];
            }
            catch (Exception)
            {
                bool r;
                ErrorSupport.FireErrorWithArgs(ConnectionNotAssignedError, out r, "MarketoConnection");
                throw new PipelineComponentHResultException(ConnectionNotAssignedError);
            }

            var connectionManager = runtimeConnection.ConnectionManager;
            if (connectionManager == null)
            {
                bool r;
                ErrorSupport.FireErrorWithArgs(ConnectionManagerNullError, out r, runtimeConnection.ConnectionManagerID);
                throw new PipelineComponentHResultException(ConnectionManagerNullError);
            }

            try
            {
                // The connection manager is expected to return an IRestConnection; any other type
                // makes the cast throw, and that is reported like any other acquire failure.
                _connection = (IRestConnection)connectionManager.AcquireConnection(null);
                _connectionPostData = _connection as ICanPostData;
            }
            catch (Exception e)
            {
                bool r;
                ErrorSupport.FireErrorWithArgs(SystemExceptionError, out r, e.Message);
                throw new PipelineComponentHResultException(ConnectionAcquireError);
            }
        }

        /// <summary>
        /// Hands the connection back to the same named connection manager it came from; clearing
        /// the field afterwards means a second call skips the release.
        /// </summary>
        public override void ReleaseConnections()
        {
            if (_connection != null)
            {
                ComponentMetaData.RuntimeConnectionCollection["MarketoConnection"].ConnectionManager.ReleaseConnection(_connection);
            }
            _connection = null;
        }

        /// <summary>
        /// Checks the license first, then adds this component's rules on top of the base status.
        /// Wrong input or output counts are structural and return VS_ISCORRUPT at once. Property
        /// problems only downgrade the status to VS_NEEDSNEWMETADATA and checking continues, so
        /// every bad property is reported in one pass. Any exception becomes a fired error and a
        /// component failure, with the full exception text only in debug mode.
        /// </summary>
        public override DTSValidationStatus Validate()
        {
            Licensing.CheckLicense("IsMarketoDestinationEnabled");

            try
            {
                var baseStatus = base.Validate();

                if (baseStatus != DTSValidationStatus.VS_ISCORRUPT)
                {
                    if (ComponentMetaData.InputCollection.Count != 1)
                    {
                        bool f = false;
                        ErrorSupport.FireErrorWithArgs(InvalidInputCountError, out f, 1);
                        return DTSValidationStatus.VS_ISCORRUPT;
                    }

                    // Two outputs are required because SetupForExecute treats index 0 as the error
                    // output and index 1 as the success output, the order in which SetupComponent
                    // creates them.
                    if (ComponentMetaData.OutputCollection.Count != 2)
                    {
                        bool f = false;
                        ErrorSupport.FireErrorWithArgs(InvalidOutputCountError, out f, 2);
                        return DTSValidationStatus.VS_ISCORRUPT;
                    }

                    if (string.IsNullOrEmpty(GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Destination Object", string.Empty)))
                    {
                        bool f = false;
                        ErrorSupport.FireErrorWithArgs(ArgumentNullError, out f, "DestinationObject");
                        baseStatus = DTSValidationStatus.VS_NEEDSNEWMETADATA;
                    }

                    if (string.IsNullOrEmpty(GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Destination Object Endpoint", string.Empty)))
                    {
                        bool f = false;
                        ErrorSupport.FireErrorWithArgs(BadPropertyError, out f, "DestinationObjectEndPoint");
                        baseStatus = DTSValidationStatus.VS_NEEDSNEWMETADATA;
                    }

                    // Batch Size must be between 1 and 300, and a missing property falls back to
                    // 300 and passes. For example, 0 or 301 fires BadPropertyError and forces new
                    // metadata.
                    var maxBatchSize = 300;
                    var batch = GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Batch Size", maxBatchSize);

                    if (batch <= 0 || batch > maxBatchSize)
                    {
                        bool f = false;
                        ErrorSupport.FireErrorWithArgs(BadPropertyError, out f, "BatchSize");
                        baseStatus = DTSValidationStatus.VS_NEEDSNEWMETADATA;
                    }

                    if (GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Round Trip Pause In Seconds", 0) < 0)
                    {
                        bool f = false;
                        ErrorSupport.FireErrorWithArgs(BadPropertyError, out f, "Round Trip Pause In Seconds");
                        baseStatus = DTSValidationStatus.VS_NEEDSNEWMETADATA;
                    }

                    // Reached as VS_ISVALID only when every earlier check passed. With external
                    // metadata validation on and no external columns yet, the component is
                    // reported as VS_ISBROKEN until ReinitializeMetaData has filled them.
                    if (baseStatus == DTSValidationStatus.VS_ISVALID &&
                        ComponentMetaData.ValidateExternalMetadata &&
                        ComponentMetaData.InputCollection[0].ExternalMetadataColumnCollection.Count == 0)
                    {
                        return DTSValidationStatus.VS_ISBROKEN;
                    }
                }

                return baseStatus;
            }
            catch (Exception e)
            {
                bool f;
                if (DebugMode)
                {
                    f = false;
                    ErrorSupport.FireErrorWithArgs(SystemExceptionError, out f, e.ToString());
                    ErrorSupport.FireErrorWithArgs(ComponentFailedError, out f, ComponentMetaData.IdentificationString);
                    throw new PipelineComponentHResultException(ComponentFailedError);
                }

                f = false;
                ErrorSupport.FireErrorWithArgs(SystemExceptionError, out f, e.Message);
                ErrorSupport.FireErrorWithArgs(ComponentFailedError, out f, ComponentMetaData.IdentificationString);
                throw new PipelineComponentHResultException(ComponentFailedError);
            }
        }

        /// <summary>
        /// Returns the input columns already mapped to an external column, in input collection
        /// order; an ExternalMetadataColumnID of 0 means unmapped. SetupForExecute relies on this
        /// order when it fills its parallel arrays.
        /// </summary>
        private List<IDTSInputColumn100> GetMappedInputColumns()
        {
            var columns = new List<IDTSInputColumn100>();
            foreach (IDTSInputColumn100 col in ComponentMetaData.InputCollection[0].InputColumnCollection)
            {
                if (col.ExternalMetadataColumnID > 0)
                {
                    columns.Add(col);
                }
            }
            return columns;
        }

        /// <summary>
        /// Rebuilds the external columns from the describe endpoint while keeping existing
        /// mappings. It returns without changes unless both the destination object and the describe
        /// endpoint are set, and it uses the connection stored by AcquireConnections.
        /// </summary>
        public override void ReinitializeMetaData()
        {
            base.ReinitializeMetaData();

            var field = GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Destination Object", string.Empty);
            var object_describe_endpoint = GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Destination Object Describe Endpoint", string.Empty);
            var object_describe_endpoint_root_json_path = GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Destination Object Describe Endpoint Root Json Path", "result");

            if (string.IsNullOrEmpty(field))
            {
                return;
            }

            if (string.IsNullOrEmpty(object_describe_endpoint))
            {
                return;
            }

            var mappedColumns = GetMappedInputColumns();
            var input = ComponentMetaData.InputCollection[0];
            // Mappings records each mapped input column's lineage ID against the name of its
            // external column. RemoveAll below deletes the external columns and their IDs, so
            // after the rebuild the names are looked up again and the input columns are pointed at
            // the new IDs.
            var Mappings = new Dictionary<int, string>();

            foreach (IDTSInputColumn100 col in mappedColumns)
            {
                if (col.ExternalMetadataColumnID > 0)
                {
                    var OutColumn = input.ExternalMetadataColumnCollection.FindObjectByID(col.ExternalMetadataColumnID);
                    Mappings.Add(col.LineageID, OutColumn.Name);
                }
            }

            ComponentMetaData.InputCollection[0].ExternalMetadataColumnCollection.RemoveAll();
            var list_fields_stream = _connection.GetStringFromEndPoint(object_describe_endpoint, new List<EndpointParameterWithValue>());
            var list_fields_results = JObject.Parse(list_fields_stream);

            // A describe response with success false stops the refresh with the first error
            // message; by then the external columns have already been removed.
            if (list_fields_results["success"] != null && list_fields_results["success"].ToString().ToLower() == "false")
            {
                var error = list_fields_results.SelectToken("errors[0].message").ToString();

                throw new Exception(string.Format(CultureInfo.InvariantCulture, "Could not retrieve metadata. Error was '{0}'", error));
            }

            // Each unpacked row is a dictionary keyed by the names from GetOutputColumnQueries,
            // read from under the root path, which defaults to "result".
            var listOfFields = new JsonUnpacker(GetOutputColumnQueries(field), object_describe_endpoint_root_json_path);
            var Columns = listOfFields.UnpackData(list_fields_stream);

            // For leads the id field stays "Id" and no dedupe fields are marked. Other objects
            // read both from the first result entry.
            var dedubeFields = new string[0];
            var idFieldName = "Id";

            if (field != "lead")
            {
                var dedupe_fields = (JArray)listOfFields.GetSingleToken(list_fields_stream, "result[0].dedupeFields");

                if (dedupe_fields != null)
                {
                    dedubeFields = dedupe_fields.Select(x => (string)x).ToArray();
                }

                // Convert.ToString turns a missing idField token into an empty string, which then
                // matches no field name.
                idFieldName = Convert.ToString(listOfFields.GetSingleToken(list_fields_stream, "result[0].idField"));
            }

            foreach (var column in Columns)
            {
                // A field counts as writable when a non-lead describe marks it updateable, or when
                // a lead describe marks it not readOnly.
                var isUpdateable = column.ContainsKey("updateable") && Convert.ToBoolean(column["updateable"]) ||
                                   column.ContainsKey("readOnly") && !Convert.ToBoolean(column["readOnly"]);

                if (column["name"] != null)
                {
                    var nameColumn = column["name"].ToString();
                    var isIdField = string.Equals(idFieldName, nameColumn, StringComparison.CurrentCultureIgnoreCase);
                    var isDedupeField = dedubeFields.Any(x => string.Equals(x, nameColumn, StringComparison.CurrentCultureIgnoreCase));

                    // The id field and dedupe fields are kept even when they are not writable; all
                    // name comparisons ignore case using the current culture.
                    if (isUpdateable || isIdField || isDedupeField)
                    {
                        // A missing dataType is treated as "string"; a DT_NULL result from the
                        // converter (the "reference" type) means the field gets no external
                        // column.
                        var type = ConvertMarketoTypeToDataType(column["dataType"]?.ToString() ?? "string");

                        if (type != DataType.DT_NULL)
                        {
                            // If the describe lists the same name twice, differing only in case,
                            // the first entry wins and later ones are skipped.
                            var meta = input.ExternalMetadataColumnCollection.OfType<IDTSExternalMetadataColumn100>().FirstOrDefault(x => string.Equals(x.Name, nameColumn, StringComparison.CurrentCultureIgnoreCase));

                            if (meta == null)
                            {
                                meta = input.ExternalMetadataColumnCollection.New();
                                meta.Name = nameColumn;
                                meta.DataType = type;

                                if (type == DataType.DT_WSTR)
                                {
                                    // Only DT_WSTR columns get a length, and a missing length
                                    // becomes 50. For example, a field with dataType "email" and
                                    // length 255 becomes DT_WSTR of length 255.
                                    meta.Length = Convert.ToInt32(column["length"]?.ToString() ?? "50");
                                }

                                // The three flags are stored on each external column as custom
                                // properties, next to its data type.
                                CreateCustomPropertyInCollection(meta.CustomPropertyCollection,
                                    "Is Updateable", "Is an updatedable field", isUpdateable, string.Empty, true).Value = isUpdateable;

                                CreateCustomPropertyInCollection(meta.CustomPropertyCollection,
                                    "Is Id Field", "Is id field", isIdField, string.Empty, true).Value = isIdField;

                                CreateCustomPropertyInCollection(meta.CustomPropertyCollection,
                                    "Is Dedupe Field", "Is dedupe field", isDedupeField, string.Empty, true).Value = isDedupeField;
                            }
                        }
                    }
                }
            }

            // Restores mappings by name. An input column whose old external column name is absent
            // from the new describe keeps its previous ExternalMetadataColumnID unchanged.
            if (Mappings.Count > 0)
            {
                foreach (var mapping in Mappings)
                {
                    var meta = input.ExternalMetadataColumnCollection.OfType<IDTSExternalMetadataColumn100>().FirstOrDefault(x => string.Equals(x.Name, mapping.Value, StringComparison.CurrentCultureIgnoreCase));
                    var col = input.InputColumnCollection.GetInputColumnByLineageID(mapping.Key);

                    if (col != null && meta != null)
                    {
                        col.ExternalMetadataColumnID = meta.ID;
                    }
                }
            }
        }

        /// <summary>
        /// Maps each unpacked key to the JSON path it is read from. Lead describe entries nest name
        /// and readOnly under "rest"; other objects expose name and updateable at the top level.
        /// </summary>
        private static Dictionary<string, string> GetOutputColumnQueries(string objectName)
        {
            var d = new Dictionary<string, string>();
            d.Add("dataType", "dataType");
            d.Add("length", "length");

            if (objectName == "lead")
            {
                d.Add("readOnly", "rest.readOnly");
                d.Add("name", "rest.name");
            }
            else
            {
                d.Add("name", "name");
                d.Add("updateable", "updateable");
            }

            return d;
        }

        /// <summary>
        /// Translates a Marketo field type string into an SSIS data type using case-sensitive
        /// matching. Any unlisted type falls back to DT_WSTR, and "reference" returns DT_NULL,
        /// which ReinitializeMetaData uses to skip the field.
        /// </summary>
        private static DataType ConvertMarketoTypeToDataType(string marketoType)
        {
            switch (marketoType)
            {
                case "string":
                case "url":
                case "phone":
                case "email":
                    return DataType.DT_WSTR;

                case "integer":
                    return DataType.DT_I4;

                case "text":
                    return DataType.DT_NTEXT;

                case "currency":
                    return DataType.DT_CY;

                case "boolean":
                    return DataType.DT_BOOL;

                case "float":
                    return DataType.DT_R4;

                case "date":
                    return DataType.DT_DBDATE;

                case "datetime":
                    return DataType.DT_DBTIMESTAMP;

                case "reference":
                    return DataType.DT_NULL;

                default:
                    return DataType.DT_WSTR;
            }
        }

        /// <summary>
        /// Reads all run-time settings once before buffers arrive and resolves the buffer indexes
        /// of output columns, so ProcessBuffer and its helpers only work with cached fields.
        /// </summary>
        protected override void SetupForExecute()
        {
            _batchSize = Convert.ToInt32(GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Batch Size", 300));
            _action = Convert.ToString(GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Action", string.Empty));
            _destinationObjectEndPoint = Convert.ToString(GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Destination Object Endpoint", string.Empty));
            _destinationObject = Convert.ToString(GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Destination Object", string.Empty));
            // The builder gets the object's configured parameters plus the action. A non-lead
            // delete also gets deleteBy (default "dedupeFields"), while SendDataToMarketo sends a
            // lead delete as an HTTP DELETE instead.
            var parameters = BuildParameters();
            parameters.Add("action", _action);

            var deleteMode = Convert.ToString(GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "DeleteBy", "dedupeFields"));

            if (_action == "delete" && _destinationObject != "lead")
            {
                parameters.Add("deleteBy", deleteMode);
            }

            _jsonBuilder = new MarketoDestinationJsonBuilder(parameters);
            var inputId = ComponentMetaData.InputCollection[0];
            var errorOutput = ComponentMetaData.OutputCollection[0];
            var successOutput = ComponentMetaData.OutputCollection[1];
            _successOutputId = successOutput.ID;
            _errorOutputId = errorOutput.ID;
            // The success output is synchronous with the input, so its columns live in the input
            // buffer and are found there by lineage ID. A failed lookup here stops setup, whereas
            // the error output lookups below may fail and leave their index at -1.
            _successOutputIndexColumnId = BufferManager.FindColumnByLineageID(inputId.Buffer, successOutput.OutputColumnCollection["Id"].LineageID);
            _successStatusColumnIndex = BufferManager.FindColumnByLineageID(inputId.Buffer, successOutput.OutputColumnCollection["Status"].LineageID);
            _successStatusMessageIndex = BufferManager.FindColumnByLineageID(inputId.Buffer, successOutput.OutputColumnCollection["StatusReason"].LineageID);
            _roundTripPauseInSeconds = GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Round Trip Pause In Seconds", 0);

            // The empty catch leaves the index at -1, which ProcessSuccessJson reads as "do not
            // write this column".
            try
            {
                _errorIndex = BufferManager.FindColumnByLineageID(inputId.Buffer, errorOutput.OutputColumnCollection["ErrorDescription"].LineageID);
            }
            catch { }

            try
            {
                _idIndex = BufferManager.FindColumnByLineageID(inputId.Buffer, errorOutput.OutputColumnCollection["Id"].LineageID);
            }
            catch { }

            // Fills the name and index arrays in GetMappedInputColumns order; unmapped input
            // columns are never sent.
            var vCols = GetMappedInputColumns();
            var colCount = vCols.Count;
            _mInputNames = new string[colCount];
            _mInputIds = new int[colCount];

            for (var x = 0; x <= colCount - 1; x++)
            {
                var inputColumn = vCols[x];
                var exCol = inputId.ExternalMetadataColumnCollection.GetObjectByID(inputColumn.ExternalMetadataColumnID);
                _mInputNames[x] = exCol.Name;
                _mInputIds[x] = BufferManager.FindColumnByLineageID(inputId.Buffer, inputColumn.LineageID);
            }
        }

        /// <summary>
        /// Reads the serialized parameter list from its custom property, drops entries whose value
        /// is empty and keys the rest by name. An empty property yields an empty dictionary, and
        /// two entries with the same name make ToDictionary throw.
        /// </summary>
        private Dictionary<string, string> BuildParameters()
        {
            var serializedParameters = GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Destination Object Parameters", string.Empty);

            if (string.IsNullOrEmpty(serializedParameters))
            {
                return new Dictionary<string, string>();
            }

            return ListToXmlSerializer.DeserializeListObject<EndpointParameterWithValue>(serializedParameters)
                        .Where(x => !string.IsNullOrEmpty(x.Value.ToString()))
                        .ToDictionary(param => param.Name, param => param.Value.ToString());
        }

        protected override string InitialName => "TF Marketo Destination";

        protected override string InitialDescription => "Used to send data from Marketo's Rest API's";

        #endregion Public Methods

        #region Protected Methods

        /// <summary>
        /// Creates the metadata a new instance starts with: the named runtime connection, every
        /// custom property with its default, one input, the error output at index 0 and the success
        /// output at index 1. Other methods look these up by these exact names and positions.
        /// </summary>
        protected override void SetupComponent()
        {
            ComponentMetaData.UsesDispositions = true;
            ComponentMetaData.ContactInfo = "TF Marketo Destination;GarbeNix, Inc; Task Factory (c) 2009 - 2016 GarbeNix, Inc; http://www.vendor.example;support@vendor.example";

            IDTSRuntimeConnection100 runtimeConnection = ComponentMetaData.RuntimeConnectionCollection.New();
            runtimeConnection.Name = "MarketoConnection";
            runtimeConnection.Description = "Connection to the marketo server.";

            CreateCustomProperty("Destination Object", "The object where the data will be sent", string.Empty, string.Empty, true);
            CreateCustomProperty("Destination Object Endpoint", "The endpoint where the data will be sent", string.Empty, string.Empty, true);
            CreateCustomProperty("Destination Object Parameters", "The parameters of the object where the data will be sent.", string.Empty, string.Empty, true);
            CreateCustomProperty("Batch Size", "The number of records to send per batch.", 300, string.Empty, true);
            CreateCustomProperty("Destination Object Describe Endpoint", "The endpoint used to describe the destination object.", string.Empty, string.Empty, true);
            CreateCustomProperty("Destination Object Describe Endpoint Root Json Path", "The root json path used to describe the destination object.", string.Empty, string.Empty, true);
            CreateCustomProperty("Action", "The action to perform against the destination object.", string.Empty, string.Empty, true);
            CreateCustomProperty("DeleteBy", "The mode in which data is deleted from destination object.", string.Empty, string.Empty, true);
            CreateCustomProperty("Round Trip Pause In Seconds", "The number of seconds to wait between subsequent calls when using paging / cursor", 0, string.Empty, true);

            var input = ComponentMetaData.InputCollection.New();
            input.Name = "Marketo Destination Input";
            input.HasSideEffects = true;
            // By default, rows that Marketo reports as skipped fail the component;
            // ProcessSuccessJson reads this disposition for each skipped row.
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent;
            input.ExternalMetadataColumnCollection.IsUsed = true;

            // The error output gets an ErrorDescription column of 1024 characters, which is why
            // ProcessSuccessJson truncates reason messages to that length.
            AddErrorOutput("Error Output", ComponentMetaData.InputCollection[0].ID, 1);

            var errorDescriptionColumn = ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();
            errorDescriptionColumn.Name = "ErrorDescription";
            errorDescriptionColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);

            // The success output shares the input's buffer and is in exclusion group 1 with the
            // error output, so a row reaches an output only when DirectRow or DirectErrorRow sends
            // it there.
            var successOutput = ComponentMetaData.OutputCollection.New();
            successOutput.Name = "Marketo Destination Success Output";
            successOutput.SynchronousInputID = input.ID;
            successOutput.ExclusionGroup = 1;

            // Id holds up to 40 characters and receives the lead id or the marketoGUID returned
            // for a row.
            var idColumn = successOutput.OutputColumnCollection.New();
            idColumn.Name = "Id";
            idColumn.SetDataTypeProperties(DataType.DT_WSTR, 40, 0, 0, 0);

            var statusColumn = successOutput.OutputColumnCollection.New();
            statusColumn.Name = "Status";
            statusColumn.SetDataTypeProperties(DataType.DT_WSTR, 10, 0, 0, 0);

            var statusReasonColumn = successOutput.OutputColumnCollection.New();
            statusReasonColumn.Name = "StatusReason";
            statusReasonColumn.SetDataTypeProperties(DataType.DT_WSTR, 255, 0, 0, 0);

            ComponentMetaData.UsesDispositions = true;
            ComponentMetaData.ValidateExternalMetadata = true;
        }

        /// <summary>
        /// Overridden with an empty body, so no extra handling runs when input columns are set.
        /// </summary>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
        }

        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
        }

        /// <summary>
        /// Collects rows from the buffer into dictionaries and sends them each time the batch
        /// fills. The rows left over after the loop are sent with -1, since no further rows follow.
        /// Example with batch size 300 and 650 rows: batches are sent after rows 300 and 600, then
        /// the last 50, and 650 is added to the rows-written counter.
        /// </summary>
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            try
            {
                var BatchRows = new List<Dictionary<string, string>>();
                uint processedRows = 0;

                while (buffer.NextRow())
                {
                    var currentRow = GetDictionaryRow(buffer);
                    BatchRows.Add(currentRow);

                    if (BatchRows.Count >= _batchSize)
                    {
                        processedRows = processedRows + Convert.ToUInt32(BatchRows.Count);
                        // buffer.CurrentRow is the last row of this batch; ProcessSuccessJson
                        // rewinds from it and then restores it, so the read loop continues with
                        // the next row.
                        SendDataToMarketo(buffer, BatchRows, buffer.CurrentRow);
                        // The pause follows every send, and also runs after an empty final batch,
                        // because only SendDataToMarketo returns early.
                        PauseBetweenCalls();
                        BatchRows.Clear();
                    }
                }

                processedRows = processedRows + Convert.ToUInt32(BatchRows.Count);
                SendDataToMarketo(buffer, BatchRows, -1);
                PauseBetweenCalls();
                BatchRows.Clear();
                ComponentMetaData.IncrementPipelinePerfCounter(RowsWrittenCounter, processedRows);
            }
            catch (Exception e)
            {
                bool f;
                if (DebugMode)
                {
                    f = false;
                    ErrorSupport.FireErrorWithArgs(SystemExceptionError, out f, e.ToString());
                    ErrorSupport.FireErrorWithArgs(ComponentFailedError, out f, ComponentMetaData.IdentificationString);
                    throw new PipelineComponentHResultException(ComponentFailedError);
                }

                f = false;
                ErrorSupport.FireErrorWithArgs(SystemExceptionError, out f, e.Message);
                ErrorSupport.FireErrorWithArgs(ComponentFailedError, out f, ComponentMetaData.IdentificationString);
                throw new PipelineComponentHResultException(ComponentFailedError);
            }
        }

        /// <summary>
        /// Sleeps for the configured number of whole seconds, so 0 means no wait and a setting of 2
        /// sleeps 2000 ms.
        /// </summary>
        private void PauseBetweenCalls()
        {
            Thread.Sleep(_roundTripPauseInSeconds * 1000); //Pause is not in ms
        }

        /// <summary>
        /// Builds one JSON request from the batch, sends it, and passes the raw response to
        /// HandleReturnData; an empty batch is not sent. Lead deletes use DELETE, and every other
        /// request, including a non-lead delete, is a POST.
        /// </summary>
        private void SendDataToMarketo(PipelineBuffer buffer, List<Dictionary<string, string>> records, int currentRow)
        {
            if (records.Count == 0)
            {
                return;
            }

            var json = _jsonBuilder.BuildJson(records);

            if (DebugMode)
            {
                FireInformationAgain = false;
                FireInformation(0, "Sending Json", json);
            }

            var method = WebRequestMethod.POST;

            if (_action == "delete" && _destinationObject == "lead")
            {
                method = WebRequestMethod.DELETE;
            }

            var result = _connectionPostData.PostDataToEndPoint(method, _destinationObjectEndPoint, json);

            if (DebugMode)
            {
                FireInformationAgain = false;
                FireInformation(0, "Returned Json", result);
            }

            HandleReturnData(result, buffer, currentRow);
        }

        /// <summary>
        /// Only the top-level success flag decides the path. When it is true, each record result
        /// goes to ProcessSuccessJson. When it is false, the method throws with the first error
        /// code and message, which ProcessBuffer turns into a failure of the component.
        /// </summary>
        private void HandleReturnData(string returnData, PipelineBuffer buffer, int currentRow)
        {
            var resultObj = JObject.Parse(returnData);

            if (resultObj["success"].ToString().ToLower() == "true")
            {
                ProcessSuccessJson(resultObj, buffer, currentRow);
            }
            else
            {
                var errorCode = resultObj["errors"][0]["code"].ToString();
                var errorMessage = resultObj["errors"][0]["message"].ToString();

                if (DebugMode)
                {
                    throw new Exception(string.Format(CultureInfo.InvariantCulture, "Failed sending data to Marketo. Error code '{0}' with error message '{1}'. Whole error message returned '{2}'", errorCode, errorMessage, returnData));
                }

                throw new Exception(string.Format(CultureInfo.InvariantCulture, "Failed sending data to Marketo. Error code '{0}' with error message '{1}'", errorCode, errorMessage));
            }
        }

        /// <summary>
        /// Walks the record results and the batch rows together, writing ids and statuses into the
        /// buffer and directing each row. It assumes result entry i belongs to the i-th row of the
        /// batch.
        /// </summary>
        private void ProcessSuccessJson(JObject results, PipelineBuffer buffer, int currentRow)
        {
            var input = ComponentMetaData.InputCollection[0];

            if (DebugMode)
            {
                var b = false;
                ErrorSupport.FireInformation(0, ComponentMetaData.Name + " - Calling ProcessSuccessJson", "", 0, ref b);
            }

            var resultArray = JArray.Parse(results.SelectToken("result").ToString());
            var recordCount = resultArray.Count;

            try
            {
                // Moves the cursor back to the first row of the batch. Example: a batch ending at
                // row 599 with 300 results gives 599 - 299 = 300, and a first batch ending at row
                // 299 gives -1 in the first test and starts at 0. If this arithmetic throws, the
                // start is computed from the end of the buffer instead, e.g. 650 rows and 50
                // results start at 600.
                if ((buffer.CurrentRow - recordCount) < 0)
                {
                    buffer.CurrentRow = 0;
                }
                else
                {
                    buffer.CurrentRow = buffer.CurrentRow - (recordCount - 1);
                }
            }
            catch (Exception)
            {
                buffer.CurrentRow = buffer.RowCount - recordCount;
            }

            for (var x = 0; x <= recordCount - 1; x++)
            {
                var row = resultArray[x];
                var returnedId = string.Empty;
                var reasonMessage = string.Empty;
                // Created, updated and deleted records report an id: "id" for leads, "marketoGUID"
                // for other objects. Skipped records report the first reason's message and code
                // instead. Any other status leaves the id and reason empty and takes the success
                // path.
                var status = row["status"].ToString();
                var reasonCode = 0;

                switch (status)
                {
                    case "created":
                    case "updated":
                    case "deleted":
                        {
                            if (_destinationObject == "lead")
                            {
                                returnedId = row["id"].ToString();
                            }
                            else
                            {
                                returnedId = row["marketoGUID"].ToString();
                            }
                        }

                        break;

                    case "skipped":
                        {
                            var reasonMessageToken = row.SelectToken("reasons[0].message");

                            if (reasonMessageToken != null)
                            {
                                reasonMessage = reasonMessageToken.ToString();
                            }

                            var reasonCodeToken = row.SelectToken("reasons[0].code");

                            if (reasonCodeToken != null)
                            {
                                reasonCode = Convert.ToInt32(reasonCodeToken);
                            }
                        }

                        break;
                }

                // The error output's Id column is written for every row, whatever its status.
                if (_idIndex != -1)
                {
                    buffer[_idIndex] = returnedId;
                }

                // Rows that were not skipped go to the success output with Marketo's status and an
                // empty reason.
                if (status != "skipped")
                {
                    if (_successOutputId != -1)
                    {
                        buffer[_successOutputIndexColumnId] = returnedId;
                        buffer[_successStatusColumnIndex] = status;
                        buffer[_successStatusMessageIndex] = reasonMessage;
                        buffer.DirectRow(_successOutputId);
                    }
                }
                else
                {
                    // Skipped rows follow the input's error row disposition. Redirect sends them
                    // to the error output with the reason code as the error code, but writes
                    // nothing if the ErrorDescription column was not found. Fail throws with the
                    // 1-based buffer row position. Ignore sends them to the success output with
                    // status "skipped" and the reason.
                    switch (input.ErrorRowDisposition)
                    {
                        case DTSRowDisposition.RD_RedirectRow:
                            {
                                if (_errorIndex != -1)
                                {
                                    // Caps the message at the 1024 characters of the
                                    // ErrorDescription column, so a 1500-character message keeps
                                    // only its first 1024.
                                    buffer[_errorIndex] = reasonMessage.Substring(0, reasonMessage.Length > 1024 ? 1024 : reasonMessage.Length);
                                    buffer.DirectErrorRow(_errorOutputId, reasonCode, -1);

                                    if (DebugMode)
                                    {
                                        var b = false;
                                        ErrorSupport.FireInformation(0, ComponentMetaData.Name + " - ErrorCode is " + reasonCode.ToString(), "", 0, ref b);
                                        ErrorSupport.FireInformation(0, ComponentMetaData.Name + " - ErrorOutputId is " + _errorOutputId.ToString(), "", 0, ref b);
                                        ErrorSupport.FireInformation(0, ComponentMetaData.Name + " - Row Error Description was " + reasonMessage, "", 0, ref b);
                                    }
                                }
                            }

                            break;

                        case DTSRowDisposition.RD_NotUsed:
                        case DTSRowDisposition.RD_FailComponent:
                            {
                                throw new Exception(string.Format(CultureInfo.InvariantCulture, "Row # {0} failed with error {1}", buffer.CurrentRow + 1, reasonMessage));
                            }

                        case DTSRowDisposition.RD_IgnoreFailure:
                            {
                                if (_successOutputId != -1)
                                {
                                    buffer[_successOutputIndexColumnId] = returnedId;
                                    buffer[_successStatusColumnIndex] = status;
                                    buffer[_successStatusMessageIndex] = reasonMessage;
                                    buffer.DirectRow(_successOutputId);
                                }
                            }

                            break;

                        default:
                            break;
                    }
                }

                // Advances to the row that the next result entry belongs to.
                buffer.NextRow();
            }

            // After a full batch, the cursor returns to the row the read loop in ProcessBuffer had
            // reached, so its next NextRow moves on to the first unsent row. After the final batch
            // the cursor stays where this loop left it.
            if (currentRow > -1)
            {
                buffer.CurrentRow = currentRow;
            }
        }

        /// <summary>
        /// Turns the current buffer row into field name and value strings for the JSON builder.
        /// Null values are left out of the dictionary rather than sent as empty strings.
        /// </summary>
        private Dictionary<string, string> GetDictionaryRow(PipelineBuffer buffer)
        {
            var row = new Dictionary<string, string>();
            var loopTo = _mInputNames.Length;

            for (var i = 0; i <= loopTo - 1; i++)
            {
                var index = _mInputIds[i];
                var val = string.Empty;

                if (!buffer.IsNull(index) && !buffer[index].Equals(DBNull.Value))
                {
                    var bufferObject = buffer[index];
                    var bufferInfo = bufferObject as BlobColumn;

                    // Long data arrives as a BlobColumn. Images are sent as Base64, text and ntext
                    // as strings, and any other long type throws, which fails the buffer.
                    if (bufferInfo != null)
                    {
                        switch (bufferInfo.ColumnInfo.DataType)
                        {
                            case DataType.DT_IMAGE:
                                val = Convert.ToBase64String(bufferInfo.GetBlobData(0, Convert.ToInt32(bufferInfo.Length)));
                                break;

                            case DataType.DT_NTEXT:
                            case DataType.DT_TEXT:
                                val = buffer.GetString(index);
                                break;

                            default:
                                throw new Exception("Unhandled long data.");
                        }
                    }
                    else
                    {
                        // Dates use the sortable pattern yyyy-MM-ddTHH:mm:ss. Date-times use the
                        // same pattern with a literal Z appended, formatted from the value as held
                        // in the buffer. Other types use invariant culture, so 1.5 is sent as
                        // "1.5" whatever the machine's locale.
                        var type = buffer.GetColumnInfo(index).DataType;

                        switch (type)
                        {
                            case DataType.DT_DBDATE:
                                val = Convert.ToDateTime(bufferObject).ToString("s");
                                break;

                            case DataType.DT_DATE:
                            case DataType.DT_DBTIMESTAMP:
                                val = Convert.ToDateTime(buffer.GetDateTime(index)).ToString("yyyy-MM-ddTHH:mm:ssZ");
                                break;

                            default:
                                val = Convert.ToString(bufferObject, CultureInfo.InvariantCulture);
                                break;
                        }
                    }

                    row.Add(_mInputNames[i], val);
                }
            }

            return row;
        }

        /// <summary>
        /// Lets the designer change an output column's type. If the new properties are rejected,
        /// the error is fired, the previous type, length, precision, scale and code page are put
        /// back, and the exception is rethrown. An unknown output or column ID throws a
        /// COMException.
        /// </summary>
        public override void SetOutputColumnDataTypeProperties(int iOutputId, int iOutputColumnId, DataType eDataType, int iLength, int iPrecision, int iScale, int iCodePage)
        {
            var output = ComponentMetaData.OutputCollection.GetObjectByID(iOutputId);

            if (output == null)
            {
                throw new COMException("Unable to find Output.");
            }

            var outputColumn = output.OutputColumnCollection.GetObjectByID(iOutputColumnId);

            if (outputColumn != null)
            {
                var existingDataType = outputColumn.DataType;
                var existingLength = outputColumn.Length;
                var existingPrecision = outputColumn.Precision;
                var existingScale = outputColumn.Scale;
                var existingCodePage = outputColumn.CodePage;

                try
                {
                    outputColumn.SetDataTypeProperties(eDataType, iLength, iPrecision, iScale, iCodePage);
                }
                catch (COMException e)
                {
                    bool f;
                    ErrorSupport.FireError(e.ErrorCode, out f);
                    outputColumn.SetDataTypeProperties(existingDataType, existingLength, existingPrecision, existingScale, existingCodePage);
                    throw;
                }
            }
            else
            {
                throw new COMException("Unable to find Output Column.");
            }
        }

        /// <summary>
        /// Empty, because the final partial batch is already sent at the end of each ProcessBuffer
        /// call.
        /// </summary>
        protected override void FinalizeInput(int inputId)
        {
        }

        /// <summary>
        /// Brings saved metadata up to the version in the component attribute. Metadata saved
        /// before version 2 lacks the round-trip pause property, so that property is created with
        /// its default of 0 before the version is raised.
        /// </summary>
        protected override void UpgradeComponent(int version)
        {
            int latestVersion = ((DtsPipelineComponentAttribute)Attribute.GetCustomAttribute(GetType(), typeof(DtsPipelineComponentAttribute), false)).CurrentVersion;
            int currentVersion = ComponentMetaData.Version;

            if (latestVersion != currentVersion)
            {
                if (currentVersion < 2)
                {
                    CreateCustomProperty("Round Trip Pause In Seconds", "The number of seconds to wait between subsequent calls when using paging / cursor", 0, string.Empty, true);
                }

                // update the current version
                ComponentMetaData.Version = latestVersion;
            }
        }

        #endregion Protected Methods
    }
}
