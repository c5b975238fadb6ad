/*
 * Sends the rows of a single input to a Marketo object through its REST connection, in JSON
 * batches, and routes each row to a success or an error output based on the per-record results. At
 * design time ReinitializeMetaData calls the object's describe endpoint and rebuilds the external
 * metadata columns, and Validate checks the custom properties. At run time SetupForExecute caches
 * the settings and buffer column indexes. ProcessBuffer then reads rows into dictionaries, and
 * SendData posts each full batch and a final partial one. ProcessSuccessJson rewinds the buffer
 * over the rows just sent to write result columns and direct each row. The run-time methods share
 * state through the private fields, so SetupForExecute must run before ProcessBuffer.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Newtonsoft.Json.Linq;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;
using GarbeNix.TaskFactory.ConnectionManagers.Enums;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;
using IDTSManagedComponentWrapper100 = Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSManagedComponentWrapper100;

namespace GarbeNix.TaskFactory.Components.Destinations.Marketo
{
    /// <summary>
    /// Destination adapter with one input and two synchronous outputs that share an exclusion
    /// group. Its metadata is version 2, and UpgradeComponent brings older packages up to that
    /// version.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [ComVisible(false)]
    [DtsPipelineComponent(UITypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.Marketo.MarketoDestinationUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39", CurrentVersion = 2, DisplayName = "TF Marketo Destination", LocalizationType = typeof(MarketoDestination), ComponentType = ComponentType.DestinationAdapter, IconResource = "GarbeNix.TaskFactory.Components.Resources.MarketoDestination.ico")]
    public class MarketoDestination : ComponentBase
    {
        #region Private/Public Members

        /// <summary>
        /// Set by AcquireConnections and cleared by ReleaseConnections. ReinitializeMetaData reads
        /// the describe endpoint through it, so a connection must already be acquired when metadata
        /// is rebuilt.
        /// </summary>
        IRestConnection _conn;
        /// <summary>
        /// The same connection object cast with `as`, so it is null when the connection does not
        /// implement ICanPostData. SendData posts every batch through it.
        /// </summary>
        ICanPostData _marketoConn;

        //An object that will do the building of our json calls
        MarketoDestinationJsonBuilder _jsonBuilder;

        //need to enumerate this for performance, just doesn't smell right to kill the buffer.columnCount property
        string[] _inputColumnNames;
        /// <summary>
        /// Buffer column indexes, kept parallel to _inputColumnNames: entry i holds the buffer
        /// index of the input column whose external metadata name is _inputColumnNames[i].
        /// </summary>
        int[] _inputColumnIDs;

        //get/set by the component properties
        int _batchSize = 300;
        /// <summary>
        /// Copied from custom properties in SetupForExecute. The values "delete" and "lead" change
        /// the request method, the deleteBy mapping and which result field holds the id.
        /// </summary>
        private string _action = string.Empty;
        private string _destinationObjectName = string.Empty;
        private string _destinationObjectEndpoint = string.Empty;

        /// <summary>
        /// Seconds slept after every batch; Validate rejects negative values, and zero means no
        /// pause.
        /// </summary>
        private int _roundTripPauseInSeconds;

        //The idea is that this is just an index value pointing into whatever we're going to update
        int _marketoIdOutputCol = -1;

        //just indexes pointing into stuff
        int _errorDescriptionOutputCol = -1;
        /// <summary>
        /// Holds the ID of the error output (OutputCollection[0]) and is passed to DirectErrorRow
        /// for skipped records.
        /// </summary>
        int _errorFlagOutputId = -1;
        /// <summary>
        /// Holds the ID of the success output (OutputCollection[1]). The -1 check before DirectRow
        /// only skips routing while SetupForExecute has not yet assigned it.
        /// </summary>
        int _successFlagOutputId = -1;

        //the _successFlagOutputId(-1) determines whether rows are directed to the success output
        int _marketoIdOuputColId = -1;
        /// <summary>
        /// Buffer indexes of the success output's Status and StatusReason columns, written just
        /// before a row is directed to the success output.
        /// </summary>
        int _marketoStatusOuputColId = -1;
        /// <summary>
        /// Like the Status index above, it is resolved by lineage ID in SetupForExecute.
        /// </summary>
        int _marketoStatusReasonOuputColId = -1;

        /// <summary>
        /// The constructor of the MarketoDestination class.
        /// </summary>
        public MarketoDestination()
        {
        }
        #endregion

        #region SSIS Methods
        /// <summary>
        /// A method where your component can check out and hold onto connections (including connections to external data sources, files, and other resources)
        ///  it needs to do its work. It also makes sense to put code that checks out connections in overrides of the AcquireConnections and ReleaseConnections methods.
        /// </summary>
        /// <param name="transaction"></param>
        public override void AcquireConnections(object transaction)
        {
            //get the connection
            _conn = null;

            // The runtime connection named "MarketoConnection" is the one created in
            // SetupComponent; a missing entry or an unset connection manager each fire an error
            // and abort with an HRESULT exception.
            IDTSRuntimeConnection100 conn;
            IDTSConnectionManager100 cm;

            try
            {
                conn = ComponentMetaData.RuntimeConnectionCollection["MarketoConnection"];
            }
            catch (Exception)
            {
                bool bCancel;
                ErrorSupport.FireErrorWithArgs(-1071611878, out bCancel, new object[] { "MarketoConnection" });
                throw new PipelineComponentHResultException(-1071611878);
            }

            cm = conn.ConnectionManager;

            if (cm == null)
            {
                bool bCancel;
                ErrorSupport.FireErrorWithArgs(-1071611877, out bCancel, new object[] { conn.ConnectionManagerID });
                throw new PipelineComponentHResultException(-1071611877);
            }
            try
            {
                // The cast throws if the manager returns something other than an IRestConnection;
                // that failure is caught below and reported with the exception's message.
                _conn = (IRestConnection)cm.AcquireConnection(null);
                _marketoConn = _conn as ICanPostData;
            }
            catch (Exception e)
            {

                bool bCancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out bCancel, new object[] { e.Message });
                throw new PipelineComponentHResultException(-1071611876);
            }
        }

        /// <summary>
        /// A method meant to kill any connections that we acquired manually
        /// </summary>
        public override void ReleaseConnections()
        {
            //let go the connection            
            if (_conn != null)
                ComponentMetaData.RuntimeConnectionCollection["MarketoConnection"].ConnectionManager.ReleaseConnection(_conn);

            // Cleared even when nothing was acquired, so a later ReinitializeMetaData cannot use a
            // connection that has already been released.
            _conn = null;
        }

        /// <summary>
        /// Runs at design-time to check for any problem with the current design or configuration of a data flow component
        /// </summary>
        /// <returns>Returns VS_ISVALID if the component's validation succeeds, VS_ISBROKEN if the component's properties are not fully configured or are incorrect, VS_NEEDSNEWMETADATA if the external metadata is empty, and VS_ISCORRUPT if the inputs or outputs are not set up correctly.</returns>
        public override DTSValidationStatus Validate()
        {
            // Runs outside the try block, so an exception from the license check reaches the
            // caller without being wrapped by the handler below.
            Licensing.CheckLicense("IsMarketoDestinationEnabled");
            try
            {
                //Call the base class's Validate() method to invoke validation checks that it performs.
                DTSValidationStatus status = base.Validate();

                //return right away if the base validation failed
                if (status == DTSValidationStatus.VS_ISCORRUPT)
                    return DTSValidationStatus.VS_ISCORRUPT;

                //ensure that the metadata was correctly configured
                if (ComponentMetaData.InputCollection.Count != 1)
                {
                    // Only a corrupt input/output layout returns at once. Property errors further
                    // down just set VS_ISBROKEN, so every broken property is reported in a single
                    // pass.
                    bool bCancel = false;
                    ErrorSupport.FireErrorWithArgs(-1071636454, out bCancel, new object[] {1});
                    return DTSValidationStatus.VS_ISCORRUPT;
                }
                if (ComponentMetaData.OutputCollection.Count != 2)
                {
                    bool bCancel = false;
                    ErrorSupport.FireErrorWithArgs(-1071636456, out bCancel, new object[] {2});
                    return DTSValidationStatus.VS_ISCORRUPT;
                }

                //ensure that the proper properties are set so that we know what to do when we try to update stuff
                if (string.IsNullOrEmpty(GetCustomPropertyValueInCollection<string>(ComponentMetaData.CustomPropertyCollection, "Destination Object", string.Empty)))
                {
                    bool bCancel = false;
                    ErrorSupport.FireErrorWithArgs(-1071636414, out bCancel, new object[] { "DestinationObject" });
                    status = DTSValidationStatus.VS_ISBROKEN;
                }

                if (string.IsNullOrEmpty(GetCustomPropertyValueInCollection<string>(ComponentMetaData.CustomPropertyCollection, "Destination Object Endpoint", string.Empty)))
                {
                    bool bCancel = false;
                    ErrorSupport.FireErrorWithArgs(-1071636447, out bCancel, new object[] { "DestinationObjectEndPoint" });
                    status = DTSValidationStatus.VS_ISBROKEN;
                }

                // Batch Size must be within 1..300. For example, 0 or 301 marks the component
                // broken, while 300 passes. The same bound caps how many records ProcessBuffer
                // puts in one request.
                const int transferMaxBatchSize = 300;
                var batchSize = GetCustomPropertyValueInCollection<int>(ComponentMetaData.CustomPropertyCollection, "Batch Size", 300);

                if (batchSize <= 0 || batchSize > transferMaxBatchSize)
                {
                    bool bCancel = false;
                    ErrorSupport.FireErrorWithArgs(-1071636447, out bCancel, new object[] { "BatchSize" });
                    status = DTSValidationStatus.VS_ISBROKEN;
                }

                var roundTripTimeout = GetCustomPropertyValueInCollection<int>(
                        ComponentMetaData.CustomPropertyCollection,
                        "Round Trip Pause In Seconds", 0);

                // A negative pause is rejected because waitBeforeSendingAnotherBatchOfData
                // multiplies it by 1000 and passes the result to Thread.Sleep.
                if ( roundTripTimeout < 0 )  {
                    bool bCancel = false;
                    ErrorSupport.FireErrorWithArgs(-1071636447, out bCancel, new object[] { "Round Trip Pause In Seconds"});
                    status = DTSValidationStatus.VS_ISBROKEN;
                }

                // External Metadata Column Collection should not be empty
                // Trigger rebuild of metadata when exists 
                if (status == DTSValidationStatus.VS_ISVALID)
                {
                    // Asks for new metadata only when every other check passed and no external
                    // columns exist yet. This lets the designer call ReinitializeMetaData, which
                    // fills them from the describe endpoint.
                    if (ComponentMetaData.ValidateExternalMetadata)
                    {
                        // External metdata wa empty, indicate to reinitialize.
                        if (ComponentMetaData.InputCollection[0].ExternalMetadataColumnCollection.Count == 0)
                        {
                            return DTSValidationStatus.VS_NEEDSNEWMETADATA;
                        }
                    }
                }

                return status;
            }
            catch (Exception ex)
            {
                // Either branch reports the failure and throws the same HRESULT. Debug mode
                // reports the full exception text, including the stack trace, instead of only its
                // message.
                if (DebugMode)
                {
                    bool bCancel = false;
                    ErrorSupport.FireErrorWithArgs(-1073548540, out bCancel, new object[] { ex.ToString() });
                    ErrorSupport.FireErrorWithArgs(-1071607559, out bCancel, new object[] { ComponentMetaData.IdentificationString });
                    throw new PipelineComponentHResultException(-1071607559);
                }
                else
                {
                    bool bCancel = false;
                    ErrorSupport.FireErrorWithArgs(-1073548540, out bCancel, new object[] { ex.Message });
                    ErrorSupport.FireErrorWithArgs(-1071607559, out bCancel, new object[] { ComponentMetaData.IdentificationString });
                    throw new PipelineComponentHResultException(-1071607559);
                }
            }
        }

        /// <summary>
        /// Returns all the input columns that are mapped (based on having a valid ExternalMetadataColumnID)
        /// </summary>
        /// <returns></returns>
        List<IDTSInputColumn100> GetMappedInputColumns()
        {
            // we're only concerned with columns that we can actually update
            var columns = new List<IDTSInputColumn100>();
            foreach (IDTSInputColumn100 inputColumn in ComponentMetaData.InputCollection[0].InputColumnCollection)
            {
                // An input column counts as mapped when its ExternalMetadataColumnID is above
                // zero. Only mapped columns are sent in the JSON or relinked after metadata is
                // rebuilt.
                if (inputColumn.ExternalMetadataColumnID > 0)
                    columns.Add(inputColumn);
            }
            return columns;
        }

        /// <summary>
        /// Called when the component is to reconstruct its metadata.
        /// </summary>
        public override void ReinitializeMetaData()
        {
            // Without both the object name and its describe endpoint there is nothing to describe,
            // so the method returns and leaves the existing external columns untouched.
            base.ReinitializeMetaData();

            var destinationObject = GetCustomPropertyValueInCollection<string>(ComponentMetaData.CustomPropertyCollection, "Destination Object", string.Empty);
            var destinationObjectDescribeEndpoint = GetCustomPropertyValueInCollection<string>(ComponentMetaData.CustomPropertyCollection, "Destination Object Describe Endpoint", string.Empty);
            var destinationObjectDescribeEndpointRootJsonPath = GetCustomPropertyValueInCollection<string>(ComponentMetaData.CustomPropertyCollection, "Destination Object Describe Endpoint Root Json Path", "result");
            // The root path defaults to "result" only when the property is absent. SetupComponent
            // creates it with an empty value, and that empty string is passed through as it is.
            var rootJsonPath = destinationObjectDescribeEndpointRootJsonPath;

            if (string.IsNullOrEmpty(destinationObject))
                return;
            if (string.IsNullOrEmpty(destinationObjectDescribeEndpoint))
                return;

            // we're only concerned with mapped columns
            var mappedInputColumns = GetMappedInputColumns();
            var input = ComponentMetaData.InputCollection[0];
            // Records which external column name each mapped input column pointed to, keyed by
            // lineage ID, before the columns are removed. The mapping can then be restored by name
            // at the end.
            var mappedInputCols = new Dictionary<int, string>();

            foreach (var inputCol in mappedInputColumns)
            {
                var externalMetadataColumnId = inputCol.ExternalMetadataColumnID;
                if (externalMetadataColumnId > 0)
                {
                    var metaCol =
                        input.ExternalMetadataColumnCollection.FindObjectByID(inputCol.ExternalMetadataColumnID);

                    // Add throws if two mapped input columns share a lineage ID.
                    mappedInputCols.Add(inputCol.LineageID, metaCol.Name);
                }
            }


            //clear all the external metadata columns
            ComponentMetaData.InputCollection[0].ExternalMetadataColumnCollection.RemoveAll();


            //add the new metadata
            var customFields = _conn.GetStringFromEndPoint(destinationObjectDescribeEndpoint, new List<EndpointParameterWithValue>());
            // The describe response is checked for "success": "false" before it is unpacked. The
            // first error message is then raised as an exception, so a failed describe leaves the
            // external column collection empty.
            var customFieldsErrorJkb = JObject.Parse(customFields);
            if (customFieldsErrorJkb["success"] != null && ((JValue)customFieldsErrorJkb["success"]).ToString().ToLower() == "false")
            {
                var errorMessageToken = customFieldsErrorJkb.SelectToken("errors[0].message");
                string erorMessage = ((JValue)errorMessageToken).ToString();

                throw new Exception(string.Format(CultureInfo.InvariantCulture, "Could not retrieve metadata. Error was '{0}'", erorMessage));
            }


            // The unpacker pulls one dictionary per field from the describe JSON, using the paths
            // chosen by Unpackers for this object.
            JsonUnpacker unpacker = new JsonUnpacker(Unpackers(destinationObject), rootJsonPath);
            var fields = unpacker.UnpackData(customFields);
            
            
            // Lead fields keep the default id field "Id" and no dedupe fields. For other objects,
            // both values are read from the first element of the describe result.
            var dedupeFields = new string[] { };
            var idField = "Id";
            if (destinationObject != "lead")
            {
                var dedupeFieldJArray = (JArray)unpacker.GetSingleToken(customFields, "result[0].dedupeFields");
                if ( dedupeFieldJArray != null )
                    dedupeFields = dedupeFieldJArray != null
                        ? dedupeFieldJArray.Select(x => (string)x).ToArray()
                        : new string[] { }; 
                idField = Convert.ToString(unpacker.GetSingleToken(customFields, "result[0].idField"));
            }
            

            foreach (var field in fields)
            {

                var dict = field;

                var customProperties = new
                {
                    Updateable = false,
                    Name = "",
                    IsIdField = false,
                    IsDedupeField = false
                };
                // A field is updateable when it reports updateable true, or when it reports
                // readOnly false; lead fields expose only readOnly. For example, a lead field with
                // readOnly true and no updateable key stays non-updateable.
                if (dict.ContainsKey("updateable") && Convert.ToBoolean(dict["updateable"]) || dict.ContainsKey("readOnly") && !Convert.ToBoolean(dict["readOnly"]))
                    customProperties = new { Updateable = true, Name = customProperties.Name, IsIdField = customProperties.IsIdField, IsDedupeField = customProperties.IsDedupeField };


                if (dict["name"] != null)
                {
                    var name = dict["name"].ToString();
                    customProperties = new
                    {
                        Updateable = customProperties.Updateable,
                        Name = name,
                        IsIdField = string.Equals(idField, name, StringComparison.CurrentCultureIgnoreCase),
                        IsDedupeField = dedupeFields.Any(a => string.Equals(a, name, StringComparison.CurrentCultureIgnoreCase))
                    };

                    // Read-only fields are still added when they are the id field or a dedupe
                    // field, since these identify records for updates and deletes.
                    if (customProperties.Updateable || customProperties.IsIdField || customProperties.IsDedupeField)
                    {

                        // Fields without a dataType are treated as strings, which GetDataType maps
                        // to DT_WSTR.
                        var dataType = dict["dataType"] != null ? dict["dataType"].ToString() : "string";
                        var buffertype = GetDataType(dataType);

                        // If this is a new field and not simply in the metdata that is part of our package, add it.
                        if (buffertype != DataType.DT_NULL)
                        {
                            // Names are matched ignoring case, so a second field that differs only
                            // in case is not added twice.
                            var metaColumn = input.ExternalMetadataColumnCollection.OfType<IDTSExternalMetadataColumn100>().FirstOrDefault(a => string.Equals(a.Name, customProperties.Name, StringComparison.CurrentCultureIgnoreCase));

                            if (metaColumn == null)
                            {
                                metaColumn = input.ExternalMetadataColumnCollection.New();
                                metaColumn.Name = customProperties.Name;
                                metaColumn.DataType = buffertype;
                                if (buffertype == DataType.DT_WSTR)
                                {
                                    // Only DT_WSTR columns get a length, and it defaults to 50
                                    // when the describe data has none.
                                    var length = dict["length"] != null ? dict["length"].ToString() : "50";
                                    metaColumn.Length = Convert.ToInt32(length);
                                }

                                // Custom Properties
                                ComponentBase.CreateCustomPropertyInCollection<bool>(metaColumn.CustomPropertyCollection, "Is Updateable", "Is an updatedable field", customProperties.Updateable, string.Empty, true).Value = customProperties.Updateable;
                                // The three flags are stored on each external column as custom
                                // properties, recording why the field was included.
                                ComponentBase.CreateCustomPropertyInCollection<bool>(metaColumn.CustomPropertyCollection, "Is Id Field", "Is id field", customProperties.IsIdField, string.Empty, true).Value = customProperties.IsIdField;
                                ComponentBase.CreateCustomPropertyInCollection<bool>(metaColumn.CustomPropertyCollection, "Is Dedupe Field", "Is dedupe field", customProperties.IsDedupeField, string.Empty, true).Value = customProperties.IsDedupeField;
                            }
                        }
                    }
                }
            }

            // We must now sync the meta data columns to the input columns
            if (mappedInputCols.Count > 0)
            {
                // Relinks each previously mapped input column to the rebuilt external column of
                // the same name, ignoring case. If no column of that name exists any longer, the
                // input column's ExternalMetadataColumnID is not changed here.
                foreach (var inputCol in mappedInputCols)
                {
                    //find the matching external metadata column
                    var metacol = input.ExternalMetadataColumnCollection.OfType<IDTSExternalMetadataColumn100>().FirstOrDefault(a => string.Equals(a.Name, inputCol.Value, StringComparison.CurrentCultureIgnoreCase));

                    //find the matching input col
                    var inputcol = input.InputColumnCollection.GetInputColumnByLineageID(inputCol.Key);

                    if (inputcol != null && metacol != null)
                    {
                        inputcol.ExternalMetadataColumnID = metacol.ID;
                    }
                }
            }

        }
        #endregion

        #region Other Methods

        // Json Paths to extract from the describe response, keyed by the field property they hold.
        // This will allow for unpacking of whatever marketo object that we may be dealign with.
        static Dictionary<string, string> Unpackers(string duckPath)
        {
            // Maps each key the unpacker produces to its JSON path inside one describe result
            // entry; dataType and length are read the same way for every object.
            var dict = new Dictionary<string, string>();
            dict.Add("dataType", "dataType");
            dict.Add("length", "length");
            // Lead describe entries keep their name and readOnly flag under a nested "rest"
            // object. Other objects expose name and updateable at the top level of each entry.
            if (duckPath == "lead")
            {
                dict.Add("readOnly", "rest.readOnly");
                dict.Add("name", "rest.name");
            }
            else
            {
                dict.Add("name", "name");
                dict.Add("updateable", "updateable");
            }
            return dict;
        }

        /// <summary>
        /// This translates data type to buffer/dts data types
        /// </summary>
        /// <param name="dataType"></param>
        /// <returns></returns>
        private static DataType GetDataType(string dataType)
        {
            // http://developers.marketo.com/documentation/rest/data-types/
            switch (dataType)
            {
                // All four string-like types become DT_WSTR. Their length comes from the describe
                // data in ReinitializeMetaData.
                case "string":
                case "email":
                case "phone":
                case "url":
                    return DataType.DT_WSTR;
                // DT_NULL is used as a skip marker: ReinitializeMetaData creates no external
                // column for reference fields.
                case "reference":
                    return DataType.DT_NULL;
                case "integer":
                    return DataType.DT_I4;
                case "text":
                    return DataType.DT_NTEXT;
                case "date":
                    return DataType.DT_DBDATE;
                case "datetime":
                    return DataType.DT_DBTIMESTAMP;
                case "currency":
                    return DataType.DT_CY;
                case "boolean":
                    return DataType.DT_BOOL;
                case "float":
                    return DataType.DT_R4;
                // Any type name not listed, including null, falls back to a Unicode string.
                default:
                    return DataType.DT_WSTR;
            }
        }

        protected override void SetupForExecute()
        {
            // Runs once before rows arrive and copies every setting that ProcessBuffer, SendData
            // and ProcessSuccessJson read later into fields.
            _batchSize = GetCustomPropertyValueInCollection<int>(ComponentMetaData.CustomPropertyCollection, "Batch Size", 300);
            _action = GetCustomPropertyValueInCollection<string>(ComponentMetaData.CustomPropertyCollection, "Action", string.Empty);
            _destinationObjectEndpoint = GetCustomPropertyValueInCollection<string>(ComponentMetaData.CustomPropertyCollection, "Destination Object Endpoint", string.Empty);
            _destinationObjectName = GetCustomPropertyValueInCollection<string>(ComponentMetaData.CustomPropertyCollection, "Destination Object", string.Empty);

            // The user-supplied parameters come first. Adding "action" throws if those parameters
            // already contain a key named "action".
            var customMappings = GetCustomFieldMappingsFromCustomProp();
            customMappings.Add("action", _action);
            var deleteBy = GetCustomPropertyValueInCollection<string>(ComponentMetaData.CustomPropertyCollection, "DeleteBy", "dedupeFields");
            // deleteBy is added only for deletes on objects other than lead. Lead deletes instead
            // switch SendData to an HTTP DELETE request.
            if (_action == "delete")
            {
                if (_destinationObjectName != "lead")
                {
                    //deleting sometimes uses lookupField, sometimes uses deleteBy. lookupField is just E-mailAddress, so we can just not pass it
                      customMappings.Add("deleteBy", deleteBy);
                }
            }

            // The JSON builder receives the merged mappings once and is reused for every batch.
            _jsonBuilder = new MarketoDestinationJsonBuilder(customMappings);


            //get the index values of all our output columns
            var bufferInput = ComponentMetaData.InputCollection[0];
            // OutputCollection[0] is the error output, because SetupComponent adds it first, and
            // OutputCollection[1] is the success output. The locals are named the other way round,
            // so the assignments below cross over: each flag ends up holding the matching output's
            // ID.
            var successOut = ComponentMetaData.OutputCollection[0];
            var errorOut = ComponentMetaData.OutputCollection[1];
            _successFlagOutputId = errorOut.ID;
            _errorFlagOutputId = successOut.ID;
            // The Id, Status and StatusReason indexes come from OutputCollection[1], the success
            // output created with those three columns.
            _marketoIdOutputCol = BufferManager.FindColumnByLineageID(bufferInput.Buffer, errorOut.OutputColumnCollection["Id"].LineageID);
            _marketoStatusOuputColId = BufferManager.FindColumnByLineageID(bufferInput.Buffer, errorOut.OutputColumnCollection["Status"].LineageID);
            _marketoStatusReasonOuputColId = BufferManager.FindColumnByLineageID(bufferInput.Buffer, errorOut.OutputColumnCollection["StatusReason"].LineageID);
            
            // Read here rather than in the constructor so that a package upgraded through
            // UpgradeComponent gets the property's current value.
            _roundTripPauseInSeconds = GetCustomPropertyValueInCollection<int>(ComponentMetaData.CustomPropertyCollection, "Round Trip Pause In Seconds", 0);



            // These lookups on OutputCollection[0], the error output, are wrapped in empty catch
            // blocks. If a named column cannot be found, the field keeps its previous value, which
            // starts at -1, and ProcessSuccessJson then skips the related write.
            try
            {
                _errorDescriptionOutputCol = BufferManager.FindColumnByLineageID(bufferInput.Buffer, successOut.OutputColumnCollection["ErrorDescription"].LineageID);
            }
            catch { }
            try
            {
                _marketoIdOuputColId = BufferManager.FindColumnByLineageID(bufferInput.Buffer, successOut.OutputColumnCollection["Id"].LineageID);
            }
            catch { }



            // The arrays are built from the mapped columns only. Unmapped input columns never
            // reach ReadBuffer or the JSON payload.
            var columns = GetMappedInputColumns();

            //Make the arrays that we need
            int count = columns.Count;
            _inputColumnNames = new string[count];
            _inputColumnIDs = new int[count];
            // Each JSON key is the external metadata column name, not the input column name. The
            // buffer index is resolved by lineage ID.
            for (var i = 0; i <= count - 1; i++)
            {
                var c = columns[i];
                //find the associated external metadata column
                var metacol = bufferInput.ExternalMetadataColumnCollection.GetObjectByID(c.ExternalMetadataColumnID);
                _inputColumnNames[i] = metacol.Name;
                _inputColumnIDs[i] = BufferManager.FindColumnByLineageID(bufferInput.Buffer, c.LineageID);
            }
        }

        private Dictionary<string, string> GetCustomFieldMappingsFromCustomProp()
        {
            // The property holds an XML-serialized list of endpoint parameters; an empty property
            // yields no mappings.
            var custFieldsAsString = GetCustomPropertyValueInCollection<string>(ComponentMetaData.CustomPropertyCollection, "Destination Object Parameters", string.Empty);
            if (string.IsNullOrEmpty(custFieldsAsString))  {
                return new Dictionary<string, string>();
            }
                

            var custFields = ListToXmlSerializer.DeserializeListObject<EndpointParameterWithValue>(custFieldsAsString);
            // Parameters whose value prints as empty are dropped. ToDictionary throws if two
            // remaining parameters share a name.
            return custFields
                .Where(a => !String.IsNullOrEmpty(a.Value.ToString()))
                .ToDictionary(a => a.Name, a => a.Value.ToString());
        }
        #endregion

        #region Component Methods
        protected override string InitialName
        {
            get { return "TF Marketo Destination"; }
        }

        protected override string InitialDescription
        {
            get { return "Used to send data from Marketo's Rest API's"; }
        }





        protected override void SetupComponent()
        {
            //just make sure we have all the error handling done for us
            ComponentMetaData.UsesDispositions = true;

            ComponentMetaData.ContactInfo = "TF Marketo Destination;Example Vendor, Inc; Task Factory (c) 2009 - 2017 Example Vendor, Inc; http://www.vendor.example;support@vendor.example";

            //connection
            var showCredentials = ComponentMetaData.RuntimeConnectionCollection.New();
            // This name is the key that AcquireConnections and ReleaseConnections use to find the
            // connection.
            showCredentials.Name = "MarketoConnection";
            showCredentials.Description = "Connection to the marketo server.";

			   
            // Destination Object
            CreateCustomProperty<string>("Destination Object", "The object where the data will be sent", string.Empty, string.Empty, true);
            CreateCustomProperty<string>("Destination Object Endpoint", "The endpoint where the data will be sent", string.Empty, string.Empty, true);
            CreateCustomProperty<string>("Destination Object Parameters", "The parameters of the object where the data will be sent.", string.Empty, string.Empty, true);
            CreateCustomProperty<int>("Batch Size", "The number of records to send per batch.", 300, string.Empty, true);
            CreateCustomProperty<string>("Destination Object Describe Endpoint", "The endpoint used to describe the destination object.", string.Empty, string.Empty, true);
            CreateCustomProperty<string>("Destination Object Describe Endpoint Root Json Path", "The root json path used to describe the destination object.", string.Empty, string.Empty, true);

            // Action and DeleteBy are free text. Only "delete" is treated specially at run time,
            // and DeleteBy falls back to "dedupeFields" only when the property is absent.
            CreateCustomProperty<string>("Action", "The action to perform against the destination object.", string.Empty, string.Empty, true);
            CreateCustomProperty<string>("DeleteBy", "The mode in which data is deleted from destination object.", string.Empty, string.Empty, true);
            CreateCustomProperty<int>("Round Trip Pause In Seconds", "The number of seconds to wait between subsequent calls when using paging / cursor", 0, string.Empty, true);
			
            //input (ext metadata)
            var input = ComponentMetaData.InputCollection.New();
            input.Name = "Marketo Destination Input";
            // The input has side effects, so the data flow keeps it even when nothing is attached
            // downstream. Its default error disposition fails the component on the first skipped
            // record.
            input.HasSideEffects = true;
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent;
            input.ExternalMetadataColumnCollection.IsUsed = true;

            //error output
            AddErrorOutput("Error Output", ComponentMetaData.InputCollection[0].ID, 1);

            // Index 0 is the error output just added. Its ErrorDescription column is 1024
            // characters wide, which is why ProcessSuccessJson truncates reasons to 1024.
            var outputcol = ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();
            outputcol.Name = "ErrorDescription";
            outputcol.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);

            //success output
            var output = ComponentMetaData.OutputCollection.New();
            output.Name = "Marketo Destination Success Output";
            // Synchronous with the input and in exclusion group 1, so rows stay in the input
            // buffer. Each row goes to an output only when DirectRow or DirectErrorRow sends it
            // there.
            output.SynchronousInputID = input.ID;
            output.ExclusionGroup = 1;

            //Add the success columns
            var idColumn = output.OutputColumnCollection.New();
            idColumn.Name = "Id";
            idColumn.SetDataTypeProperties(DataType.DT_WSTR, 40, 0, 0, 0);

            var statusColumn = output.OutputColumnCollection.New();
            statusColumn.Name = "Status";
            statusColumn.SetDataTypeProperties(DataType.DT_WSTR, 10, 0, 0, 0);

            var statusReasonColumn = output.OutputColumnCollection.New();
            statusReasonColumn.Name = "StatusReason";
            statusReasonColumn.SetDataTypeProperties(DataType.DT_WSTR, 255, 0, 0, 0);

            // ValidateExternalMetadata makes Validate return VS_NEEDSNEWMETADATA while no external
            // columns exist.
            ComponentMetaData.UsesDispositions = true;
            ComponentMetaData.ValidateExternalMetadata = true;
        }

        /// <summary>
        /// Left empty, so input columns need no extra processing after their usage type is set.
        /// </summary>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
            // optional override empty method
        }

        /// <summary>
        /// Left empty, so no usage type is rejected for virtual input columns.
        /// </summary>
        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
            // optional override empty method
        }

        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            try
            {

                // Now open a json array buffer 
                // enum the buffer and add in all our json object

                // Instantiate and add json objects into an array
                var jsonObjArray = new List<Dictionary<string, string>>();

                // Counts rows handed to SendData and feeds the rows-written counter after the
                // buffer is finished. Rows whose records are skipped are counted too.
                var destTotalRowsSent = (uint)0;

                while (buffer.NextRow())
                {

                    

                    //create the new dictionary that will be accessed by the jsonbuilder
                    var jsonDict = ReadBuffer(buffer);
                    //Add them dictionary to our list
                    jsonObjArray.Add(jsonDict);

                    // For example, with a batch size of 300 and 750 rows, requests go out at rows
                    // 300 and 600. The remaining 150 rows are sent after the loop.
                    if (jsonObjArray.Count >= _batchSize)
                    {

                        destTotalRowsSent += (uint)jsonObjArray.Count;

                        // The current row is passed so ProcessSuccessJson can move the buffer back
                        // to it once results are written. Reading then resumes with the next
                        // unread row.
                        SendData(buffer, jsonObjArray, buffer.CurrentRow);

                        waitBeforeSendingAnotherBatchOfData();

                        //clear the arr
                        jsonObjArray.Clear();
                    }
                }

                // The final call passes -1 because the buffer is exhausted and there is no
                // position to restore. When the row count is an exact multiple of the batch size,
                // the list is empty and SendData returns without posting.
                destTotalRowsSent += (uint)jsonObjArray.Count;
                SendData(buffer, jsonObjArray, -1);

                // This wait also runs after the final, possibly empty, call, so each buffer ends
                // with one pause.
                waitBeforeSendingAnotherBatchOfData();

                jsonObjArray.Clear();

                //throw an event showing that we sent X rows somewhere
                ComponentMetaData.IncrementPipelinePerfCounter(103 /*Rows written*/, destTotalRowsSent);
            }
            catch (Exception ex)
            {
                if (DebugMode)
                {
                    bool bCancel = false;
                    ErrorSupport.FireErrorWithArgs(-1073548540, out bCancel, new object[] { ex.ToString() });
                    ErrorSupport.FireErrorWithArgs(-1071607559, out bCancel, new object[] { ComponentMetaData.IdentificationString });
                    throw new PipelineComponentHResultException(-1071607559);
                }
                else
                {
                    bool bCancel = false;
                    ErrorSupport.FireErrorWithArgs(-1073548540, out bCancel, new object[] { ex.Message });
                    ErrorSupport.FireErrorWithArgs(-1071607559, out bCancel, new object[] { ComponentMetaData.IdentificationString });
                    throw new PipelineComponentHResultException(-1071607559);
                }
            }
        }

        void waitBeforeSendingAnotherBatchOfData()
        {
            // Blocks the pipeline thread; with the default of 0 it returns immediately.
            Thread.Sleep(_roundTripPauseInSeconds * 1000);    
        }

        /// <summary>
        /// Sends a batch of data to the endpoint, then processes the return output into the respective destination/error out
        /// </summary>
        /// <param name="buffer"></param>
        /// <param name="jsonArr"></param>
        /// <param name="resetCurrRow"></param>
        void SendData(PipelineBuffer buffer, List<Dictionary<string, string>> jsonArr, int resetCurrRow)
        {
            // An empty batch makes no request; this happens on the final call when the row count
            // divides evenly into batches.
            if (jsonArr.Count == 0)
                return;

            //Json-i-fy your-off
            var jsonResponse = _jsonBuilder.BuildJson(jsonArr);

            // In debug mode the outgoing payload and the raw response are each fired as
            // information events.
            if (DebugMode)
            {
                FireInformationAgain = false;
                FireInformation(0, "Sending Json", jsonResponse);
            }

            // First off, if our intent is to delete a batch of leads using the primaryKey.  We need to change the http web request to a 'DELETE' web request.
            var webRequestMethod = _action == "delete" && _destinationObjectName == "lead" ? GarbeNix.TaskFactory.ConnectionManagers.Enums.WebRequestMethod.DELETE : GarbeNix.TaskFactory.ConnectionManagers.Enums.WebRequestMethod.POST;


            // Lead deletes are sent as HTTP DELETE and every other action as POST, always to the
            // configured Destination Object Endpoint.
            var response = _marketoConn.PostDataToEndPoint(
                webRequestMethod
                ,
                _destinationObjectEndpoint, jsonResponse);

            if (DebugMode)
            {
                FireInformationAgain = false;
                FireInformation(0, "Returned Json", response);
            }

            //Post-a-call-pls-kthxbai
            ProcessReturnData(response, buffer, resetCurrRow);

        }

        void ProcessReturnData(string jsonString, PipelineBuffer buffer, int resetCurrRow)
        {
            // A response that is not a JSON object, or that has no "success" value, fails here,
            // and ProcessBuffer reports it as a component error.
            var json = JObject.Parse(jsonString);

            // Any value other than "true" is treated as a failed request. The first entry of
            // "errors" supplies the code and message, and the whole batch fails the component
            // rather than being routed row by row.
            if (((JValue)json["success"]).ToString().ToLower() == "true")
            {
                ProcessSuccessJson(json, buffer, resetCurrRow);
            }
            else
            {
                // Only the first error is reported. Debug mode also includes the whole response in
                // the exception message.
                var errorCode = ((JValue)json["errors"][0]["code"]).ToString();
                var errorMessage = ((JValue)json["errors"][0]["message"]).ToString();

                if (DebugMode)
                {
                    throw new Exception(string.Format(CultureInfo.InvariantCulture, "Failed sending data to Marketo. Error code '{0}' with error message '{1}'. Whole error message returned '{2}'", errorCode, errorMessage, jsonString));
                }
                throw new Exception(string.Format(CultureInfo.InvariantCulture, "Failed sending data to Marketo. Error code '{0}' with error message '{1}'", errorCode, errorMessage));
            }

        }

        /// <summary>
        /// Writes the results back onto the rows just sent. It assumes "result" holds one entry per
        /// row, in the order the rows were read.
        /// </summary>
        private void ProcessSuccessJson(JObject json, PipelineBuffer buffer, int resetCurrRow)
        {
            IDTSInput100 dtsComponentInput = ComponentMetaData.InputCollection[0];


            if (DebugMode)
            {
                bool bCancel = false;
                ErrorSupport.FireInformation(0, ComponentMetaData.Name + " - Calling ProcessSuccessJson", "", 0, ref bCancel);
            }

            var resultObj = (JArray)(json.SelectToken("result"));

           

            //Get the response data
            var resultObjCount = resultObj.Count();

            // Move the buffer back to the first row of the batch that was just sent.
            try
            {
                // Rewinds to the first row of the batch. For example, with 300 results and
                // CurrentRow 299 the difference is negative, so it moves to 0; at CurrentRow 599
                // it moves to 599 − 299 = 300.
                if ((buffer.CurrentRow - resultObjCount) < 0)
                    buffer.CurrentRow = 0;
                else
                    buffer.CurrentRow = buffer.CurrentRow - (resultObjCount - 1);
            }
            catch (Exception)
            {   //At the end of the buffer the current row can't be used, so count back from the row count.
                // After NextRow has returned false the current row cannot be read. The start is
                // then counted back from the row count: for example, 750 rows with 150 results
                // start at 600.
                buffer.CurrentRow = buffer.RowCount - resultObjCount;
            }

            //Go through the results of the posting call by looping through the data back based on the count we just know
            for (var i = 0; i <= resultObjCount - 1; i++)
            {
                // Id and StatusReason stay empty and ErrorCode stays 0 unless the status below
                // supplies them.
                var singleResult = resultObj[i];
                var Id = string.Empty;
                var StatusReason = string.Empty;
                var Status = ((JValue)singleResult["status"]).ToString();
                var ErrorCode = 0;

                // Created, updated and deleted records get an id. Skipped records get the first
                // reason's message and code. Any other status falls through with empty values and
                // is sent to the success output.
                switch (Status)
                {
                    case "created":
                    case "updated":
                    case "deleted":
                        // Lead results carry a numeric "id"; other objects are identified by
                        // "marketoGUID".
                        if (_destinationObjectName == "lead")
                        {
                            Id = ((JValue)singleResult["id"]).ToString();
                        }
                        else
                        {
                            Id = ((JValue)singleResult["marketoGUID"]).ToString();
                        }
                        break;
                    case "skipped":
                        {
                            var reasons = singleResult.SelectToken("reasons[0].message");
                            if (reasons != null)
                            {
                                StatusReason = ((JValue)reasons).ToString();

                            }
                            var errorCodeToken = singleResult.SelectToken("reasons[0].code");
                            if (errorCodeToken != null)
                            {
                                // The code becomes the error code passed to DirectErrorRow for a
                                // redirected row.
                                ErrorCode = Convert.ToInt32((JValue)errorCodeToken);
                            }
                        }
                        break;
                    default:
                        break;
                }

                //forward the data on to the next components
                if (_marketoIdOuputColId != -1)
                    buffer[_marketoIdOuputColId] = Id;

                // First start with what should be on the failure/error out path, so that if failure is set to fail, we don't get errent rows in our success out
                if (Status == "skipped")
                {
                    // Skipped records follow the input's error disposition. The error branch is
                    // handled before the success path, so a failing disposition never sends the
                    // row to the success output first.
                    switch (dtsComponentInput.ErrorRowDisposition)
                    {
                        case DTSRowDisposition.RD_RedirectRow:
                            if (_errorDescriptionOutputCol != -1)
                            {
                                // Truncated to the 1024-character width of ErrorDescription. If
                                // that column index was never resolved, nothing is written and the
                                // row is not redirected at all.
                                buffer[_errorDescriptionOutputCol] = (StatusReason.Length > 1024) ? StatusReason.Substring(0, 1024) : StatusReason;
                                // Passes -1 as the error column, since the failure belongs to the
                                // whole record rather than one input column.
                                buffer.DirectErrorRow(_errorFlagOutputId, ErrorCode, -1);
                                if (DebugMode)
                                {
                                    var bcancel = false;
                                    ErrorSupport.FireInformation(0, ComponentMetaData.Name + " - ErrorCode is " + ErrorCode.ToString(), "", 0, ref bcancel);
                                    ErrorSupport.FireInformation(0, ComponentMetaData.Name + " - ErrorOutputId is " + _errorFlagOutputId.ToString(), "", 0, ref bcancel);
                                    ErrorSupport.FireInformation(0, ComponentMetaData.Name + " - Row Error Description was " + StatusReason, "", 0, ref bcancel);

                                }
                            }
                            break;
                        // A disposition of not used or fail component raises an exception with the
                        // row position shown 1-based, which aborts the buffer.
                        case DTSRowDisposition.RD_NotUsed:
                        case DTSRowDisposition.RD_FailComponent:
                            throw new Exception(string.Format(CultureInfo.InvariantCulture, "Row # {0} failed with error {1}", buffer.CurrentRow + 1, StatusReason));
                        // Ignoring the failure sends the skipped row to the success output, with
                        // status "skipped" and its reason in StatusReason.
                        case DTSRowDisposition.RD_IgnoreFailure:
                            if (_successFlagOutputId != -1)
                            {
                                buffer[_marketoIdOutputCol] = Id;
                                buffer[_marketoStatusOuputColId] = Status;
                                buffer[_marketoStatusReasonOuputColId] = StatusReason;
                                buffer.DirectRow(_successFlagOutputId);
                            }
                            break;
                    }
                }
                else
                {
                    // Every other status sends the row to the success output together with its id,
                    // status and reason.
                    if (_successFlagOutputId != -1)
                    {
                        buffer[_marketoIdOutputCol] = Id;
                        buffer[_marketoStatusOuputColId] = Status;
                        buffer[_marketoStatusReasonOuputColId] = StatusReason;
                        buffer.DirectRow(_successFlagOutputId);
                    }
                }

                // Advances one row per result, so the result array and the rewound rows stay in
                // step.
                buffer.NextRow();
            }


            //Restores the current row index when more rows of this buffer are still to be read.
            if (resetCurrRow > -1)
            {
                // Puts the buffer back on the row where batching stopped, so the outer NextRow
                // loop continues with the first row not yet sent.
                buffer.CurrentRow = resetCurrRow;
            }
        }

        //enumerate all the columns into our dictionary for use with json.net
        Dictionary<string, string> ReadBuffer(PipelineBuffer buffer)
        {
            // Null columns are left out of the dictionary instead of being sent as empty strings,
            // so the JSON for a row only contains fields that have values.
            var rowValues = new Dictionary<string, string>();
            // Walks the parallel name and index arrays built in SetupForExecute.
            var count = _inputColumnNames.Length;
            for (var i = 0; i <= count - 1; i++)
            {
                var index = _inputColumnIDs[i];
                string value = string.Empty;

                //don't want to cause a cast exception if it's null
                if (buffer.IsNull(index) == true)
                {
                    // Kept empty; because Add below is inside the not-null branch, nothing is
                    // added for this column.
                    value = string.Empty;
                }
                else
                {
                    // A second null check on the value itself; DBNull values are skipped just like
                    // IsNull columns.
                    if (object.ReferenceEquals(buffer[index], System.DBNull.Value) == false)
                    {
                        // Long data is read as a blob column, since its value is not a plain
                        // scalar.
                        if (buffer[index] is BlobColumn)
                        {
                            var bCol = (BlobColumn)buffer[index];
                            switch (bCol.ColumnInfo.DataType)
                            {
                                case DataType.DT_IMAGE:
                                    // Binary image data is sent as a Base64 string of the full
                                    // blob.
                                    value = Convert.ToBase64String(bCol.GetBlobData(0, Convert.ToInt32(bCol.Length)));
                                    break;
                                case DataType.DT_NTEXT:
                                case DataType.DT_TEXT:
                                    // Long text is read as a complete string.
                                    value = buffer.GetString(index);
                                    break;
                                default:
                                    // Any other blob type stops the buffer through ProcessBuffer's
                                    // error handler.
                                    throw new Exception("Unhandled long data.");
                            }
                        }
                        else
                        {
                            var bufferColumnInfo = buffer.GetColumnInfo(index);
                            switch (bufferColumnInfo.DataType)
                            {
                                // Database dates use the sortable "s" pattern, producing date and
                                // time separated by "T" without a zone suffix.
                                case DataType.DT_DBDATE:
                                    value = Convert.ToDateTime(buffer[index]).ToString("s");
                                    break;

                                case DataType.DT_DATE:
                                // Both datetime types use the yyyy-MM-ddTHH:mm:ssZ pattern. Its
                                // trailing Z is a literal letter, and the value is not converted
                                // to UTC here.
                                case DataType.DT_DBTIMESTAMP:
                                    value = Convert.ToDateTime(buffer.GetDateTime(index)).ToString("yyyy-MM-ddTHH:mm:ssZ");
                                    break;

                                //Default handles all other types
                                default:
                                    // Numbers and other scalar types use invariant culture, so
                                    // decimals always use a dot, whatever the machine's locale.
                                    value = Convert.ToString(buffer[index], CultureInfo.InvariantCulture);
                                    break;
                            }
                        }
                        // Add throws if two mapped columns share an external metadata name, since
                        // names are used as JSON keys.
                        rowValues.Add(_inputColumnNames[i], value);
                    }
                }
            }
            return rowValues;
        }
        #endregion

        #region Errors and Information

        /// <summary>
        /// Sets the data type properties of an output column without doing any validation.
        /// </summary>
        /// <param name="iOutputId">the identifier of the output</param>
        /// <param name="iOutputColumnId">the identifier of the output column</param>
        /// <param name="eDataType">the data type</param>
        /// <param name="iLength">the length</param>
        /// <param name="iPrecision">the precision</param>
        /// <param name="iScale">the scale</param>
        /// <param name="iCodePage">the code page</param>
        public override void SetOutputColumnDataTypeProperties(int iOutputId, int iOutputColumnId, DataType eDataType, int iLength, int iPrecision, int iScale, int iCodePage)
        {
            //Get unmanaged objects through the metadata
            var output = ComponentMetaData.OutputCollection.GetObjectByID(iOutputId);

            // Both lookups are checked explicitly, so an unknown ID produces a COMException with a
            // readable message.
            if (output == null)
                throw new COMException("Unable to find Output.");

            var outputColumn = output.OutputColumnCollection.GetObjectByID(iOutputColumnId);

            if (outputColumn == null)
                throw new COMException("Unable to find Output Column.");

            // The current properties are saved so they can be restored if the requested
            // combination is rejected.
            var currentDataType = outputColumn.DataType;
            var currentLength = outputColumn.Length;
            var currentPrecision = outputColumn.Precision;
            var currentScale = outputColumn.Scale;
            var currentCodePage = outputColumn.CodePage;

            // Unlike the base behavior named in the summary, a failed change is reported and
            // undone, not left half applied.
            try
            {
                outputColumn.SetDataTypeProperties(eDataType, iLength, iPrecision, iScale, iCodePage);
            }
            catch (COMException comex)
            {
                bool cancel;
                // The COM error code is fired, the column gets its original type back, and the
                // exception is rethrown so the designer still sees the failure.
                ErrorSupport.FireError(comex.ErrorCode, out cancel);

                // Revert to original data types. 
                outputColumn.SetDataTypeProperties(currentDataType, currentLength, currentPrecision, currentScale, currentCodePage);
                throw;
            }
        }

        /// <summary>
        /// Called after all data has been processed through the input
        /// </summary>
        /// <param name="inputId"></param>
        protected override void FinalizeInput(int inputId)
        {
            //nothing to do
        }

        protected override void UpgradeComponent(int version)
        {
            // The target version is CurrentVersion on the DtsPipelineComponent attribute of the
            // runtime type, which is 2 for this class.
            var latestVersion = ((DtsPipelineComponentAttribute)Attribute.GetCustomAttribute(GetType(), typeof(DtsPipelineComponentAttribute), false)).CurrentVersion;
            if (latestVersion != ComponentMetaData.Version)
            {
                // Packages saved before version 2 do not have the pause property, so it is added
                // with its default of 0 before the version is stamped.
                if (ComponentMetaData.Version < 2)
                {
                    //add the properties 
                    CreateCustomProperty<int>("Round Trip Pause In Seconds", "The number of seconds to wait between subsequent calls when using paging / cursor", 0, string.Empty, true);
                }

                // Stamped after any upgrade steps, so the steps run only once per saved package.
                ComponentMetaData.Version = latestVersion;
            }

        }

        #endregion Errors and Information
    }
}
