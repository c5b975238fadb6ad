/*
 * Exposes an SSIS pipeline source that reads JSON from a Twitter endpoint through a Social OAuth
 * connection manager and writes the unpacked values into one output as rows. At design time
 * SetupComponent creates the connection slot, the custom properties and the single output, and
 * Validate checks that shape. At run time AcquireConnections resolves the connection,
 * SetupForExecute reads the properties and builds the column-to-token maps and the JSON unpacker,
 * and PrimeOutput then requests pages repeatedly, following the next_cursor value until it is "0"
 * and pausing between requests. PrimeOutput depends on the state that the two earlier calls leave
 * in the fields.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

using GarbeNix.TaskFactory.ConnectionManagers.SocialOAuth;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;
using System.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System.Threading;
using System.IO;

namespace GarbeNix.TaskFactory.Components.Sources.Twitter
{
    /// <summary>
    /// <b>Task Factory Twitter Source</b> 
    /// </summary>
    [ComVisible(false)]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    [DtsPipelineComponentAttribute(
        DisplayName = Constants.ComponentName,
        IconResource = Constants.IconFile,
        LocalizationType = typeof(TwitterSource),
        ComponentType = ComponentType.SourceAdapter,
        UITypeName = Constants.UITypeName,
        CurrentVersion = 1)]
    public class TwitterSource : ComponentBase
    {
        #region Global Variables

        /// <summary>
        /// Set by AcquireConnections and used by PrimeOutput to issue each request and to report
        /// the last URL it called.
        /// </summary>
        private ISocialConnection SocialConnectionForm;

        /// <summary>
        /// Filled by SetupForExecute from the serialized parameter list. PrimeOutput then adds or
        /// updates the cursor entry on it between pages.
        /// </summary>
        private IList<SocialEndpointParameterWithValue> EndPointParametersWithValue;

        private RootTokenTypeEnum RootTokenType;

        /// <summary>
        /// Maps an output column name to its JSON token path, after variable replacement. It holds
        /// only columns whose Token Path property has a value.
        /// </summary>
        private Dictionary<string, string> _tokens;

        /// <summary>
        /// Maps the same column names to their index in the output buffer, so each unpacked value
        /// can be written by name.
        /// </summary>
        private Dictionary<string, int> _bufferColumnIndex;

        /// <summary>
        /// Built in SetupForExecute from _tokens and the root path. It turns each JSON response
        /// into a list of column-name/value rows.
        /// </summary>
        private IJsonObjectUnpacker _unpacker;

        /// <summary>
        /// Seconds to sleep between pages. PrimeOutput multiplies it by 1000 to get milliseconds.
        /// </summary>
        private int _numberOfSecondsToPauseBetweenRoundTrip;

        /// <summary>
        /// Query-string parameter name used to send the next cursor value back to the endpoint.
        /// </summary>
        private const string TwitterCursorVariable = "cursor";

        /// <summary>
        /// The cursor value that ends paging. It is also the starting value in PrimeOutput, so a
        /// response without next_cursor stops the loop after one page.
        /// </summary>
        private const string Zero = "0";

        /// <summary>
        /// JSON property read from an object response to find the cursor for the next page.
        /// </summary>
        private const string NextCursor = "next_cursor";

        /// <summary>
        /// Substring searched for in an exception message to recognise a Too Many Requests
        /// response.
        /// </summary>
        private const string RateLimit = "(429)";

        /// <summary>
        /// Error code fired when the named runtime connection cannot be found in the collection.
        /// </summary>
        private const int ErrorNoConnectionSelected = -1071611878;

        /// <summary>
        /// Error code fired when the runtime connection has no connection manager attached.
        /// </summary>
        private const int ErrorNoSuchConnection = -1071611877;

        /// <summary>
        /// HResult thrown after the connection manager fails to hand back a connection.
        /// </summary>
        private const int ErrorAcquireConnectionFailed = -1071611876;

        /// <summary>
        /// Generic error code that carries a free-text message argument. It is used throughout for
        /// custom messages.
        /// </summary>
        private const int ErrorWithMessage = -1073548540;

        /// <summary>
        /// Error code fired by Validate when the metadata does not use dispositions.
        /// </summary>
        private const int ErrorComponentDoesNotUseDispositions = -1073450961;

        /// <summary>
        /// Error code fired and thrown when PrimeOutput cannot fetch a page or set a column value.
        /// </summary>
        private const int ErrorPrimeOutputFailed = -1071607563;

        private string _endPoint = string.Empty;

        private string _rootPath = string.Empty;

        public enum RootTokenTypeEnum : int
        {
            Object = 1,
            /// <summary>
            /// Takes the value 2 by implicit increment from Object.
            /// </summary>
            Array
        }

        #endregion

        #region Constructor
        public TwitterSource() { }
        #endregion

        #region Aquire Connections
        
        /// <summary>
        /// AcquireConnections
        /// </summary>
        /// <param name="transaction"></param>
        public override void AcquireConnections(Object transaction)
        {
            // Always Reset Connection to Null
            SocialConnectionForm = null;

            IDTSRuntimeConnection100 runtimeConnection = null;

            try
            {
                // The collection indexer throws when no connection with this name exists, so a
                // missing slot is reported through the catch below.
                runtimeConnection = ComponentMetaData.RuntimeConnectionCollection[Constants.ConnectionName];
            }
            catch (Exception)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(ErrorNoConnectionSelected, out cancel, Constants.ConnectionName);
                // The error is fired before throwing so that the package log shows which
                // connection name was expected.
                throw new PipelineComponentHResultException(ErrorNoConnectionSelected);
            }

            IDTSConnectionManager100 managedConnection = runtimeConnection.ConnectionManager;
            if (managedConnection == null)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(ErrorNoSuchConnection, out cancel, runtimeConnection.ConnectionManagerID);
                throw new PipelineComponentHResultException(ErrorNoSuchConnection);
            }

            try
            {
                // The connection manager's object is cast to ISocialConnection. A wrong type
                // raises an exception here, which the catch below reports.
                SocialConnectionForm = (ISocialConnection)managedConnection.AcquireConnection(null);
            }
            catch (Exception ex)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(ErrorWithMessage, out cancel, ex.Message);
                // The underlying message goes out under the generic message code, while the thrown
                // HResult marks the acquire failure.
                throw new PipelineComponentHResultException(ErrorAcquireConnectionFailed);
            }
        }

        #endregion
        
        #region Custom Datatype Methods

        /// <summary>
        /// Sets custom datatype properties
        /// </summary>
        /// <param name="iOutputID"></param>
        /// <param name="iOutputColumnID"></param>
        /// <param name="eDataType"></param>
        /// <param name="iLength"></param>
        /// <param name="iPrecision"></param>
        /// <param name="iScale"></param>
        /// <param name="iCodePage"></param>
        public override void SetOutputColumnDataTypeProperties(int iOutputID, int iOutputColumnID, DataType eDataType, int iLength, int iPrecision, int iScale, int iCodePage)
        {
            IDTSOutput100 componentMetaDataOutput = ComponentMetaData.OutputCollection.GetObjectByID(iOutputID);
            if (null == componentMetaDataOutput)
            {
                throw new COMException("Unable to find Output.");

            }
            IDTSOutputColumn100 outputColumn = componentMetaDataOutput.OutputColumnCollection.GetObjectByID(iOutputColumnID);
            if (null == outputColumn)
            {
                throw new COMException("Unable to find Output Column.");
            }


            // Saves the column's current type settings so they can be restored if the new ones are
            // rejected.
            DataType col_eDataType = outputColumn.DataType;
            int col_iLength = outputColumn.Length;
            int col_iPrecision = outputColumn.Precision;
            int col_iScale = outputColumn.Scale;
            int col_iCodePage = outputColumn.CodePage;

            try
            {
                outputColumn.SetDataTypeProperties(eDataType, iLength, iPrecision, iScale, iCodePage);
            }
            catch (COMException ex)
            {
                bool cancel;
                ErrorSupport.FireError(ex.ErrorCode, out cancel);
                // Puts the previous type settings back before rethrowing, so a rejected change
                // leaves the column as it was.
                outputColumn.SetDataTypeProperties(col_eDataType, col_iLength, col_iPrecision, col_iScale, col_iCodePage);
                throw;
            }

        }

        #endregion

        #region SetupForExecte Method

        /// <summary>
        /// Sets up the token paths and buffer column indexes of the output columns.
        /// </summary>
        private void SetUpTokens()
        {
            _tokens = new Dictionary<string, string>();
            _bufferColumnIndex = new Dictionary<string, int>();
            IDTSOutput100 output = ComponentMetaData.OutputCollection[0];

            foreach (IDTSOutputColumn100 outputColumn in output.OutputColumnCollection)
            {
                // Only columns that have a non-empty Token Path are mapped. Other output columns
                // receive no values from PrimeOutput.
                IDTSCustomProperty100 jsonPathProp = MetadataHelpers.GetCustomPropertyInCollection(outputColumn.CustomPropertyCollection, Constants.TokenPath);

                if (MetadataHelpers.DoesPropertyHaveValue(jsonPathProp))
                {
                    // Dictionary.Add throws on a duplicate key, so two columns with the same name
                    // would stop setup here.
                    _tokens.Add(outputColumn.Name, (ReplaceVariableValue(jsonPathProp.Value.ToString())));
                    // Resolves the buffer position by lineage ID, which is valid only once the
                    // output buffer exists at execution time.
                    _bufferColumnIndex.Add(outputColumn.Name, BufferManager.FindColumnByLineageID(output.Buffer, outputColumn.LineageID));
                }
            }
        }

        /// <summary>
        /// Sets up this instance for execute.
        /// </summary>
        protected override void SetupForExecute()
        {
            #region Get Properties
            
            // Variable references in the endpoint are replaced, while the root path below is used
            // exactly as stored.
            _endPoint = ReplaceVariableValue(MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, Constants.EndPoint, string.Empty));

            _rootPath = MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, Constants.RootTokenPath, string.Empty);

            // The stored integer is cast to the enum, with Object (1) as the default when the
            // property is absent.
            RootTokenType = (RootTokenTypeEnum)MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, Constants.RootTokenType, (int)RootTokenTypeEnum.Object);

            _numberOfSecondsToPauseBetweenRoundTrip = MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, Constants.NumberOfSecondsToPauseBetweenRoundTrips, 0);
            
            string endPointParametersJson = MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, Constants.EndPointParameters, string.Empty);

            #endregion

            if(!string.IsNullOrEmpty(endPointParametersJson))
            {
                // The parameter list is stored as serialized text in a custom property and rebuilt
                // here as objects.
                EndPointParametersWithValue = ListToXmlSerializer.DeserializeListObject<SocialEndpointParameterWithValue>(endPointParametersJson);
                // Only parameters with a non-empty value get variable replacement. Empty ones are
                // also filtered out again when each request is built.
                EndPointParametersWithValue.Where(c => c.Value != null && !string.IsNullOrEmpty(c.Value.ToString()))
                                    .ToList()
                                    .ForEach(c => c.Value = ReplaceVariableValue(c.Value.ToString()));
            }
            else
            {
                EndPointParametersWithValue = new List<SocialEndpointParameterWithValue>();
            }

            // Must run before the unpacker is built, because the unpacker takes the token map that
            // this call fills.
            SetUpTokens();

            _unpacker = new JsonUnpacker(_tokens, _rootPath);
        }

        #endregion

        #region Validate Method

        /// <summary>
        /// Overrides Validate to set additional component settings.
        /// </summary>
        /// <remarks>Base class method does all the real work.</remarks>
        public override DTSValidationStatus Validate()
        {
            // check license
            Licensing.CheckLicense("IsTwitterSourceEnabled");

            DTSValidationStatus componentStatus = base.Validate();

            // A corrupt result from the base check is returned at once, because the checks below
            // read the metadata it vouches for.
            if (componentStatus == DTSValidationStatus.VS_ISCORRUPT) { return componentStatus; }

            // A source must have no inputs and exactly one output, and any other shape is treated
            // as corrupt, not merely broken.
            if (ComponentMetaData.InputCollection.Count > 0)
            {
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            if (ComponentMetaData.OutputCollection.Count != 1)
            {
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            // Missing columns are reported as broken, which the user can correct in the editor.
            if (ComponentMetaData.OutputCollection[0].OutputColumnCollection.Count < 1)
            {
                bool cancel = false;

                ErrorSupport.FireErrorWithArgs(ErrorWithMessage, out cancel, "No output columns have been defined.");

                return DTSValidationStatus.VS_ISBROKEN;
            }

            if (!ComponentMetaData.UsesDispositions)
            {
                bool cancel;

                ErrorSupport.FireError(ErrorComponentDoesNotUseDispositions, out cancel);

                return DTSValidationStatus.VS_ISCORRUPT;
            }

            // Only emptiness is checked here. Variable substitution of the endpoint happens later,
            // in SetupForExecute.
            string endPoint = GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, Constants.EndPoint, string.Empty);

            if (endPoint == string.Empty)
            {
                bool cancel = false;

                ErrorSupport.FireErrorWithArgs(ErrorWithMessage, out cancel, "End Point property has not been defined.");

                return DTSValidationStatus.VS_ISBROKEN;
            }

            try
            {                
                // The value is read only so that an OverflowException raised while converting the
                // stored value is turned into a validation error.
                int secondsToPause = MetadataHelpers.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, Constants.NumberOfSecondsToPauseBetweenRoundTrips, 0);
            }
            catch (OverflowException)
            {
                bool cancel = false;

                ErrorSupport.FireErrorWithArgs(ErrorWithMessage, out cancel, "Number Of Seconds Between Round Trips will cause an int overflow. Set the value to a lower value.");

                return DTSValidationStatus.VS_ISBROKEN;   
            }

            return componentStatus;
        }

        #endregion

        #region Component Settings
        
        /// <summary>
        /// The name of the component.
        /// </summary>
        protected override string InitialName
        {
            get
            {
                return Constants.ComponentName;
            }
        }

        /// <summary>
        /// The description of the component.
        /// </summary>
        protected override string InitialDescription
        {
            get
            {
                return Constants.ComponentDescription;
            }
        }

        #endregion

        #region Component Design 

        /// <summary>
        /// Inserts a new output column into the component at the specified output index.
        /// </summary>
        /// <param name="outputId">The ID of the output.</param>
        /// <param name="outputColumnIndex">The index location in the collection to insert this new output column.</param>
        /// <param name="name">The name of the output column.</param>
        /// <param name="description">The description of the output column.</param>
        /// <returns></returns>
        public override IDTSOutputColumn100 InsertOutputColumnAt(int outputId, int outputColumnIndex, string name, string description)
        {
            // The column is always appended to the first output, named NewColumn and typed DT_WSTR
            // with length 50. The index, name and description arguments are not applied.
            IDTSOutputColumn100 outputColumn = ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();

            outputColumn.Name = "NewColumn";
            outputColumn.SetDataTypeProperties(DataType.DT_WSTR, 50, 0, 0, 0);
            IDTSCustomProperty100 jsonPath = outputColumn.CustomPropertyCollection.New();
            // Matches Constants.TokenPath. Because the value is empty, SetUpTokens skips the
            // column until a path is entered.
            jsonPath.Name = "Token Path";
            jsonPath.Value = string.Empty;

            return outputColumn;
        }

        /// <summary>
        /// Initializes this instance of the component.
        /// </summary>
        protected override void SetupComponent()
        {
            // Validate treats metadata without dispositions as corrupt, so this flag has to be set
            // when the component is created.
            ComponentMetaData.UsesDispositions = true;
            ComponentMetaData.Description = "Retrieve data from Twitter API";
            ComponentMetaData.ContactInfo = "TF Twitter Source;GarbeNix, Inc; Task Factory (c) 2009 - 2017 GarbeNix, Inc; http://www.example-vendor.example;support@example-vendor.example";

            // Creates the connection slot that AcquireConnections later looks up by
            // Constants.ConnectionName.
            IDTSRuntimeConnection100 packageConnection = ComponentMetaData.RuntimeConnectionCollection.New();
            packageConnection.Name = Constants.ConnectionName;
            packageConnection.Description = "Task Factory Social OAuth Connection";

            MetadataHelpers.CreateCustomPropertyInCollection<string>(ComponentMetaData.CustomPropertyCollection,
                Constants.EndPoint, "The end point used to retrieve data from the Twitter API", string.Empty, string.Empty, true);

            MetadataHelpers.CreateCustomPropertyInCollection<string>(ComponentMetaData.CustomPropertyCollection,
                Constants.SelectedEndPoint, "The end point selected in the UI. This is not used by the twitter source to retrieve data.", string.Empty, string.Empty, true);

            MetadataHelpers.CreateCustomPropertyInCollection<string>(ComponentMetaData.CustomPropertyCollection,
                Constants.EndPointParameters, "Parameters used to build the query string used to retrieve data from the Twitter API", string.Empty, string.Empty, true);

            MetadataHelpers.CreateCustomPropertyInCollection<string>(ComponentMetaData.CustomPropertyCollection, 
                Constants.RootTokenPath, "The root json path used as a starting point when outputting data", string.Empty, string.Empty, true);

            // The root type is stored with its enum type name so that the property editor can show
            // Object or Array.
            MetadataHelpers.CreateCustomPropertyInCollection<RootTokenTypeEnum>(ComponentMetaData.CustomPropertyCollection, 
                Constants.RootTokenType, "The root json data type. Either it's a JSON object or array", RootTokenTypeEnum.Object, typeof(RootTokenTypeEnum).AssemblyQualifiedName, true);

            // The pause defaults to 0, so pages are requested back to back unless the user sets a
            // delay.
            MetadataHelpers.CreateCustomPropertyInCollection<int>(ComponentMetaData.CustomPropertyCollection,
                Constants.NumberOfSecondsToPauseBetweenRoundTrips, "The number of seconds to wait between returning to the twitter api to retrieve the next queryset.", 0, string.Empty, true);

            ComponentMetaData.OutputCollection.New();
            ComponentMetaData.OutputCollection[0].Name = "Twitter Source Output";

            // External metadata validation is turned off.
            ComponentMetaData.ValidateExternalMetadata = false;
        }

        #endregion

        #region PrimeOutput

        /// <summary>
        /// Retrieves the data from the end point, following the cursor until no further pages remain,
        /// and adds the unpacked rows to the output buffer.
        /// </summary>
        /// <param name="outputs"></param>
        /// <param name="outputIDs"></param>
        /// <param name="buffers"></param>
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

            // With no buffer supplied there is nothing to fill, so the method returns without
            // requesting data.
            if (buffers.Length < 1)
            {
                return;
            }

            PipelineBuffer buffer = buffers[0];

            if (buffer == null)
            {
                return;
            }

            string strData = string.Empty;
            // Starts at "0" so that, unless an object response supplies a next_cursor, the loop
            // runs exactly once.
            String nextQuery = "0";

            do
            {
                try
                {
                    // Each request sends only parameters that have a value, including the cursor
                    // added after the previous page.
                    strData = SocialConnectionForm.GetStringFromEndPoint(_endPoint, 
                        EndPointParametersWithValue.Where(c => c.Value != null && !string.IsNullOrEmpty(c.Value.ToString())).ToList());

                }
                catch (Exception ex)
                {
                    // A 429 failure is reported as a warning and ends paging. SetEndOfRowset still
                    // runs, so rows from earlier pages are kept.
                    if (ex.Message.Contains(RateLimit))
                    {

                        ComponentMetaData.FireWarning(0, ComponentMetaData.Name, "Twitter returned an error of 'Too Many Requests' which means the rate limit for the API used was reached. The Number Of Seconds Between Round Trips should be increased to prevent this from occurring.", string.Empty, 0);
                    
                        break;
                    }

                    bool cancel;

                    ErrorSupport.FireErrorWithArgs(ErrorWithMessage, out cancel, String.Format("An error occurred processing calling url {0}. Error was {1}", SocialConnectionForm.LastUrl, ex.Message));
                    ErrorSupport.FireErrorWithArgs(ErrorPrimeOutputFailed, out cancel, ComponentMetaData.IdentificationString);

                    // Any other request failure fires two errors, one with the URL and message and
                    // one with the component identity, then aborts execution.
                    throw new PipelineComponentHResultException(ErrorPrimeOutputFailed);
                }

                var jsonObject = Json(strData);

                List<Dictionary<string, object>> list = null;

                // Only an object response can carry next_cursor. An array response is unpacked as
                // is and leaves the cursor unchanged.
                if (jsonObject is JObject)
                {
                    var rootJsonObject = jsonObject as JObject;
                    JToken jNextPageUrl = rootJsonObject.SelectToken(NextCursor);

                    if (jNextPageUrl != null)
                    {
                        // For example, a numeric next_cursor of 1234 becomes "1234" and the next
                        // request sends cursor=1234. A value of 0 becomes "0" and ends the loop.
                        nextQuery = jNextPageUrl.ToString();
                    }

                    list = _unpacker.UnpackData(rootJsonObject);
                }
                else
                {
                    var rootJsonObject = jsonObject as JArray;
                    list = _unpacker.UnpackData(rootJsonObject);
                }

                FireInformation(0, ComponentMetaData.Name, string.Format("Retrieved {0} rows from {1}.", list.Count, SocialConnectionForm.LastUrl));

                // Iterate through the rows
                foreach (var row in list)
                {
                    // One buffer row is added for each unpacked row. Columns the row does not
                    // mention keep their default value.
                    buffer.AddRow();

                    foreach (var col in row)
                    {                        
                        try
                        {
                            // An unpacked key that is absent from _bufferColumnIndex, or a value
                            // that the column type rejects, throws here and is reported below.
                            buffer[_bufferColumnIndex[col.Key]] = col.Value;
                        }
                        catch (Exception ex)
                        {
                            bool cancel;

                            ErrorSupport.FireErrorWithArgs(ErrorWithMessage, out cancel, String.Format("An error occurred trying to set the value of the '{0}' column to '{1}'. Error was {2}", col.Key, col.Value.ToString(), ex.Message));
                            ErrorSupport.FireErrorWithArgs(ErrorPrimeOutputFailed, out cancel, ComponentMetaData.IdentificationString);

                            throw new PipelineComponentHResultException(ErrorPrimeOutputFailed);
                        }
                    }                    
                }

                // The cursor parameter is added the first time and overwritten after that, so it
                // appears only once in the query.
                if (nextQuery != Zero)
                {
                    if (EndPointParametersWithValue.All(c => c.Name != TwitterCursorVariable))
                    {
                        EndPointParametersWithValue.Add(new SocialEndpointParameterWithValue(TwitterCursorVariable, nextQuery));
                    }
                    else
                    {
                        EndPointParametersWithValue.First(c => c.Name == TwitterCursorVariable).Value = nextQuery;
                    }

                    FireInformation(0, ComponentMetaData.Name, string.Format("Waiting {0} seconds before next round trip.",_numberOfSecondsToPauseBetweenRoundTrip));
                    
                    // For example, a pause of 5 seconds sleeps 5000 ms before the next request. No
                    // sleep follows the last page.
                    Thread.Sleep((_numberOfSecondsToPauseBetweenRoundTrip * 1000));
                }

            }
            while (nextQuery != Zero);

            // Signals the end of the data to downstream components. It runs after normal
            // completion and after a rate-limit break.
            buffer.SetEndOfRowset();
        }

        /// <summary>
        /// Deserializes without a target type, so Json.NET returns a JObject for an object, a
        /// JArray for an array and a JValue for a primitive.
        /// </summary>
        private object Json(string s)
        {
            using (var textReader = new StringReader(s))
            {
                using (var jsonTextReader = new JsonTextReader(textReader))
                {
                    var serializer = new JsonSerializer();
                    return serializer.Deserialize(jsonTextReader);
                }
            }
        }

        #endregion
                
        #region Process Methods (Not Used - Base Class Overrides)
        
        /// <summary>
        /// Not used by this source component.
        /// </summary>
        /// <param name="currentInputColumn"></param>
        /// <param name="usageType"></param>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
        }

        /// <summary>
        /// Not used by this source component.
        /// </summary>
        /// <param name="virtualInputColumn"></param>
        /// <param name="usageType"></param>
        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
        }
        
        /// <summary>
        /// Run-time method, call repeatedly for each buffer that your component receives.
        /// </summary>
        /// <param name="inputId"></param>
        /// <param name="buffer"></param>
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            // Sources do not have inputs to process buffers for
        }
               
        /// <summary>
        /// Currently not used in this component.
        /// </summary>
        /// <param name="inputId"></param>
        protected override void FinalizeInput(int inputId)
        {

        }

        #endregion
        
        #region Upgrade

        /// <summary>
        /// Performs upgrades and additional modifications to the default 
        /// metadata created before the component was validated.
        /// </summary>
        /// <param name="version">The version.</param>
        protected override void UpgradeComponent(int version)
        {
            // Get the default attribute instance in effect.
            int currentVersion = ((DtsPipelineComponentAttribute)(Attribute.GetCustomAttribute(GetType(), typeof(DtsPipelineComponentAttribute), false))).CurrentVersion;

            // The version stored in the package is compared with the attribute's CurrentVersion,
            // which is 1.
            int metadataVersion = ComponentMetaData.Version;

            if (currentVersion == metadataVersion)
            {
                return;
            }

            // Packages saved before version 1 lack the pause property, so it is added with a
            // default of 0 before the stored version is raised.
            if (metadataVersion < 1)
            {
                MetadataHelpers.CreateCustomPropertyInCollection<int>(ComponentMetaData.CustomPropertyCollection,
                                    Constants.NumberOfSecondsToPauseBetweenRoundTrips, "The number of seconds to wait between returning to the twitter api to retrieve the next queryset.", 0, string.Empty, true);
            }

            // The metadata version is raised afterwards so that the upgrade does not run again on
            // the next load.
            ComponentMetaData.Version = currentVersion;
        }

        #endregion
    }
}
