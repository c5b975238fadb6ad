/*
 * Calls a LinkedIn API end point through a social OAuth connection and turns the JSON reply into
 * rows of a single output. SetupComponent creates the connection slot, the end point, parameter
 * and root token properties, and the output. InsertOutputColumnAt adds columns that each carry a
 * Token Path property. At run time AcquireConnections stores the connection. SetupForExecute
 * resolves variables, deserializes the parameters and builds a JsonUnpacker from the
 * column-to-path map. PrimeOutput fetches the JSON, unpacks it and copies each value into the
 * buffer column found for its name.
 */
namespace GarbeNix.TaskFactory.Components.Sources.LinkedIn
{
    using global::GarbeNix.TaskFactory.ConnectionManagers;
    using global::GarbeNix.TaskFactory.ConnectionManagers.SocialOAuth;
    using global::GarbeNix.TaskFactory.Components.Transforms.UnpackData;
    using global::GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;
    using System.Runtime.InteropServices;
    using Microsoft.SqlServer.Dts.Pipeline;
    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
    using Microsoft.SqlServer.Dts.Runtime.Wrapper;
    using global::GarbeNix.TaskFactory.Components;
    using Microsoft.SqlServer.Dts.Runtime;
    using System.Dynamic;
    /// <summary>
    /// A source adapter with no inputs; the attribute names its designer UI type, icon and display
    /// name as literal strings.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [global::Microsoft.SqlServer.Dts.Pipeline.DtsPipelineComponentAttribute(ComponentType = ComponentType.SourceAdapter,
                                                                            UITypeName = "GarbeNix.TaskFactory.Components.UI.Sources.LinkedIn.LinkedInSourceUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
                                                                            LocalizationType = typeof(LinkedInSource),
                                                                            IconResource = "GarbeNix.TaskFactory.Components.Resources.LinkedInSource.ico",
                                                                            DisplayName = "TF LinkedIn Source")]
    [System.Runtime.InteropServices.ComVisible(false)]
    public class LinkedInSource : ComponentBase
    {
        /// <summary>
        /// Variables in the End Point property are replaced in SetupForExecute before the value is
        /// stored here.
        /// </summary>
        private string _endPoint = string.Empty;
        private string _rootJsonPath = string.Empty;

        private ISocialConnection _connection = null;

        /// <summary>
        /// After SetupForExecute this is never null, because an empty parameter property gives an
        /// empty list.
        /// </summary>
        private IList<SocialEndpointParameterWithValue> _parameters = null;

        /// <summary>
        /// Values match the Root Token Type property, whose default is Object.
        /// </summary>
        public enum RootTokenTypeEnum
        {
            Object = 1, // Default value
            Array = 2
        }

        private RootTokenTypeEnum _rootTokenType = RootTokenTypeEnum.Object;

        /// <summary>
        /// Both dictionaries are keyed by output column name and hold only columns that have a
        /// Token Path value. _queries maps each name to its path after variable replacement, and
        /// _bufferIndexes maps it to the column's buffer index. A record key missing from
        /// _bufferIndexes fails in PrimeOutput.
        /// </summary>
        private Dictionary<string, string> _queries = null;
        private Dictionary<string, int> _bufferIndexes = null;

        /// <summary>
        /// Built in SetupForExecute from _queries and the root path, and used in PrimeOutput to
        /// turn the JSON string into records.
        /// </summary>
        private IUnpacker _unpacker = null;

        /// <summary>
        /// Finds the runtime connection named SOCIALOAUTHCONNECTION, the name SetupComponent gives
        /// it, and stores what its manager returns as an ISocialConnection. Three failures are
        /// handled: a missing entry, an unassigned manager, and a failing or wrongly typed
        /// acquisition. Each fires an error and throws an HRESULT exception. The last one fires
        /// -1073548540 with the message but throws -1071611876.
        /// </summary>
        public override void AcquireConnections(object transaction)
        {
            // Cleared first so that a failed call leaves null instead of an earlier connection.
            this._connection = null;

            IDTSRuntimeConnection100 runtimeConnection;
            IDTSConnectionManager100 wrapper;
            try
            {
                runtimeConnection = base.ComponentMetaData.RuntimeConnectionCollection["SOCIALOAUTHCONNECTION"];
            }
            catch (Exception exception)
            {
                bool cancel;
                base.ErrorSupport.FireErrorWithArgs(-1071611878, out cancel, new object[] { "SOCIALOAUTHCONNECTION" });
                throw new PipelineComponentHResultException(-1071611878);
            }

            wrapper = runtimeConnection.ConnectionManager;
            if (wrapper == null)
            {
                bool cancel; 
                base.ErrorSupport.FireErrorWithArgs(-1071611877, 
                                                     out cancel, 
                                                     new object[] { runtimeConnection.ConnectionManagerID });
                throw new PipelineComponentHResultException(-1071611877);
            }

            try
            {
                this._connection = (ISocialConnection)wrapper.AcquireConnection(null);
            }
            catch (Exception acquireConnectionException)
            {
                bool cancel;
                base.ErrorSupport.FireErrorWithArgs(-1073548540,
                                                    out cancel,
                                                    new object[] { acquireConnectionException.Message });
                throw new PipelineComponentHResultException(-1071611876);
            }
        }

        /// <summary>
        /// Changes an output column's data type. If the change raises a COMException, the error is
        /// fired, the values saved before the call are restored and the exception is rethrown, so a
        /// rejected change leaves the column as it was.
        /// </summary>
        public override void SetOutputColumnDataTypeProperties(int iOutputID, int iOutputColumnID, DataType eDataType, int iLength, int iPrecision, int iScale, int iCodePage)
        {
            IDTSOutput100 output = base.ComponentMetaData.OutputCollection.GetObjectByID(iOutputID);
            if (output == null)
            {
                throw new COMException("Unable to find Output.");
            }
            IDTSOutputColumn100 outputColumn = output.OutputColumnCollection.GetObjectByID(iOutputColumnID);
            if (outputColumn == null)
            {
                throw new COMException("Unable to find Output Column.");
            }

            var oldDataType = outputColumn.DataType;
            var oldLength = outputColumn.Length;
            var oldPrecision = outputColumn.Precision;
            var oldScale = outputColumn.Scale;
            var oldCodePage = outputColumn.CodePage;
            try
            {
                outputColumn.SetDataTypeProperties(eDataType, (int)iLength, (int)iPrecision, (int)iScale, (int)iCodePage);
                return;
            }
            catch (COMException exception)
            {
                bool cancel;
                base.ErrorSupport.FireError(exception.ErrorCode, out cancel);
                outputColumn.SetDataTypeProperties(oldDataType, oldLength, oldPrecision, oldScale, oldCodePage);
                throw;
            }
        }

        /// <summary>
        /// Rebuilds both maps from scratch on each call, using the first output's columns. Columns
        /// whose Token Path is empty are skipped, so they are never filled at run time.
        /// Dictionary.Add throws on a repeated key, so two columns with the same name stop setup
        /// here.
        /// </summary>
        private void BuildQueriesAndBufferIndexes()
        {
            _queries = new Dictionary<string, string>();
            _bufferIndexes = new Dictionary<string, int>();

            IDTSOutput100 output = base.ComponentMetaData.OutputCollection[0];
            foreach (IDTSOutputColumn100 outputColumn in output.OutputColumnCollection)
            {
                IDTSCustomProperty100 property = MetadataHelpers.GetCustomPropertyInCollection(outputColumn.CustomPropertyCollection, "Token Path");
                if (MetadataHelpers.DoesPropertyHaveValue(property))
                {
                    _queries.Add(outputColumn.Name, base.ReplaceVariableValue(property.Value.ToString(), false));
                    // The lineage ID links the column to its slot in the run-time buffer.
                    _bufferIndexes.Add(outputColumn.Name, base.BufferManager.FindColumnByLineageID(output.Buffer, outputColumn.LineageID));
                }
            }
        }

        /// <summary>
        /// Reads the settings once per execution; PrimeOutput relies on every field set here.
        /// </summary>
        protected override void SetupForExecute()
        {
            _endPoint = base.ReplaceVariableValue(MetadataHelpers.GetCustomPropertyValueInCollection<string>(base.ComponentMetaData.CustomPropertyCollection, "End Point", string.Empty), false);

            // The property is read as an int and cast, so a stored 2 becomes Array; a value
            // outside the enum still casts without error.
            _rootTokenType = (RootTokenTypeEnum)MetadataHelpers.GetCustomPropertyValueInCollection<int>(base.ComponentMetaData.CustomPropertyCollection, "Root Token Type", (int)RootTokenTypeEnum.Object);
            // Unlike the end point and parameter values, the root path is used without variable
            // replacement.
            _rootJsonPath = MetadataHelpers.GetCustomPropertyValueInCollection<string>(base.ComponentMetaData.CustomPropertyCollection, "Root Token Path", string.Empty);

            string parameterString = MetadataHelpers.GetCustomPropertyValueInCollection<string>(base.ComponentMetaData.CustomPropertyCollection, "End Point Parameters", string.Empty);
            
            if (String.IsNullOrEmpty(parameterString) == false)
            {

                _parameters = ListToXmlSerializer.DeserializeListObject<SocialEndpointParameterWithValue>(parameterString);

                // Only parameters with a non-empty value get variable replacement. The filter is
                // applied to each item as the loop reaches it, and changing Value does not alter
                // the list, so every matching item is visited.
                foreach (var parameter in _parameters.Where(x => x.Value != null && String.IsNullOrEmpty(x.Value.ToString()) == false))
                {
                    parameter.Value = base.ReplaceVariableValue(parameter.Value.ToString(), false);
                }

            }
            else
            {
                // An empty list keeps the LINQ filter in PrimeOutput from running on null.
                _parameters = new List<SocialEndpointParameterWithValue>();
            }

            
            // The maps must exist before the unpacker is created, since the unpacker receives
            // _queries.
            this.BuildQueriesAndBufferIndexes();

            _unpacker = new JsonUnpacker(_queries, _rootJsonPath);
        }

        /// <summary>
        /// Beyond the shape checks, only End Point is required; the parameter and root path
        /// properties are not checked here.
        /// </summary>
        public override DTSValidationStatus Validate()
        {
            Licensing.CheckLicense("IsLinkedInSourceEnabled");

            DTSValidationStatus status = base.Validate();
            if (status == DTSValidationStatus.VS_ISCORRUPT)
            {
                return status;
            }
            if (base.ComponentMetaData.InputCollection.Count != 0)
            {
                return DTSValidationStatus.VS_ISCORRUPT;
            }
            if (base.ComponentMetaData.OutputCollection.Count != 1)
            {
                return DTSValidationStatus.VS_ISCORRUPT;
            }
            if (base.ComponentMetaData.OutputCollection[0].OutputColumnCollection.Count == 0)
            {
                bool cancel = false;
                base.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { "No output columns have been defined." });
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }
            // UsesDispositions must stay on, as SetupComponent sets it; otherwise the metadata is
            // reported as corrupt.
            if (!base.ComponentMetaData.UsesDispositions)
            {
                bool cancel = false;
                base.ErrorSupport.FireError(-1073450961, out cancel);
                return DTSValidationStatus.VS_ISCORRUPT;
            }
            if (ComponentBase.GetCustomPropertyValueInCollection<string>(base.ComponentMetaData.CustomPropertyCollection, "End Point", string.Empty) == string.Empty)
            {
                bool cancel = false;
                base.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { "End Point property has not been defined." });
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }
            return status;

        }

        protected override string InitialName
        {
            get { return "TF LinkedIn Source"; }
        }

        protected override string InitialDescription
        {
            get { return "Used to retrieve data from LinkedIn API's"; }
        }

        /// <summary>
        /// Always appends to the first output, naming the column NewColumn with a 50-character
        /// Unicode string type, whatever output ID, position, name and description are passed.
        /// BuildQueriesAndBufferIndexes reads the empty Token Path property added here. Until that
        /// property is filled, the column is left out of the run-time maps.
        /// </summary>
        public override IDTSOutputColumn100 InsertOutputColumnAt(int outputId, int outputColumnIndex, string name, string description)
        {
            IDTSOutputColumn100 outputColumn = base.ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();

            outputColumn.Name = "NewColumn";
            outputColumn.SetDataTypeProperties(DataType.DT_WSTR, 50, 0, 0, 0);


            IDTSCustomProperty100 outputColumnTokenCustomProperty = outputColumn.CustomPropertyCollection.New();

            outputColumnTokenCustomProperty.Name = "Token Path";
            outputColumnTokenCustomProperty.Value = string.Empty;

            return outputColumn;
        }


        /// <summary>
        /// Runs when the component is first added; the connection name set here is the key
        /// AcquireConnections looks up. Selected End Point is kept for the UI only, and run time
        /// reads End Point.
        /// </summary>
        protected override void SetupComponent()
        {
            base.ComponentMetaData.UsesDispositions = true;
            base.ComponentMetaData.Description = "Retrieve data from LinkedIn API";
            base.ComponentMetaData.ContactInfo = "TF LinkedIn Source;Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.vendor.example;support@vendor.example";

            IDTSRuntimeConnection100 connection = base.ComponentMetaData.RuntimeConnectionCollection.New();
            connection.Name = "SOCIALOAUTHCONNECTION";
            connection.Description = "Task Factory Social OAuth Connection";

            MetadataHelpers.CreateCustomPropertyInCollection<string>(base.ComponentMetaData.CustomPropertyCollection, "End Point", "The end point used to retrieve data from the LinkedIn API", string.Empty, string.Empty, true);
            MetadataHelpers.CreateCustomPropertyInCollection<string>(base.ComponentMetaData.CustomPropertyCollection, "Selected End Point", "The end point selected in the UI. This is not used by the LinkedIn source to retrieve data.", string.Empty, string.Empty, true);
            MetadataHelpers.CreateCustomPropertyInCollection<string>(base.ComponentMetaData.CustomPropertyCollection, "End Point Parameters", "Parameters used to build the query string used to retrieve data from the LinkedIn API", string.Empty, string.Empty, true);
            MetadataHelpers.CreateCustomPropertyInCollection<string>(base.ComponentMetaData.CustomPropertyCollection, "Root Token Path", "The root json path used as a starting point when outputting data", string.Empty, string.Empty, true);
            MetadataHelpers.CreateCustomPropertyInCollection<RootTokenTypeEnum>(base.ComponentMetaData.CustomPropertyCollection, "Root Token Type", "The root json data type. Either it's a JSON object or array", RootTokenTypeEnum.Object, typeof(RootTokenTypeEnum).AssemblyQualifiedName, true);

            base.ComponentMetaData.OutputCollection.New();
            base.ComponentMetaData.OutputCollection[0].Name = "LinkedIn Source Output";
            base.ComponentMetaData.ValidateExternalMetadata = false;
        }

        /// <summary>
        /// Makes one call to the end point, unpacks the whole reply, then writes one buffer row per
        /// record and ends the rowset. Null arguments throw. An empty buffer array or a null first
        /// buffer returns without calling the service.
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

            string json = string.Empty;
            try
            {
                // Parameters with a null or empty value are left out of the request; this is the
                // same filter used for variable replacement in SetupForExecute.
                json = this._connection.GetStringFromEndPoint(_endPoint, _parameters.Where(x => x.Value != null && String.IsNullOrEmpty(x.Value.ToString()) == false).ToList());
            }
            catch(Exception exc)
            {
                bool cancel;
                // Two errors are fired: first the detail, with the connection's last URL and the
                // exception message, then a general failure naming this component. The HRESULT
                // thrown matches the second error.
                base.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { string.Format("An error occurred processing calling url {0}. Error was {1}", _connection.LastUrl, exc.Message) });
                
                base.ErrorSupport.FireErrorWithArgs(-1071607563, out cancel, new object[] {
                    base.ComponentMetaData.IdentificationString});
                
                throw new PipelineComponentHResultException(-1071607563);

                
            }

            // Each record is enumerated as key and value pairs, and each key is looked up in
            // _bufferIndexes when the rows are written.
            var records = _unpacker.UnpackData(json);

            var message = string.Format("Retrieved {0} rows from {1}.", records.Count, _connection.LastUrl);
            // Reports the record count and URL as an information event before any row is written.
            this.FireInformation(0, base.ComponentMetaData.Name, message);

            foreach (var row in records)
            {
                // The row is added before its values are set, so a record with no pairs still
                // yields a row whose columns are all left unset.
                buffer.AddRow();
                foreach (var column in row)
                {
                    try
                    {
                        // A key that is not in _bufferIndexes throws KeyNotFoundException, and
                        // setting the buffer may also throw when the value does not suit the
                        // column's type. Both land in the catch, which fires the details and stops
                        // the run.
                        buffer[_bufferIndexes[column.Key]] = column.Value;
                    }
                    catch(Exception exc)
                    {
                        bool cancel;
                        base.ErrorSupport.FireErrorWithArgs(-1073548540,
                                                            out cancel, 
                                                            new object[] { string.Format("An error occurred trying to set the value of the '{0}' column to '{1}'. Error was {2}", column.Key, column.Value.ToString(), exc.Message) }); 

                        base.ErrorSupport.FireErrorWithArgs(-1071607563, out cancel, new object[] {
                                                            base.ComponentMetaData.IdentificationString});
                        throw new PipelineComponentHResultException(-1071607563);
                    }
                }
            }
            // Reached only when every row was written; a thrown error skips this call.
            buffer.SetEndOfRowset();
        }

        /// <summary>
        /// A source has no inputs, so these input-side overrides are empty.
        /// </summary>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
        }


        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
        }

        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
        }

        protected override void FinalizeInput(int inputId)
        {
        }

        /// <summary>
        /// Leaves the metadata unchanged for every version.
        /// </summary>
        protected override void UpgradeComponent(int version)
        {
        }
    }
}
