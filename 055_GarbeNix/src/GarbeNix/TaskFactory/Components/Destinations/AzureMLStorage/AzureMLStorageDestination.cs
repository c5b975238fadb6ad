/*
 * Provides an SSIS pipeline destination that writes incoming rows as CSV and uploads them in
 * chunks to a blob in an Azure Storage container. At design time SetupComponent declares the
 * storage connection slot, the custom properties, one input and an error output.
 * ReinitializeMetaData can rebuild the external metadata columns from function-import parameters
 * that EdmxMetadataLoader reads, then restores saved column mappings or creates them by name. At
 * run time AcquireConnections stores the storage connection, and SetupForExecute builds the column
 * list, CSV writer and uploader from it. ProcessBuffer then uploads each buffer as one chunk, and
 * FinalizeInput closes the upload.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Linq;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;
using InputCaching;
using GarbeNix.TaskFactory.Components.Destinations.AzureMLStorage.Writers;
using GarbeNix.TaskFactory.ConnectionManagers.AzureStorage;

namespace GarbeNix.TaskFactory.Components.Destinations.AzureMLStorage
{
    /// <summary>
    /// Registers the class as a destination adapter whose editor UI lives in a separate assembly;
    /// CurrentVersion pairs with UpgradeComponent below.
    /// </summary>
    [DtsPipelineComponent(
        UITypeName =
            "GarbeNix.TaskFactory.Components.UI.Destinations.AzureML.AzureMLDestinationUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
        CurrentVersion = 1,
        ComponentType = ComponentType.DestinationAdapter,
        DisplayName = "TF Azure ML Storage Destination", 
        LocalizationType = typeof (AzureMLStorageDestination),
        IconResource = "GarbeNix.TaskFactory.Components.Resources.AzureMLDestination.ico")]
    [ComVisible(false)]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class AzureMLStorageDestination : ComponentBase
    {

        #region members

        /// <summary>
        /// Columns of every input rowset, each with SortKeyPosition taken from its "Column
        /// Position" property; filled in SetupForExecute and handed to the CSV writer.
        /// </summary>
        private List<ColumnInfo> _columns;
   
        /// <summary>
        /// Set only by AcquireConnections, which clears it first, and read by SetupForExecute when
        /// it builds the uploader.
        /// </summary>
        private GarbeNix.TaskFactory.ConnectionManagers.AzureStorage.IAzureStorageConnection _azureStorageConnection;
        /// <summary>
        /// Created in SetupForExecute and used by ProcessBuffer to turn each pipeline buffer into
        /// one byte array.
        /// </summary>
        private BufferToCsvWriter _bufferWriter;
        /// <summary>
        /// Receives the chunks from ProcessBuffer and is closed in FinalizeInput, so it lives for
        /// one execution.
        /// </summary>
        private AzureStorageUploader _azureStorageUploader;

        #endregion


        /// <summary>
        /// Read from the custom property on each access; an unset property yields an empty string.
        /// </summary>
        public string BlobFileName
        {
            get
            {
                return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Blob File Name", string.Empty);
            }
        }

        /// <summary>
        /// An empty value makes ReinitializeMetaData skip the rebuild; a value starting with "http"
        /// is fetched over the web, and any other value is opened as a file path.
        /// </summary>
        public string MetadataUrl
        {
            get
            {
                return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Metadata Url", string.Empty);
            }
        }

        /// <summary>
        /// Defaults to true, so the CSV gets a header row unless the property is turned off.
        /// </summary>
        private bool IncludeHeader
        {
            get{ return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Include Header", true); }
        }

        private string ContainerName
        {
            get { return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Container Name", string.Empty); }
        }

        /// <summary>
        /// GetColumns runs first because the writer needs the column list; the uploader uses
        /// whatever connection AcquireConnections left in the field.
        /// </summary>
        protected override void SetupForExecute()
        {    
            _columns = GetColumns();
            _bufferWriter = new BufferToCsvWriter(_columns, IncludeHeader);
            this._azureStorageUploader = new AzureStorageUploader(this._azureStorageConnection, this.ContainerName, this.BlobFileName);
        }

        /// <summary>
        /// Each of the three failure paths fires an error and throws, so execution stops rather
        /// than carrying on with a null connection.
        /// </summary>
        public override void AcquireConnections(object transaction)
        {
            IDTSRuntimeConnection100 runtimeConnection;
            Microsoft.SqlServer.Dts.Runtime.Wrapper.IDTSConnectionManager100 connectionManager;
            // Cleared first, so a failed call cannot leave behind a connection from an earlier
            // call.
            this._azureStorageConnection = null;

           try
            {               
                // The name must match the runtime connection created in SetupComponent; a missing
                // entry throws, and the catch turns that into a component error.
                runtimeConnection = ComponentMetaData.RuntimeConnectionCollection["AZURESTORAGECONNECTION"];

            }
            catch (Exception)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1071611878, out cancel, "AZURESTORAGECONNECTION");
                throw new PipelineComponentHResultException(-1071611878);
            }

            connectionManager = runtimeConnection.ConnectionManager;

            // The slot exists but has no connection manager assigned to it.
            if (connectionManager == null)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1071611877, out cancel, runtimeConnection.ConnectionManagerID);
                throw new PipelineComponentHResultException(-1071611877);
            }

          

            try
            {
                // If the manager returns an object that is not an IAzureStorageConnection, the
                // cast throws, and the catch reports the exception message.
                this._azureStorageConnection = (IAzureStorageConnection)connectionManager.AcquireConnection(null);
            }
            catch (Exception ex)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, ex.Message);
                throw new PipelineComponentHResultException(-1071611876);
            }
        }


        /// <summary>
        /// Linear search of the first input's external columns using an invariant, case-insensitive
        /// compare, so "age" finds "Age"; returns the first match or null.
        /// </summary>
        private IDTSExternalMetadataColumn100 GetExternalMetadataColumnByName(string name)
        {
            foreach (IDTSExternalMetadataColumn100 item in ComponentMetaData.InputCollection[0].ExternalMetadataColumnCollection)
            {
                    if (string.Compare(name, item.Name, StringComparison.InvariantCultureIgnoreCase) == 0)
                    {
                        return item;
                    }
            }

            return null;
        }

        /// <summary>
        /// Rebuilds the external columns from the metadata document, then re-links the input
        /// columns to them; without a metadata URL only the base behavior runs.
        /// </summary>
        public override void ReinitializeMetaData()
        {
            if (string.IsNullOrEmpty(this.MetadataUrl))
            {
                base.ReinitializeMetaData();
                return;
            }

            // The mappings are captured as lineage ID to column name before RemoveAll, because
            // clearing the collection discards the IDs the input columns point at.
            var columnMappings = GetInputColumnMappings();

            var properties = EdmxMetadataLoader.ReadFunctionImportParameters(this.MetadataUrl);

            var input = ComponentMetaData.InputCollection[0];

            // After this clear, the name lookup below can only find columns added in this loop, so
            // a parameter name that appears twice updates a single column instead of creating two.
            input.ExternalMetadataColumnCollection.RemoveAll();

            foreach (var item in properties)
            {
                // First throws if a Parameter element lacks a Name or Type attribute.
                var nameAttribute = item.Attributes().First(x => x.Name.LocalName == "Name").Value;

                var typeAttribute = item.Attributes().First(x => x.Name.LocalName == "Type").Value;
                int length = 0;
                // The mapper sets length to 255 for string and binary, to 50 for unknown types,
                // and to 0 otherwise.
                var dataType = EdmxMetadataLoader.MapEdmTypeToDataType(typeAttribute, ref length);

                var metadataColumn = this.GetExternalMetadataColumnByName(nameAttribute) ?? input.ExternalMetadataColumnCollection.New();

                metadataColumn.Name = nameAttribute;
                metadataColumn.DataType = dataType;
                metadataColumn.Length = length;
                // Precision and scale are always zeroed, so an Edm.Decimal parameter becomes
                // DT_DECIMAL with scale 0.
                metadataColumn.Precision = 0;
                metadataColumn.Scale = 0;
                metadataColumn.CodePage = 0;
            }

            // With no saved mappings, each metadata column is linked to the upstream column of the
            // same name, if one exists.
            if (columnMappings.Count == 0)
            {
                var virtualInput = input.GetVirtualInput();

                foreach (IDTSExternalMetadataColumn100 metadataColumn in input.ExternalMetadataColumnCollection)
                {
                    var inputColumn = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByName(string.Empty, metadataColumn.Name);
                    if (inputColumn != null)
                    {
                        // Adds the upstream column to the input as read-only and links it to the
                        // metadata column by ID.
                        var input100Column = SetUsageType(input.ID, virtualInput, inputColumn.LineageID, DTSUsageType.UT_READONLY);
                        input100Column.ExternalMetadataColumnID = metadataColumn.ID;                        
                    }

                }
            }
            else
            {
                foreach (var mapping in columnMappings)
                {
                    // Restores saved mappings by name; an input column whose name no longer exists
                    // in the metadata is unmapped silently.
                    var inputColumn = ComponentMetaData.InputCollection[0].InputColumnCollection.GetInputColumnByLineageID(mapping.Key);
                    var metaDataColumn = GetExternalMetadataColumnByName(mapping.Value);
                    if (metaDataColumn != null)
                    {
                        inputColumn.ExternalMetadataColumnID = metaDataColumn.ID;
                    }
                    else
                    {
                        inputColumn.ExternalMetadataColumnID = 0;
                    }
                }
            }


            // Runs on this path as well, after the columns and mappings have been rebuilt.
            base.ReinitializeMetaData();
            
        }

        /// <summary>
        /// Returns lineage ID to external column name for each input column whose metadata ID is
        /// positive; a lookup that throws leaves that column out, so it is not restored later.
        /// </summary>
        private Dictionary<int, string> GetInputColumnMappings()
        {
            var result = new Dictionary<int, string>();

            foreach (IDTSInputColumn100 column in ComponentMetaData.InputCollection[0].InputColumnCollection)
            {
                if (column.ExternalMetadataColumnID > 0)

                {
                    try
                    {
                        var metadataColumn = ComponentMetaData.InputCollection[0].ExternalMetadataColumnCollection.GetObjectByID(column.ExternalMetadataColumnID);
                        result.Add(column.LineageID, metadataColumn.Name);
                    }
                    catch (Exception)
                    {
                        //ignore
                    }
                }
            }
            return result;
        } 


        /// <summary>
        /// Flattens the columns of every input rowset into one list; Convert.ToInt32 turns a null
        /// position value into 0.
        /// </summary>
        private List<ColumnInfo> GetColumns()
        {
            var result = new List<ColumnInfo>();

            foreach (RowsetDescriptor root in this.InputInfos.Values)
            {
                foreach (var column in root.ColumnInfos.Values)
                {
                    column.SortKeyPosition = Convert.ToInt32(column.CustomProperties["Column Position"]);
                    result.Add(column);
                }

            }

            return result;
        }

        /// <summary>
        /// The license check runs before anything else, and the checks go from broken structure to
        /// stale metadata to missing mappings.
        /// </summary>
        public override DTSValidationStatus Validate()
        {
            Licensing.CheckLicense("IsAzureStorageDestinationEnabled");         
                      
            if (ComponentMetaData.InputCollection.Count < 1)
            {
                FireError(7, ComponentMetaData.Name, "This component must have at least one input.");
                return DTSValidationStatus.VS_ISBROKEN;
            }

      
            // VS_NEEDSNEWMETADATA lets the designer call ReinitializeMetaData to rebuild the
            // columns.
            if (!ComponentMetaData.AreInputColumnsValid) return DTSValidationStatus.VS_NEEDSNEWMETADATA;

            // check that at least one input column is mapped
            if (ComponentMetaData.InputCollection[0].InputColumnCollection.Count == 0)
            {
                FireError(7, ComponentMetaData.Name, "This component must have at least one mapped column.");
                return DTSValidationStatus.VS_ISBROKEN;
            }

            return base.Validate();
        }

        protected override string InitialName
        {
            get { return "TF Azure ML Storage Destination"; }
        }

        protected override string InitialDescription
        {
            get { return "Sends data to a blob file in an Azure Storage Container for ML."; }
        }

        /// <summary>
        /// These names must match the strings the properties above read; Include Header is the only
        /// property that is not a string and defaults to true.
        /// </summary>
        private void CreateCustomProperties()
        {
            this.CreateCustomProperty<string>("Container Name", "The azure storage container where the file will be stored", string.Empty, string.Empty, true);
            this.CreateCustomProperty<string>("Metadata Url", "The url for metadata of the azure ml web service", string.Empty, string.Empty, true);
            this.CreateCustomProperty<string>("Blob File Name", "Name of the blob file", string.Empty, string.Empty, true);
            this.CreateCustomProperty<bool>("Include Header", "Set to true if the generated file will include header definition", true, string.Empty, true);
        
        }
    
        /// <summary>
        /// Creates the connection slot, the custom properties, the input and then the error output;
        /// since no other output is created, the error output is OutputCollection[0], which later
        /// code relies on.
        /// </summary>
        protected override void SetupComponent()
        {
            ComponentMetaData.UsesDispositions = true;
            ComponentMetaData.ContactInfo = "TF Azure Storage Destination;GarbeNix, Inc; Task Factory (c) 2009 - 2017 GarbeNix, Inc; http://www.vendor.example;support@vendor.example";

            {
                IDTSRuntimeConnection100 connection = ComponentMetaData.RuntimeConnectionCollection.New();
                connection.Name = "AZURESTORAGECONNECTION";
                connection.Description = "Connection to azure storage";

                this.CreateCustomProperties();
            }
            {
                IDTSInput100 input = ComponentMetaData.InputCollection.New();
                input.Name = "Azure Storage Destination Input";
                // Marking side effects keeps the component in the data flow even though it has no
                // regular output.
                input.HasSideEffects = true;
                input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent;
                // Turns on external metadata so input columns can be mapped to the columns that
                // ReinitializeMetaData creates.
                input.ExternalMetadataColumnCollection.IsUsed = true;

       
            }

            base.AddErrorOutput("Error Output", ComponentMetaData.InputCollection[0].ID, 1);


            {
                IDTSOutput100 errorOutput = ComponentMetaData.OutputCollection[0];

                IDTSOutputColumn100 newColumn;

               
                newColumn = errorOutput.OutputColumnCollection.New();
                newColumn.Name = "ErrorDescription";
                // A Unicode string of up to 1024 characters holds the error text for each
                // redirected row.
                newColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);

            }

            // has dispositions
            ComponentMetaData.UsesDispositions = true;

            // can read and write metadata
            ComponentMetaData.ValidateExternalMetadata = true;

        }

        /// <summary>
        /// Snapshots the current type settings and, if the new ones are rejected with a
        /// COMException, fires the error, puts the old settings back and rethrows.
        /// </summary>
        public override void SetOutputColumnDataTypeProperties(int iOutputID, int iOutputColumnID, DataType eDataType,
     int iLength, int iPrecision, int iScale, int iCodePage)
        {
            IDTSOutput100 output = ComponentMetaData.OutputCollection.GetObjectByID(iOutputID);
            if (output == null)
                throw new COMException("Unable to find Output.");

            IDTSOutputColumn100 outputColumn = output.OutputColumnCollection.GetObjectByID(iOutputColumnID);
            if (outputColumn == null)
                throw new COMException("Unable to find Output Column.");

            // restore previous state in case of an error
            DataType dataType = outputColumn.DataType;
            int length = outputColumn.Length;
            int precision = outputColumn.Precision;
            int scale = outputColumn.Scale;
            int codePage = outputColumn.CodePage;

            try
            {
                outputColumn.SetDataTypeProperties(eDataType, iLength, iPrecision, iScale, iCodePage);
            }
            catch (COMException ex)
            {
                bool cancel;
                ErrorSupport.FireError(ex.ErrorCode, out cancel);
                outputColumn.SetDataTypeProperties(dataType, length, precision, scale, codePage);
                throw;
            }
        }

        /// <summary>
        /// Always appends a DT_WSTR(50) column named "NewColumn" to the first output, whatever id,
        /// index and name are passed in.
        /// </summary>
        public override IDTSOutputColumn100 InsertOutputColumnAt(int outputId,
    int outputColumnIndex, string name, string description)
        {
            // outputId is the one which is created by the SetupComponent() method
            IDTSOutputColumn100 outputColumn = ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();

            outputColumn.Name = "NewColumn";

            // set data type explicitly
            outputColumn.SetDataTypeProperties(DataType.DT_WSTR, 50, 0, 0, 0);

            // add a custom property
            IDTSCustomProperty100 customProperty = outputColumn.CustomPropertyCollection.New();
            customProperty.Name = "Column Position";
            // Count minus one is the zero-based index of the column just added; for example, the
            // second column gets position 1.
            customProperty.Value = ComponentMetaData.OutputCollection[0].OutputColumnCollection.Count - 1;

            return outputColumn;
        }

        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
        }

        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
        }

        /// <summary>
        /// Each non-empty buffer becomes one chunk, in the order the buffers arrive; an empty byte
        /// result is not uploaded.
        /// </summary>
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            var data = this._bufferWriter.Write(new PipelineBufferWrapper(buffer));

            if (data.Length == 0)
            {
                return;
            }
                       
            var newStream = new MemoryStream(data);
          
            this._azureStorageUploader.WriteChunk(newStream);

        }

        /// <summary>
        /// Called after the last buffer, so the uploader can finish the blob.
        /// </summary>
        protected override void FinalizeInput(int inputId)
        {
            this._azureStorageUploader.Close();
        }

        protected override void UpgradeComponent(int version)
        {
            
        }







    }
}
