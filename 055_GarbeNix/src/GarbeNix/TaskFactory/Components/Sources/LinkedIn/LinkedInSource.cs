/*
 * Implements an SSIS source adapter that calls an endpoint through a social OAuth connection and
 * writes the returned JSON as rows to its single output. SetupComponent creates the connection
 * slot, the custom properties and the output, and InsertOutputColumnAt adds columns that each
 * carry a "Token Path" property. AcquireConnections obtains the ISocialConnection. SetupForExecute
 * resolves variables in the endpoint, parameters and token paths, maps each column to its buffer
 * index and builds a JsonUnpacker. PrimeOutput depends on the fields those two methods set, makes
 * one call to the endpoint, unpacks the response into per-row dictionaries keyed by column name
 * and copies them into the buffer.
 */
#region WINDOWS USING DECLARATIONS
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.ConnectionManagers.SocialOAuth;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Unpackers;
using System.Runtime.InteropServices;
#endregion

namespace GarbeNix.TaskFactory.Components.Sources.LinkedIn
{
    [EditorBrowsable(EditorBrowsableState.Never)]
    [DtsPipelineComponent(DisplayName = "TF LinkedIn Source",
        IconResource = "GarbeNix.TaskFactory.Components.Resources.LinkedInSource.ico",
        UITypeName = "GarbeNix.TaskFactory.Components.UI.Sources.LinkedIn.LinkedInSourceUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
        LocalizationType = typeof(LinkedInSource), ComponentType = ComponentType.SourceAdapter)]
    [ComVisible(false)]
    public class LinkedInSource : ComponentBase
    {
        #region Variables
        /// <summary>
        /// Stays null until AcquireConnections succeeds, and PrimeOutput calls it without a null
        /// check.
        /// </summary>
        private ISocialConnection _connection = null;
        /// <summary>
        /// Endpoint query parameters deserialized from the "End Point Parameters" XML. Values that
        /// are not empty have variables replaced, and the list is empty rather than null when the
        /// property is blank.
        /// </summary>
        private IList<SocialEndpointParameterWithValue> _parameters;
        private RootTokenTypeEnum _rootTokenType;
        /// <summary>
        /// Maps output column name to its resolved token path and is handed to the JsonUnpacker.
        /// Only columns whose Token Path has a value are included.
        /// </summary>
        private Dictionary<string, string> _outputColumns;
        /// <summary>
        /// Maps the same column names to buffer column indexes. PrimeOutput uses this map to route
        /// each unpacked value to its buffer column.
        /// </summary>
        private Dictionary<string, int> _outputColumninfo;
        private IUnpacker _unpacker;
        private string _endpoint = string.Empty;
        private string _rootTokenPath = string.Empty;
        #endregion

        #region Public Methods

        public LinkedInSource()
        {
        }

        /// <summary>
        /// Stored in the "Root Token Type" property as its int value, with Object as the default.
        /// </summary>
        public enum RootTokenTypeEnum
        {
            Object = 1,
            Array = 2
        }

        public override void AcquireConnections(Object transaction)
        {
            // Cleared first so that a failed acquire leaves null rather than a connection from an
            // earlier call.
            _connection = null;

            IDTSRuntimeConnection100 runtimeConnection;
            
            try
            {
                // The indexer throws when no runtime connection has this name. The catch turns
                // that into an error event plus an HRESULT exception, and the name must match the
                // one SetupComponent creates.
                runtimeConnection = ComponentMetaData.RuntimeConnectionCollection["SOCIALOAUTHCONNECTION"];
            }
            catch (Exception)
            {
                bool cancel = true;
                ErrorSupport.FireErrorWithArgs(-1071611878, out cancel, "SOCIALOAUTHCONNECTION");
                throw new PipelineComponentHResultException(-1071611878);
            }

            IDTSConnectionManager100 connectionManager = runtimeConnection.ConnectionManager;

            // The runtime connection slot exists but no connection manager has been assigned to
            // it.
            if (connectionManager == null)
            {
                bool cancel = true;
                ErrorSupport.FireErrorWithArgs(
                  -1071611877, out cancel,
                  runtimeConnection.ConnectionManagerID);
                throw new PipelineComponentHResultException(-1071611877);
            }

            try
            {
                // A connection manager returning some other type fails this cast, and the catch
                // below handles that the same way as a failed acquire.
                _connection = (ISocialConnection)connectionManager.AcquireConnection(null);
            }
            catch (Exception ex)
            {
                bool cancel = true;
                ErrorSupport.FireErrorWithArgs(
                  -1073548540, out cancel,
                  ex.Message);

                throw new PipelineComponentHResultException(-1071611876);
            }
        }

        /// <summary>
        /// Saves the column's current type, length, precision, scale and code page so that a
        /// rejected change can be rolled back before the exception is rethrown.
        /// </summary>
        public override void SetOutputColumnDataTypeProperties(int iOutputID, int iOutputColumnID, DataType eDataType,
            int iLength, int iPrecision, int iScale, int iCodePage)
        {
            IDTSOutput100 output = ComponentMetaData.OutputCollection.GetObjectByID(iOutputID);
            if (output == null)
            {
                throw new COMException("Unable to find Output.");
            }
            IDTSOutputColumn100 column = output.OutputColumnCollection.GetObjectByID(iOutputColumnID);
            if (column == null)
                throw new COMException("Unable to find Output Column.");

            var oldType = column.DataType;
            var oldLength = column.Length;
            var oldPrecision = column.Precision;
            var oldScale = column.Scale;
            var oldCodePage = column.CodePage;

            try
            {
                column.SetDataTypeProperties(eDataType, iLength, iPrecision, iScale, iCodePage);
            }
            catch (COMException ex)
            {
                bool cancel = false;
                ErrorSupport.FireError(ex.ErrorCode, out cancel);
                // Restore the column to it's original state and rethrow the exception
                column.SetDataTypeProperties(oldType, oldLength, oldPrecision, oldScale, oldCodePage);
                // A bare throw keeps the original COMException and its error code for the caller.
                throw;
            }
        }

        #endregion

        #region Protected Methods

        /// <summary>
        /// Must run at execution time, because FindColumnByLineageID needs the output's buffer to
        /// turn a column's lineage ID into its buffer index. Columns with an empty Token Path are
        /// left out of both maps, so PrimeOutput never writes to them.
        /// </summary>
        private void ResolveVariablesAndBuildOutputList()
        {
            _outputColumns = new Dictionary<string, string>();
            _outputColumninfo = new Dictionary<string, int>();
            IDTSOutput100 output = ComponentMetaData.OutputCollection[0];

            foreach (IDTSOutputColumn100 outputColumn in output.OutputColumnCollection)
            {
                IDTSCustomProperty100 tokenPathProperty = MetadataHelpers.GetCustomPropertyInCollection(outputColumn.CustomPropertyCollection, "Token Path");

                if (MetadataHelpers.DoesPropertyHaveValue(tokenPathProperty))
                {
                    _outputColumns.Add(outputColumn.Name, ReplaceVariableValue(tokenPathProperty.Value.ToString(), false));
                    _outputColumninfo.Add(outputColumn.Name,
                          BufferManager.FindColumnByLineageID(output.Buffer, outputColumn.LineageID));
                }
            }
        }

        protected override void SetupForExecute()
        {
            // Variables in the endpoint are replaced here, once per execution. The root token type
            // is read as an int and cast to the enum.
            _endpoint = ReplaceVariableValue(MetadataHelpers.GetCustomPropertyValueInCollection<string>(this.ComponentMetaData.CustomPropertyCollection, "End Point", string.Empty), false);
            _rootTokenType = (RootTokenTypeEnum) MetadataHelpers.GetCustomPropertyValueInCollection<int>(this.ComponentMetaData.CustomPropertyCollection, "Root Token Type", (int)RootTokenTypeEnum.Object);
            // Unlike the endpoint and the column token paths, the root token path is used as
            // stored, without variable replacement.
            _rootTokenPath = MetadataHelpers.GetCustomPropertyValueInCollection<string>(this.ComponentMetaData.CustomPropertyCollection, "Root Token Path", string.Empty);

            string _parameterXml = MetadataHelpers.GetCustomPropertyValueInCollection<string>(this.ComponentMetaData.CustomPropertyCollection, "End Point Parameters", string.Empty);

            if (!string.IsNullOrEmpty(_parameterXml))
            {
                _parameters = ListToXmlSerializer.DeserializeListObject<SocialEndpointParameterWithValue>(_parameterXml);

                // Only parameters with non-empty values are substituted. Null or empty ones keep
                // their value here and are filtered out again in PrimeOutput.
                foreach (SocialEndpointParameterWithValue parameter in _parameters.Where(x => x.Value != null && !string.IsNullOrEmpty(x.Value.ToString())))
                {
                    parameter.Value = ReplaceVariableValue(parameter.Value.ToString(), false);
                }
            }
            else
            {
                _parameters = new List<SocialEndpointParameterWithValue>();
            }

            // The output maps must exist before the unpacker is built, because the unpacker
            // receives _outputColumns.
            ResolveVariablesAndBuildOutputList();
            _unpacker = new JsonUnpacker(_outputColumns, _rootTokenPath);
        }
#endregion

        /// <summary>
        /// Runs its checks in order and stops at the first failure. Structural problems, such as an
        /// attached input, a second output or dispositions turned off, return VS_ISCORRUPT. A
        /// missing column or an empty End Point returns VS_NEEDSNEWMETADATA, which the user can fix
        /// in the editor.
        /// </summary>
        public override DTSValidationStatus Validate()
        {
            // The license check runs before any metadata check.
            Licensing.CheckLicense("IsLinkedInSourceEnabled");
            
            DTSValidationStatus status = base.Validate();
            if (status == DTSValidationStatus.VS_ISCORRUPT)
            {
                return status;
            }
            if (ComponentMetaData.InputCollection.Count != 0)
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
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "No output columns have been defined.");
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }
            if (!ComponentMetaData.UsesDispositions)
            {
                bool cancel;
                ErrorSupport.FireError(-1073450961, out cancel);
                return DTSValidationStatus.VS_ISCORRUPT;
            }
            // An unset End Point reads as the empty-string default, so this check catches both a
            // missing value and a blank one.
            if (GetCustomPropertyValueInCollection<string>(ComponentMetaData.CustomPropertyCollection, "End Point", string.Empty) == string.Empty)
            {
                bool cancel = false;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "End Point property has not been defined.");
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }
            return status;
        }


        #region Metadata and Initializing

        protected override string InitialName
        {
            get { return "TF LinkedIn Source"; }
        }

        protected override string InitialDescription
        {
            get { return "Used to retrieve data from LinkedIn API's"; }
        }

        /// <summary>
        /// Appends a new column to the first output with a default DT_WSTR(50) type and an empty
        /// Token Path property. Until that path is filled in, ResolveVariablesAndBuildOutputList
        /// skips the column.
        /// </summary>
        public override IDTSOutputColumn100 InsertOutputColumnAt(int outputId, int outputColumnIndex, string name, string description)
        {
            IDTSOutputColumn100 column = ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();
            column.Name = "NewColumn";

            //Initialize default data type and properties for columns. User can change these.
            column.SetDataTypeProperties(DataType.DT_WSTR, 50, 0, 0, 0);

            //Add our custom properties.
            IDTSCustomProperty100 tokenPathProperty = column.CustomPropertyCollection.New();
            tokenPathProperty.Name = "Token Path";
            tokenPathProperty.Value = string.Empty;

            return column;
        }

        /// <summary>
        /// Builds the initial metadata when the component is created: the runtime connection slot
        /// AcquireConnections looks up by name, five string or enum custom properties, and the
        /// single output that Validate requires.
        /// </summary>
        protected override void SetupComponent()
        {
            ComponentMetaData.UsesDispositions = true;
            ComponentMetaData.Description = "Retrieve data from LinkedIn API";
            ComponentMetaData.ContactInfo = "TF LinkedIn Source;GarbeNix, Inc; Task Factory (c) 2009 - 2017 GarbeNix, Inc; http://www.garbenix.example;support@garbenix.example";
            IDTSRuntimeConnection100 runtimeConnection = ComponentMetaData.RuntimeConnectionCollection.New();
            runtimeConnection.Name = "SOCIALOAUTHCONNECTION";
            runtimeConnection.Description = "Task Factory Social OAuth Connection";

            MetadataHelpers.CreateCustomPropertyInCollection<string>(ComponentMetaData.CustomPropertyCollection, "End Point", "The end point used to retrieve data from the LinkedIn API", string.Empty, string.Empty, true);
            MetadataHelpers.CreateCustomPropertyInCollection<string>(ComponentMetaData.CustomPropertyCollection, "Selected End Point", "The end point selected in the UI. This is not used by the LinkedIn source to retrieve data.", string.Empty, string.Empty, true);
            MetadataHelpers.CreateCustomPropertyInCollection<string>(ComponentMetaData.CustomPropertyCollection, "End Point Parameters", "Parameters used to build the query string used to retrieve data from the LinkedIn API", string.Empty, string.Empty, true);
            MetadataHelpers.CreateCustomPropertyInCollection<string>(ComponentMetaData.CustomPropertyCollection, "Root Token Path", "The root json path used as a starting point when outputting data", string.Empty, string.Empty, true);
            MetadataHelpers.CreateCustomPropertyInCollection<RootTokenTypeEnum>(ComponentMetaData.CustomPropertyCollection, "Root Token Type", "The root json data type. Either it's a JSON object or array", RootTokenTypeEnum.Object, typeof(RootTokenTypeEnum).AssemblyQualifiedName, true);

            ComponentMetaData.OutputCollection.New();
            ComponentMetaData.OutputCollection[0].Name = "LinkedIn Source Output";
            // External metadata validation is off because the output columns are defined by hand
            // rather than read from an external source.
            ComponentMetaData.ValidateExternalMetadata = false;
        }

        #endregion

        /// <summary>
        /// Runs once per execution. For example, if the unpacker returns two rows, each {"Name":
        /// "x"}, two rows are added and the value goes to buffer index _outputColumninfo["Name"].
        /// If it returns no rows, no rows are added, but the rowset is still ended.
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

            // With no buffer for the output, nothing is fetched and the method returns without
            // ending a rowset.
            if (buffers.Length < 1)
            {
                return;
            }

            PipelineBuffer buffer = buffers[0];

            if (buffer == null)
            {
                return;
            }

            string result = string.Empty;

            try
            {
                // Applies the same filter as SetupForExecute, so parameters with null or empty
                // values are left out of the request.
                result = _connection.GetStringFromEndPoint(_endpoint, _parameters.Where(x => x.Value != null && !string.IsNullOrEmpty(x.Value.ToString())).ToList());
            }
            catch (Exception ex)
            {
                bool cancel;

                // Two error events are raised, one with the URL that was called and the exception
                // message, then a generic one identifying this component. The throw then fails the
                // data flow.
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, string.Format("An error occurred processing calling url {0}. Error was {1}", _connection.LastUrl, ex.Message));
                ErrorSupport.FireErrorWithArgs(-1071607563, out cancel, ComponentMetaData.IdentificationString);
                throw new PipelineComponentHResultException(-1071607563);
            }

            List<Dictionary<string, object>> rows = _unpacker.UnpackData(result);
            
            FireInformation(0, ComponentMetaData.Name, string.Format("Retrieved {0} rows from {1}.", rows.Count, _connection.LastUrl));

            foreach (Dictionary<string, object> row in rows)
            {
                buffer.AddRow();
                // Every key in a row must be present in _outputColumninfo. Otherwise the lookup
                // throws and the catch below fails the execution, as it does for a value the
                // buffer column rejects.
                foreach (KeyValuePair<string, object> column in row)
                {
                    try
                    {
                        buffer[_outputColumninfo[column.Key]] = column.Value;
                    }
                    catch (Exception ex)
                    {
                        bool cancel;
                        ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, string.Format("An error occurred trying to set the value of the '{0}' column to '{1}'. Error was {2}", column.Key, column.Value.ToString(), ex.Message));
                        ErrorSupport.FireErrorWithArgs(-1071607563, out cancel, ComponentMetaData.IdentificationString);
                        throw new PipelineComponentHResultException(-1071607563);
                    }
                }
            }

            // Marks the end of the output so downstream components stop waiting for rows. It is
            // reached after the loop, even when no rows were added.
            buffer.SetEndOfRowset();
        }

#region Not Implemented

        /// <summary>
        /// The source has no input, so these input-related hooks do nothing, and UpgradeComponent
        /// makes no change for any version.
        /// </summary>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType) { }
        
        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType) { }

        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer) { }

        protected override void FinalizeInput(int inputId) { }

        protected override void UpgradeComponent(int version) { }

#endregion

    }

    
}
