/*
 * Implements a pipeline source that pulls JSON from a Facebook endpoint through a social OAuth
 * connection and writes it as rows to its single output. At design time SetupComponent creates the
 * connection slot, custom properties and output, and Validate checks them. At run time
 * AcquireConnections obtains the connection, and SetupForExecute resolves the endpoint, parameters
 * and per-column token paths into fields that PrimeOutput then uses. PrimeOutput requests pages in
 * a loop and unpacks each JSON response into rows keyed by column name. It follows the paging
 * "after" cursor by storing it in the parameter list, and stops at the first response that has no
 * cursor.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;
using GarbeNix.TaskFactory.ConnectionManagers.SocialOAuth;
using Newtonsoft.Json.Linq;
using System.IO;
using Newtonsoft.Json;

namespace GarbeNix.TaskFactory.Components.Sources.Facebook
{
    /// <summary>
    /// Registers the class as a source adapter; its editor, icon and display name come from
    /// Constants.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [DtsPipelineComponent(ComponentType = ComponentType.SourceAdapter, CurrentVersion = 1, UITypeName = Constants.UITypeName,
        LocalizationType = typeof(FacebookSource), IconResource = Constants.IconFile, DisplayName = Constants.ComponentName)]
    [ComVisible(false)]
    public class FacebookSource : ComponentBase
    {
        #region Fields

        /// <summary>
        /// Set in AcquireConnections and used by PrimeOutput for every request and for the LastUrl
        /// shown in messages.
        /// </summary>
        private ISocialConnection _connection;
        private string _endPoint = string.Empty;
        private string _rootTokenPath = string.Empty;
        private const string EndOfCursor = "";
        /// <summary>
        /// Filled in SetupForExecute; PrimeOutput later adds or updates an "after" entry in this
        /// list while paging.
        /// </summary>
        private IList<SocialEndpointParameterWithValue> _parameters;
        /// <summary>
        /// Maps an output column name to its JSON token path. Only columns that have a Token Path
        /// value appear here.
        /// </summary>
        private Dictionary<string, string> _queries;
        /// <summary>
        /// Maps an output column name to that column's index in the execution buffer. It has the
        /// same keys as _queries.
        /// </summary>
        private Dictionary<string, int> _bufferIndexes;
        /// <summary>
        /// Built in SetupForExecute from _queries and the root token path.
        /// </summary>
        private IJsonObjectUnpacker _unpacker;
        private const string PagingField = "paging";
        private const string AfterField = "after";

        #endregion Fields

        #region Overrides

        public override void AcquireConnections(object transaction)
        {
            // Cleared first, so a failed acquisition leaves no connection from an earlier call.
            _connection = null;

            IDTSRuntimeConnection100 runtimeConnection;
            try
            {
                // The indexer throws when no connection named ConnectionName exists; that is
                // reported as an error and rethrown as an HRESULT exception.
                runtimeConnection = ComponentMetaData.RuntimeConnectionCollection[Constants.ConnectionName];
            }
            catch (Exception)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1071611878, out cancel, new object[] { Constants.ConnectionName });
                throw new PipelineComponentHResultException(-1071611878);
            }

            var connectionManager = runtimeConnection.ConnectionManager;

            // A slot can exist without a connection manager assigned to it; that case gets its own
            // error, which carries the manager ID.
            if (connectionManager == null)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1071611877, out cancel, new object[] { runtimeConnection.ConnectionManagerID });
                throw new PipelineComponentHResultException(-1071611877);
            }

            try
            {
                // The acquired object must implement ISocialConnection. A failed acquisition and a
                // failed cast both land in the catch, which reports the exception message.
                _connection = (ISocialConnection)connectionManager.AcquireConnection(null);
            }
            catch (Exception ex)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { ex.Message });
                throw new PipelineComponentHResultException(-1071611876);
            }
        }

        /// <summary>
        /// Applies a requested type change to one output column. If the change is rejected, the
        /// column gets back its previous type, length, precision, scale and code page.
        /// </summary>
        public override void SetOutputColumnDataTypeProperties(int iOutputID, int iOutputColumnID, DataType eDataType, int iLength, int iPrecision, int iScale, int iCodePage)
        {
            IDTSOutput100 output = ComponentMetaData.OutputCollection.GetObjectByID(iOutputID);
            if (output == null)
            {
                throw new COMException("Unable to find Output.");
            }

            IDTSOutputColumn100 outputColumn = output.OutputColumnCollection.GetObjectByID(iOutputColumnID);
            if (outputColumn == null)
            {
                throw new COMException("Unable to find Output Column.");
            }

            // Captured before the change so that the catch can put the column back if
            // SetDataTypeProperties rejects the new values.
            var originalDataType = outputColumn.DataType;

            var originalLength = outputColumn.Length;
            var originalPrecision = outputColumn.Precision;
            var originalScale = outputColumn.Scale;
            var originalCodePage = outputColumn.CodePage;

            try
            {
                outputColumn.SetDataTypeProperties(eDataType, iLength, iPrecision, iScale, iCodePage);
            }
            catch (COMException comEx)
            {
                bool cancel;
                ErrorSupport.FireError(comEx.ErrorCode, out cancel);
                // Restores the column first, then rethrows so the caller still sees the original
                // COM error.
                outputColumn.SetDataTypeProperties(originalDataType, originalLength, originalPrecision, originalScale, originalCodePage);

                throw;
            }
        }

        #endregion Overrides

        #region Helpers

        /// <summary>
        /// Rebuilds two maps keyed by output column name: the column's JSON token path and its
        /// buffer index. A column with no Token Path value is left out of both maps, so no query is
        /// built for it.
        /// </summary>
        private void BuildQueriesAndBufferIndexes()
        {
            _queries = new Dictionary<string, string>();
            _bufferIndexes = new Dictionary<string, int>();
            // Only the first output is used, which matches the single output that Validate
            // requires.
            var output = ComponentMetaData.OutputCollection[0];

            foreach (IDTSOutputColumn100 col in output.OutputColumnCollection)
            {
                var tokenPathProperty = MetadataHelpers.GetCustomPropertyInCollection(col.CustomPropertyCollection, Constants.TokenPath);
                if (MetadataHelpers.DoesPropertyHaveValue(tokenPathProperty))
                {
                    // Variables in the path are substituted here. Dictionary.Add throws if two
                    // columns with token paths share a name.
                    _queries.Add(col.Name, ReplaceVariableValue(tokenPathProperty.Value.ToString(), false));
                    // Resolves the column's lineage ID to a position in the output buffer;
                    // PrimeOutput writes each value through this index.
                    _bufferIndexes.Add(col.Name,
                        BufferManager.FindColumnByLineageID(output.Buffer, col.LineageID));

                }
            }
        }

        #endregion Helpers

        #region Helper Overrides

        protected override void SetupForExecute()
        {
            // The endpoint gets variable substitution; the root token path on the next line is
            // used exactly as stored.
            _endPoint = ReplaceVariableValue(MetadataHelpers.GetCustomPropertyValueInCollection<string>(ComponentMetaData.CustomPropertyCollection, Constants.EndPoint, string.Empty), false);

            _rootTokenPath = MetadataHelpers.GetCustomPropertyValueInCollection<string>(ComponentMetaData.CustomPropertyCollection, Constants.RootTokenPath, string.Empty);

            var parametersSavedString = MetadataHelpers.GetCustomPropertyValueInCollection<string>(ComponentMetaData.CustomPropertyCollection, Constants.EndPointParameters, string.Empty);
            if (!string.IsNullOrEmpty(parametersSavedString))
            {
                // Parameters are saved as an XML-serialized list. Only entries with a non-empty
                // value get variables substituted; null or empty values are left untouched.
                _parameters = (IList<SocialEndpointParameterWithValue>)ListToXmlSerializer.DeserializeListObject<SocialEndpointParameterWithValue>(parametersSavedString);

                foreach (var param in _parameters.Where(x => x.Value != null && !string.IsNullOrEmpty(x.Value.ToString())))
                {
                    param.Value = ReplaceVariableValue(param.Value.ToString(), false);
                }
            }
            else
            {
                // An empty list when nothing is saved, so that the Where, All and Add calls on
                // _parameters in PrimeOutput have a list to work on.
                _parameters = new List<SocialEndpointParameterWithValue>();
            }


            // Must run before the unpacker is built, because the unpacker takes the query map.
            BuildQueriesAndBufferIndexes();

            _unpacker = new JsonUnpacker(_queries, _rootTokenPath);
        }


        /// <returns>The valid status of the component.</returns>
        public override DTSValidationStatus Validate()
        {
            // The license check runs before any metadata check.
            Licensing.CheckLicense("IsFacebookSourceEnabled");

            DTSValidationStatus status = base.Validate();

            if (status == DTSValidationStatus.VS_ISCORRUPT)
            {
                return status;
            }

            // Checks stop at the first failure. Structural problems (any input, an output count
            // other than one, dispositions turned off) return VS_ISCORRUPT. A missing column or
            // endpoint, which the user can fix, returns VS_ISBROKEN.
            if (ComponentMetaData.InputCollection.Count > 0)
            {
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            if (ComponentMetaData.OutputCollection.Count != 1)
            {
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            if (ComponentMetaData.OutputCollection[0].OutputColumnCollection.Count == 0)
            {
                bool cancel = false;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { "No output columns have been defined." });
                return DTSValidationStatus.VS_ISBROKEN;
            }

            // SetupComponent turns UsesDispositions on, so metadata with it turned off is treated
            // as corrupt.
            if (!ComponentMetaData.UsesDispositions)
            {
                bool cancel;
                ErrorSupport.FireError(-1073450961, out cancel);
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            // Only the endpoint's presence is checked here; its value is not tested against the
            // API.
            if ((string)GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, Constants.EndPoint, string.Empty) == string.Empty)
            {
                bool cancel = false;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { "End Point property has not been defined." });
                return DTSValidationStatus.VS_ISBROKEN;
            }

            return status;
        }

        #endregion Helper Overrides

        #region Base Overrides

        protected override string InitialName
        {
            get { return Constants.ComponentName; }
        }

        protected override string InitialDescription
        {
            get { return Constants.ComponentDescription; }
        }

        /// <summary>
        /// Uses none of its arguments. Every call appends to the first output a column named
        /// NewColumn, typed as a 50-character Unicode string, with an empty Token Path property.
        /// Until that property is given a value, BuildQueriesAndBufferIndexes skips the column.
        /// </summary>
        public override IDTSOutputColumn100 InsertOutputColumnAt(int outputId, int outputColumnIndex, string name, string description)
        {
            IDTSOutputColumn100 column = ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();

            column.Name = "NewColumn";
            column.SetDataTypeProperties(DataType.DT_WSTR, 50, 0, 0, 0);

            IDTSCustomProperty100 tokenPath = column.CustomPropertyCollection.New();
            tokenPath.Name = Constants.TokenPath;
            tokenPath.Value = string.Empty;

            return column;
        }

        protected override void SetupComponent()
        {
            // Notify the pipeline that the component use Dispositions
            ComponentMetaData.UsesDispositions = true;

            ComponentMetaData.Description = Constants.ComponentDescription;
            ComponentMetaData.ContactInfo = "TF Facebook Source;Sample Vendor, Inc; Task Factory (c) 2009 - 2016 Sample Vendor, Inc; http://www.samplevendor.example;support@samplevendor.example";

            // This is the slot that AcquireConnections later looks up by ConnectionName.
            IDTSRuntimeConnection100 connection = ComponentMetaData.RuntimeConnectionCollection.New();
            connection.Name = Constants.ConnectionName;
            connection.Description = "Task Factory Social OAuth Connection";

            // Create the EndPoint custom property.
            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, Constants.EndPoint, "The end point used to retrieve data from the Facebook API", string.Empty, string.Empty, true);
            // Create the selectedEndPoint custom property
            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, Constants.SelectedEndPoint, "The end point selected in the UI. This is not used by the facebook source to retrieve data.", string.Empty, string.Empty, true);
            // Create the endpointParameters custom property
            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, Constants.EndPointParameters, "Parameters used to build the query string used to retrieve data from the Facebook API", string.Empty, string.Empty, true);
            // Create the RootPath custom property
            MetadataHelpers.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, Constants.RootTokenPath, "The root json path used as a starting point when outputting data", string.Empty, string.Empty, true);

            // Add an output
            ComponentMetaData.OutputCollection.New();
            // Creates exactly one output, which matches the output-count check in Validate.
            ComponentMetaData.OutputCollection[0].Name = "Facebook Source Output";
            ComponentMetaData.ValidateExternalMetadata = false;
        }

        /// <summary>
        /// Fills only buffers[0]. A missing or null buffer makes the method return before any
        /// request is sent.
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
            if (buffers.Length < 1)
            {
                return;
            }

            PipelineBuffer buffer = buffers[0];

            if (buffer == null)
            {
                return;
            }

            string results = string.Empty;
            var nextCursor = string.Empty;
            do
            {
                try
                {
                    // Each request sends only the parameters with a non-empty value. On later
                    // passes this includes the after cursor that is set at the end of the loop
                    // body.
                    results = _connection.GetStringFromEndPoint(_endPoint,
                        _parameters.Where(x => x.Value != null && !string.IsNullOrEmpty(x.Value.ToString())).ToList());
                }
                catch (Exception ex)
                {
                    bool cancel;
                    // The connection's LastUrl identifies which request failed.
                    ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { string.Format("An error occurred processing calling url {0}. Error was {1}", _connection.LastUrl, ex.Message) });
                    ErrorSupport.FireErrorWithArgs(-1071607563, out cancel, new object[] { ComponentMetaData.IdentificationString });

                    throw new PipelineComponentHResultException(-1071607563);
                }

                // The response is parsed without a target type: a JSON object comes back as a
                // JObject and an array as a JArray.
                object resultsObject = GetResultsObject(results);

                List<Dictionary<string, object>> unpackedData;

                // Reset on every pass, so a response without a cursor ends the loop instead of
                // reusing the previous page's cursor.
                nextCursor = string.Empty;

                // Only object responses are searched for paging. An array response is unpacked as
                // it is and, having no cursor, ends the loop after this pass.
                if (resultsObject is JObject)
                {
                    JObject resultsJObject = resultsObject as JObject;

                    // Example: a response containing paging.cursors.after = X sets nextCursor to
                    // X. A response with paging but no cursors object, or with cursors but no
                    // after, leaves it unset.
                    JToken pagingJToken = resultsJObject.SelectToken(PagingField);

                    if(pagingJToken != null)
                    {
                        if (pagingJToken.SelectToken("cursors") != null)
                        {
                            var cursorsToken = pagingJToken.SelectToken("cursors");

                            JToken afterToken = cursorsToken.SelectToken(AfterField);

                            if (afterToken != null)
                            {
                                nextCursor = afterToken.ToString();
                            }
                        }
                        
                    }

                    unpackedData = _unpacker.UnpackData(resultsJObject);
                }
                else
                {
                    JArray resultsJArray = resultsObject as JArray;

                    unpackedData = _unpacker.UnpackData(resultsJArray);
                }

                // An information message is raised for every page fetched, with its row count and
                // URL.
                FireInformation(0, ComponentMetaData.Name, string.Format("Retrieved {0} rows from {1}.", unpackedData.Count, _connection.LastUrl));
                foreach (var row in unpackedData)
                {
                    // Adds one buffer row per unpacked dictionary. Columns whose names are absent
                    // from the dictionary are not set on that row.
                    buffer.AddRow();
                    foreach (var pair in row)
                    {
                        try
                        {
                            if (pair.Value == null)
                            {
                                
                                    // Null values are written with SetNull instead of being
                                    // assigned.
                                    buffer.SetNull(_bufferIndexes[pair.Key]);
                                
                            }
                            else
                            {
                                    // The unpacked value is assigned as it is. A key with no
                                    // buffer index, or a value the column type rejects, throws
                                    // into the catch below, which names the column and the value.
                                    buffer[_bufferIndexes[pair.Key]] = pair.Value;
                               
                            }
                        }
                        catch (Exception ex)
                        {
                            bool cancel;
                            ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { string.Format("An error occurred trying to set the value of the '{0}' column to '{1}'. Error was {2}", pair.Key, (pair.Value == null ? "Null" : pair.Value.ToString()), ex.Message) });
                            ErrorSupport.FireErrorWithArgs(-1071607563, out cancel, new object[] { ComponentMetaData.IdentificationString });

                            throw new PipelineComponentHResultException(-1071607563);
                        }
                    }
                }

                // When a cursor was found, it is stored as the single "after" parameter, added on
                // the first page and overwritten afterwards. Example: page 1 returns cursor A, so
                // request 2 sends after=A; page 2 returns B, so request 3 sends after=B; a page
                // without a cursor stops the loop.
                if (nextCursor != EndOfCursor)
                {
                    if (_parameters.All(x => x.Name != AfterField))
                    {
                        _parameters.Add(new SocialEndpointParameterWithValue(AfterField, nextCursor));
                    }
                    else
                    {
                        var afterParam = _parameters.First(x => x.Name == AfterField);

                        afterParam.Value = nextCursor;
                    }
                }

            } while (nextCursor != EndOfCursor);


            // Marks the end of rows only after every page has been written.
            buffer.SetEndOfRowset();
        }

        /// <summary>
        /// Deserializes the response text with a default JsonSerializer, which yields LINQ-to-JSON
        /// objects for JSON objects and arrays.
        /// </summary>
        private object GetResultsObject(string results)
        {
            using (var stringReader = new StringReader(results))
            {
                using (var jsonReader = new JsonTextReader(stringReader))
                {
                    var jsonSerializer = new JsonSerializer();

                    return jsonSerializer.Deserialize(jsonReader);
                }
            }
        }

        /// <summary>
        /// The PostProcessInputColumn function performs additional actions on an input column after the external metadata is 
        /// refreshed.
        /// </summary>
        /// <param name="currentInputColumn">Component metadata for the input column</param>
        /// <param name="usageType">The DTSUsageType enumeration indicates how the column will used.</param> 
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {}

        /// <summary>
        /// ValidateUsageType is used to verify that the DTSUsageType of the column has not been changed and invalidated.
        /// </summary>
        /// <param name="virtualInputColumn">Component metadata for the virtual input column</param>
        /// <param name="usageType">The DTSUsageType enumeration indicates how the column will used.</param> 
        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {}

        /// <summary>
        /// ProcessBuffer is called to process the input buffer.
        /// </summary>
        /// <param name="inputId">Id of the input</param> 
        /// <param name="buffer">PipelineBuffer to be processed</param> 
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {}

        /// <summary>
        /// FinalizeInput is called to complete processing on an input.
        /// </summary>
        /// <param name="inputId">Id of the input</param> 
        protected override void FinalizeInput(int inputId)
        {}

        protected override void UpgradeComponent(int version)
        {
            // The version declared on the DtsPipelineComponent attribute. When the saved metadata
            // has a different version, only the version number is updated; no other metadata is
            // changed.
            int currentComponentVersion = ((DtsPipelineComponentAttribute)Attribute.GetCustomAttribute(GetType(), typeof(DtsPipelineComponentAttribute), false)).CurrentVersion;
            int componentMetaDataVersion = ComponentMetaData.Version;
            if (currentComponentVersion == componentMetaDataVersion) return;
            ComponentMetaData.Version = currentComponentVersion;
        }

        #endregion Base Overrides
    }
}
