/*
 * A data-flow source that calls a Twitter endpoint through a social OAuth connection manager and
 * turns the JSON replies into output rows. SetupComponent creates the connection slot, custom
 * properties and single output that Validate later checks. AcquireConnections stores the
 * connection. SetupForExecute reads the properties, resolves variable references and builds the
 * per-column token paths, the buffer positions and the JSON unpacker. PrimeOutput depends on all
 * of that state: it requests the endpoint and unpacks each reply into buffer rows. While the reply
 * carries a non-zero next_cursor, it adds that cursor as a parameter and pauses before the next
 * request.
 */
namespace GarbeNix.TaskFactory.Components.Sources.Twitter
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using System.Threading;
    using Microsoft.SqlServer.Dts.Pipeline;
    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
    using Microsoft.SqlServer.Dts.Runtime.Wrapper;
    using ConnectionManagers.SocialOAuth;
    using ZENMEFEN.TaskFactory.COM.MetadataParsing;
    using ZENMEFEN.TaskFactory.COMInterop.Utilities.OpenConnection;
    using ZENMEFEN.TaskFactory.DataExport.Json;
    using Newtonsoft.Json;
    using Newtonsoft.Json.Serialization;
    using Newtonsoft.Json.Linq;
    using System.IO;
    using Transforms.UnpackData.Unpackers;
    using ZENMEFEN.TaskFactory.COM;
    using ZENMEFEN.TaskFactory.COM.Interface;

    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    [DtsPipelineComponent(
        DisplayName = "TF Twitter Source",
        ComponentType = ComponentType.SourceAdapter,
        IconResource = @"GarbeNix.TaskFactory.Components.Resources.TwitterSource.ico",
        UITypeName = @"GarbeNix.TaskFactory.Components.UI.Sources.Twitter.TwitterSourceUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
        LocalizationType = typeof(TwitterSource),
        CurrentVersion = 1)]
    [System.Runtime.InteropServices.ComVisible(false)]
    public class TwitterSource : ComponentBase
    {
        /// <summary>
        /// Kinds of JSON root. The value is stored in the Root Token Type property, and
        /// SetupForExecute reads it with a default of 1, which is Object.
        /// </summary>
        public enum RootTokenTypeEnum
        {
            Object = 1,
            Array = 2
        }

        /// <summary>
        /// Set by AcquireConnections. PrimeOutput uses it for every request and for LastUrl in its
        /// messages.
        /// </summary>
        private ISocialConnection _connection;
        /// <summary>
        /// Endpoint parameters built by SetupForExecute. PrimeOutput adds or updates the cursor
        /// entry in this list, so later pages send it.
        /// </summary>
        private IList<SocialEndpointParameterWithValue> _parameters;
        private RootTokenTypeEnum _rootTokenType;
        /// <summary>
        /// Maps each output column name to its resolved token path, and is handed to the unpacker.
        /// </summary>
        private Dictionary<string, string> _queries;
        /// <summary>
        /// Maps each output column name to its buffer column index. PrimeOutput looks up every
        /// unpacked key here.
        /// </summary>
        private Dictionary<string, int> _bufferIndexes;
        private IJsonObjectUnpacker _unpacker;
        private string _endPoint = string.Empty;
        private string _rootTokenPath = string.Empty;
        /// <summary>
        /// Pause between paged requests, multiplied by 1000 for Thread.Sleep, so a value of 3 waits
        /// 3000 ms.
        /// </summary>
        private int _numberOfSecondsToWait;
        /// <summary>
        /// Query parameter name that sends the paging cursor back to the API.
        /// </summary>
        private const string CursorField = "cursor";
        /// <summary>
        /// Both the starting cursor and the value that ends paging. An array reply never sets the
        /// cursor, so it results in a single request.
        /// </summary>
        private const string EndOfCursor = "0";
        private const string ApiNextCursorToken = "next_cursor";
        /// <summary>
        /// Matched as a substring of the exception message to detect an HTTP 429 reply.
        /// </summary>
        private const string TooManyRequestsErrorCode = "(429)";

        /// <summary>
        /// HRESULT codes raised below through ErrorSupport and PipelineComponentHResultException.
        /// </summary>
        private const int ConnectionNotFoundErrorCode = -1071611878;
        private const int ConnectionManagerNotFoundErrorCode = -1071611877;
        private const int AcquireConnectionFailedErrorCode = -1071611876;
        private const int UnspecifiedErrorCode = -1073548540;
        private const int DispositionsNotUsedErrorCode = -1073450961;
        private const int PrimeOutputFailedErrorCode = -1071607563;

        public override void AcquireConnections(object transaction)
        {
            // Cleared first so that a failed acquisition below leaves no connection from an
            // earlier call.
            _connection = null;

            IDTSRuntimeConnection100 runtimeConnection;
            // If looking up this slot name fails, the failure is reported as a missing connection,
            // with the slot name as the argument.
            try
            {
                runtimeConnection = ComponentMetaData.RuntimeConnectionCollection["SOCIALOAUTHCONNECTION"];
            }
            catch (Exception)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(
                    ConnectionNotFoundErrorCode, out cancel, new object[]
                    {
                        "SOCIALOAUTHCONNECTION"
                    });
                throw new PipelineComponentHResultException(ConnectionNotFoundErrorCode);
            }

            var connMgr = runtimeConnection.ConnectionManager;

            // A null manager is reported along with the ConnectionManagerID that the slot refers
            // to.
            if (connMgr == null)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(ConnectionManagerNotFoundErrorCode, out cancel,
                    new object[]
                    {
                        runtimeConnection.ConnectionManagerID
                    });
                throw new PipelineComponentHResultException(ConnectionManagerNotFoundErrorCode);
            }

            // Two cases land in the catch: AcquireConnection itself failing, and a connection that
            // is not an ISocialConnection, because the cast throws. The exception message is fired
            // under the unspecified code, and the acquire-failed code is thrown.
            try
            {
                _connection =
                    (ISocialConnection) connMgr.AcquireConnection(null);
            }
            catch (Exception ex)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(UnspecifiedErrorCode, out cancel, new Object[]
                {
                    ex.Message
                });
                throw new PipelineComponentHResultException(AcquireConnectionFailedErrorCode);
            }
        }

        public override void SetOutputColumnDataTypeProperties(int iOutputID, int iOutputColumnID,
            DataType eDataType, int iLength,
            int iPrecision, int iScale, int iCodePage)
        {
            IDTSOutput100 output = ComponentMetaData.OutputCollection.GetObjectByID(iOutputID);
            if (output == null)
            {
                throw new System.Runtime.InteropServices.COMException("Unable to find Output.");
            }

            IDTSOutputColumn100 outputColumn = output.OutputColumnCollection.GetObjectByID(iOutputColumnID);
            if (outputColumn == null)
            {
                throw new System.Runtime.InteropServices.COMException("Unable to find Output Column.");
            }

            // Saved so the catch can put the column back as it was if the new type combination is
            // rejected.
            var oldDt = outputColumn.DataType;
            var oldLength = outputColumn.Length;
            var oldPrecision = outputColumn.Precision;
            var oldScale = outputColumn.Scale;
            var oldCodePage = outputColumn.CodePage;

            try
            {
                outputColumn.SetDataTypeProperties(eDataType, iLength, iPrecision, iScale, iCodePage);
            }
            catch (System.Runtime.InteropServices.COMException ex)
            {
                bool cancel;
                // The COM error code is surfaced before the column is restored and the exception
                // rethrown, so the caller still sees the failure.
                ErrorSupport.FireError(ex.ErrorCode, out cancel);
                outputColumn.SetDataTypeProperties(oldDt, oldLength, oldPrecision, oldScale, oldCodePage);
                throw;
            }
        }

        /// <summary>
        /// Fills _queries and _bufferIndexes from the first output's columns. A column whose Token
        /// Path has no value is skipped, so it never receives data.
        /// </summary>
        private void BuildQueriesAndBufferIndexes()
        {
            _queries = new Dictionary<string, string>();
            _bufferIndexes = new Dictionary<string, int>();

            var output = ComponentMetaData.OutputCollection[0];

            foreach (IDTSOutputColumn100 col in output.OutputColumnCollection)
            {
                var tokenPathProp =
                    MetadataHelpers.GetCustomPropertyInCollection(col.CustomPropertyCollection, "Token Path");

                if (!MetadataHelpers.DoesPropertyHaveValue(tokenPathProp))
                {
                    continue;
                }

                // Dictionary.Add throws on a repeated column name.
                _queries.Add(col.Name,
                    ReplaceVariableValue(tokenPathProp.Value.ToString(), false));

                // Converts the column's lineage ID to its index in the runtime output buffer;
                // PrimeOutput uses that index as buffer[index].
                _bufferIndexes.Add(col.Name, BufferManager.FindColumnByLineageID(output.Buffer, col.LineageID));
            }
        }

        /// <summary>
        /// Reads everything PrimeOutput needs. End Point and the parameter values go through
        /// ReplaceVariableValue, but the root token path is used exactly as stored.
        /// </summary>
        protected override void SetupForExecute()
        {
            _endPoint =
                ReplaceVariableValue(MetadataHelpers.GetCustomPropertyValueInCollection(
                    ComponentMetaData.CustomPropertyCollection, "End Point", string.Empty), false);

            _rootTokenPath = MetadataHelpers.GetCustomPropertyValueInCollection(
                ComponentMetaData.CustomPropertyCollection, "Root Token Path", string.Empty);

            // The stored int is cast straight to the enum, where 1 is Object and 2 is Array.
            _rootTokenType =
                (RootTokenTypeEnum) MetadataHelpers.GetCustomPropertyValueInCollection(
                    ComponentMetaData.CustomPropertyCollection, "Root Token Type", 1);

            _numberOfSecondsToWait = 
                MetadataHelpers.GetCustomPropertyValueInCollection(
                    ComponentMetaData.CustomPropertyCollection, "Number Of Seconds Between Round Trips", 0);

            // The parameters are stored as an XML-serialized list.
            var paramsInXml = MetadataHelpers.GetCustomPropertyValueInCollection(
                ComponentMetaData.CustomPropertyCollection,
                "End Point Parameters", string.Empty);

            if (!string.IsNullOrEmpty(paramsInXml))
            {
                _parameters =
                    ListToXmlSerializer.DeserializeListObject<SocialEndpointParameterWithValue>(
                        paramsInXml);

                // Only parameters with non-empty values are rewritten; PrimeOutput applies the
                // same filter when it sends them.
                foreach (var param in _parameters.Where(x => x.Value != null && !string.IsNullOrEmpty(x.Value.ToString())))
                {
                    param.Value = ReplaceVariableValue(param.Value.ToString(), false);
                }
            }
            else
            {
                // An empty list rather than null, because PrimeOutput filters, searches and
                // appends to it.
                _parameters = new List<SocialEndpointParameterWithValue>();
            }

            BuildQueriesAndBufferIndexes();

            // Created after BuildQueriesAndBufferIndexes because it takes the finished _queries
            // map.
            _unpacker = new JsonUnpacker(_queries, _rootTokenPath);
        }

        public override DTSValidationStatus Validate()
        {
            Licensing.CheckLicense("IsTwitterSourceEnabled");

            var res = base.Validate();

            // A corrupt result from the base check is returned at once. Otherwise res is kept and
            // returned at the end, unless a rule below fails.
            if (res == DTSValidationStatus.VS_ISCORRUPT)
            {
                return res;
            }

            // A source takes no inputs and must have exactly one output. Breaking either rule is a
            // structural problem, so the result is corrupt rather than broken.
            if (ComponentMetaData.InputCollection.Count > 0)
            {
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            if (ComponentMetaData.OutputCollection.Count != 1)
            {
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            var output = ComponentMetaData.OutputCollection[0];

            // Missing columns and a missing End Point can be fixed in the editor, so these return
            // broken.
            if (output.OutputColumnCollection.Count == 0)
            {
                bool cancel = false;
                ErrorSupport.FireErrorWithArgs(UnspecifiedErrorCode, out cancel,
                    new object[]
                    {
                        "No output columns have been defined."
                    });
                return DTSValidationStatus.VS_ISBROKEN;
            }

            // Matches the UsesDispositions = true set in SetupComponent.
            if (!ComponentMetaData.UsesDispositions)
            {
                bool cancel;
                ErrorSupport.FireError(DispositionsNotUsedErrorCode, out cancel);
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            if (ComponentBase.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "End Point",
                string.Empty) == string.Empty)
            {
                bool cancel = false;
                ErrorSupport.FireErrorWithArgs(UnspecifiedErrorCode, out cancel,
                    new object[]
                    {
                        "End Point property has not been defined."
                    });
                return DTSValidationStatus.VS_ISBROKEN;
            }

            // Reads the pause value only to see whether it fits an int. An OverflowException is
            // turned into a broken status here rather than surfacing at execution.
            try
            {
                MetadataHelpers.GetCustomPropertyValueInCollection(
                    ComponentMetaData.CustomPropertyCollection, "Number Of Seconds Between Round Trips", 0);
            }
            catch (OverflowException)
            {
                bool cancel = false;
                ErrorSupport.FireErrorWithArgs(UnspecifiedErrorCode, out cancel,
                    new object[]
                    {
                    "Number Of Seconds Between Round Trips will cause an int overflow. Set the value to a lower value."
                    });
                return DTSValidationStatus.VS_ISBROKEN;
            }

            return res;
        }

        protected override string InitialName
        {
            get { return "TF Twitter Source"; }
        }

        protected override string InitialDescription
        {
            get { return @"Used to retrieve data from Twitter API's"; }
        }

        public override IDTSOutputColumn100 InsertOutputColumnAt(int outputId, int outputColumnIndex, string name,
            string description)
        {
            // Always appends to the first output, with the name NewColumn and a Unicode string
            // type of length 50.
            IDTSOutputColumn100 newColumn = ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();
            //set default properties
            newColumn.Name = "NewColumn";
            newColumn.SetDataTypeProperties(DataType.DT_WSTR, 50, 0, 0, 0);

            // Every new column gets an empty Token Path property, so BuildQueriesAndBufferIndexes
            // skips the column until a path is filled in.
            var oColCustomProp = newColumn.CustomPropertyCollection.New();
            oColCustomProp.Name = "Token Path";
            oColCustomProp.Value = string.Empty;

            return newColumn;
        }

        protected override void SetupComponent()
        {
            // Validate returns corrupt if this flag is off.
            ComponentMetaData.UsesDispositions = true;

            //metadata
            ComponentMetaData.Description = "Retrieve data from Twitter API";
            ComponentMetaData.ContactInfo =
                "TF Twitter Source" +
                ";" + "GarbeNix, Inc" +
                "; " + "Task Factory (c) 2009 - 2016 GarbeNix, Inc" +
                "; " + "http://www.vendor.example" +
                ";" + "support@vendor.example";

            // This slot name must match the name looked up in AcquireConnections.
            var con = ComponentMetaData.RuntimeConnectionCollection.New();
            con.Name = "SOCIALOAUTHCONNECTION";
            con.Description = "Task Factory Social OAuth Connection";

            //add Custom Properties
            MetadataHelpers.CreateCustomPropertyInCollection
                (ComponentMetaData.CustomPropertyCollection,
                    "End Point",
                    "The end point used to retrieve data from the Twitter API",
                    string.Empty,
                    string.Empty,
                    true);

            MetadataHelpers.CreateCustomPropertyInCollection
                (ComponentMetaData.CustomPropertyCollection,
                    "Selected End Point",
                    "The end point selected in the UI. This is not used by the twitter source to retrieve data.",
                    string.Empty,
                    string.Empty,
                    true);

            MetadataHelpers.CreateCustomPropertyInCollection
                (ComponentMetaData.CustomPropertyCollection,
                    "End Point Parameters",
                    "Parameters used to build the query string used to retrieve data from the Twitter API",
                    string.Empty,
                    string.Empty,
                    true);

            MetadataHelpers.CreateCustomPropertyInCollection
                (ComponentMetaData.CustomPropertyCollection,
                    "Root Token Path",
                    "The root json path used as a starting point when outputting data",
                    string.Empty,
                    string.Empty,
                    true);

            MetadataHelpers.CreateCustomPropertyInCollection
                (ComponentMetaData.CustomPropertyCollection,
                    "Root Token Type",
                    "The root json data type. Either it's a JSON object or array",
                    RootTokenTypeEnum.Object,
                    typeof(RootTokenTypeEnum).AssemblyQualifiedName,
                    true);

            // UpgradeComponent creates this same property for older metadata, so the two
            // definitions must stay in step.
            MetadataHelpers.CreateCustomPropertyInCollection
                (ComponentMetaData.CustomPropertyCollection,
                    "Number Of Seconds Between Round Trips",
                    "The number of seconds to wait between returning to the twitter api to retrieve the next queryset.",
                    0,
                    string.Empty,
                    true);

            // The single output that Validate requires and that BuildQueriesAndBufferIndexes reads
            // at index 0.
            ComponentMetaData.OutputCollection.New();
            ComponentMetaData.OutputCollection[0].Name = "Twitter Source Output";

            // Output columns are not compared with external metadata during validation.
            ComponentMetaData.ValidateExternalMetadata = false;
        }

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

            // With no buffer there is nowhere to write, so the method returns before any request
            // and without calling SetEndOfRowset.
            if (buffers.Length < 1)
            {
                return;
            }

            var buffer = buffers[0];

            if (buffer == null)
            {
                return;
            }

            string responseString = string.Empty;
            // Because the cursor starts at the end value, the loop runs once unless an object
            // reply supplies a different next_cursor.
            var cursor = EndOfCursor;

            do
            {
                try
                {
                    // Only parameters that have a value are sent, so blank optional parameters are
                    // left out of the request.
                    responseString =
                        _connection.GetStringFromEndPoint(_endPoint,
                            _parameters.Where(x => x.Value != null && !string.IsNullOrEmpty(x.Value.ToString())).ToList());
                }
                catch (System.Exception ex)
                {
                    // A rate-limit reply ends paging with a warning. The break still reaches
                    // SetEndOfRowset, so rows already added from earlier pages are kept.
                    if (ex.Message.Contains(TooManyRequestsErrorCode))
                    {
                        ComponentMetaData.FireWarning(0, ComponentMetaData.Name,
                            "Twitter returned an error of 'Too Many Requests' which means the rate limit for the API used was reached. The Number Of Seconds Between Round Trips should be increased to prevent this from occurring.", string.Empty, 0);
                        
                        break;
                    }

                    // Any other failure fires a detailed error naming the requested URL, then the
                    // component failure, and stops execution.
                    bool cancel;
                    ErrorSupport.FireErrorWithArgs(UnspecifiedErrorCode, out cancel, new Object[]
                    {
                        string.Format("An error occurred processing calling url {0}. Error was {1}", _connection.LastUrl,ex.Message)
                    });
                    ErrorSupport.FireErrorWithArgs(PrimeOutputFailedErrorCode, out cancel, new object[]
                    {
                        ComponentMetaData.IdentificationString
                    });
                    throw new PipelineComponentHResultException(PrimeOutputFailedErrorCode);
                }

                // Parses the reply into a token; the branch below treats anything that is not a
                // JObject as a JArray.
                object result = GetResultsObject(responseString);

                IList<Dictionary<string, object>> rows = null;

                if (result is JObject)
                {
                    JObject jsonObject = result as JObject;

                    // For example, a reply with next_cursor 1234 sets cursor to "1234". A later
                    // reply with next_cursor 0 sets it back to "0" and ends the loop.
                    var nextCursorToken = jsonObject.SelectToken(ApiNextCursorToken);

                    if(nextCursorToken != null)
                    {
                        cursor = nextCursorToken.ToString();
                    }

                    rows = _unpacker.UnpackData(jsonObject);
                }
                else
                {
                    var jsonArray = result as JArray;

                    rows = _unpacker.UnpackData(jsonArray);
                }

                // LastUrl is read after the request, so it names the page just fetched.
                FireInformation(0, ComponentMetaData.Name,
                    string.Format("Retrieved {0} rows from {1}.", rows.Count, _connection.LastUrl));

                // Each unpacked row becomes one new buffer row; its keys are column names, which
                // are looked up in _bufferIndexes.
                foreach (Dictionary<string, object> row in rows)
                {
                    buffer.AddRow();
                    foreach (var prop in row)
                    {
                        try
                        {
                            // A key with no mapped column, which throws KeyNotFoundException, or a
                            // value the column type rejects ends up in the catch and fails the
                            // component.
                            buffer[_bufferIndexes[prop.Key]] = prop.Value;
                        }
                        catch (System.Exception ex)
                        {
                            bool cancel;
                            ErrorSupport.FireErrorWithArgs(UnspecifiedErrorCode, out cancel, new Object[]
                            {
                                string.Format("An error occurred trying to set the value of the '{0}' column to '{1}'. Error was {2}", prop.Key, prop.Value.ToString(), ex.Message)
                            });
                            ErrorSupport.FireErrorWithArgs(PrimeOutputFailedErrorCode, out cancel, new object[]
                            {
                                ComponentMetaData.IdentificationString
                            });
                            throw new PipelineComponentHResultException(PrimeOutputFailedErrorCode);
                        }
                    }
                }

                // For example, cursor "1234" adds cursor=1234 to the parameters on the first page
                // and overwrites it on later pages. The method then sleeps; with a pause of 5 that
                // is 5000 ms.
                if(cursor != EndOfCursor)
                {
                    if (_parameters.All(x => x.Name != CursorField))
                    {
                        _parameters.Add(new SocialEndpointParameterWithValue(CursorField, cursor));
                    }
                    else
                    {
                        _parameters.First(x => x.Name == CursorField).Value = cursor;
                    }

                    FireInformation(0,ComponentMetaData.Name, string.Format("Waiting {0} seconds before next round trip.", _numberOfSecondsToWait));
                        Thread.Sleep(_numberOfSecondsToWait * 1000);
                }

            } while (cursor != EndOfCursor);

            // Reached after the last page or after a rate-limit break; it tells the pipeline that
            // no more rows follow.
            buffer.SetEndOfRowset();
        }

        private object GetResultsObject(string results)
        {
            // Deserializing without a target type yields a JObject for a JSON object and a JArray
            // for a JSON array.
            using (var tr = new StringReader(results))
            {
                using (var reader = new JsonTextReader(tr))
                {
                    JsonSerializer serializer =
                        new JsonSerializer();
                    object obj = serializer.Deserialize(reader);
                    return obj;
                }
            }
        }

        #region Unused Methods

        /// <summary>
        /// The source has no inputs, and Validate rejects any, so these input-side overrides have
        /// no work to do.
        /// </summary>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn,
           DTSUsageType usageType)
        {
        }

        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn,
            DTSUsageType usageType)
        {
        }

        protected override void ProcessBuffer(int inputId,
            PipelineBuffer buffer)
        {
        }

        protected override void FinalizeInput(int inputId)
        {
        }

        #endregion

        protected override void UpgradeComponent(int version)
        {
            // CurrentVersion is read from this class's DtsPipelineComponent attribute, which is 1
            // here.
            var curVersion =
                ((DtsPipelineComponentAttribute)
                    Attribute.GetCustomAttribute(GetType(),
                        typeof (DtsPipelineComponentAttribute), false)).
                    CurrentVersion;
            
            var metadataVersion = ComponentMetaData.Version;
            
            // Metadata that is already at the current version needs no change.
            if (curVersion == metadataVersion)
            {
                return;
            }

            // Metadata saved before version 1 lacks the pause property that SetupForExecute and
            // Validate read. It is added here with the same definition as in SetupComponent.
            if (metadataVersion < 1)
            {
                MetadataHelpers.CreateCustomPropertyInCollection
                (ComponentMetaData.CustomPropertyCollection,
                    "Number Of Seconds Between Round Trips",
                    "The number of seconds to wait between returning to the twitter api to retrieve the next queryset.",
                    0,
                    string.Empty,
                    true);
            }

            // Stamping the current version makes this upgrade run only once for a given package.
            ComponentMetaData.Version = curVersion;
        }
    }
}
