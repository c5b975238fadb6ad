/*
 * An Integration Services data flow destination that turns each incoming pipeline buffer into
 * UTF-8 CSV text and passes the bytes to an uploader, which writes them into a named blob in an
 * Azure Storage container and is closed when the input ends. At design time, SetupComponent
 * creates one input, a runtime connection slot, an error output and four custom properties.
 * ReinitializeMetaData rebuilds the external columns from the parameter list found at the Metadata
 * Url and re-links input columns to them. At run time, SetupForExecute builds the uploader from
 * whatever connection AcquireConnections stored, so that call has to come first. ProcessBuffer and
 * FinalizeInput then use the writer and uploader it created.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.ConnectionManagers.AzureStorage;
using GarbeNix.TaskFactory.Components.Destinations.AzureMLStorage.Writers;

namespace GarbeNix.TaskFactory.Components.Destinations.AzureMLStorage
{
    /// <summary>
    /// The DtsPipelineComponent attribute registers the class as a destination adapter at version 1
    /// and names the separate UI type that edits it.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [ComVisible(false)]
    [DtsPipelineComponent(
        DisplayName = "TF Azure ML Storage Destination",
        CurrentVersion = 1,
        IconResource = "GarbeNix.TaskFactory.Components.Resources.AzureMLDestination.ico",
        ComponentType = ComponentType.DestinationAdapter,
        UITypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.AzureML.AzureMLDestinationUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
        LocalizationType = typeof(AzureMLStorageDestination)
        )]
    public class AzureMLStorageDestination : ComponentBase
    {
        /// <summary>
        /// Filled by SetupForExecute with every input's column infos, each carrying its "Column
        /// Position" as SortKeyPosition; handed to the CSV writer, which fixes the column order
        /// from it.
        /// </summary>
        private List<ColumnInfo> _columns;
        /// <summary>
        /// Read from the "Blob File Name" custom property on every access, with string.Empty given
        /// as the default; used as the blob name by the uploader.
        /// </summary>
        public string BlobFileName
        {
            get { return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Blob File Name", string.Empty); }
        }

        /// <summary>
        /// Either an address starting with "http" or a local file path, because
        /// AzureMlMetadataGetter opens anything without that prefix as a file; when empty,
        /// ReinitializeMetaData skips the rebuild entirely.
        /// </summary>
        public string MetadataUrl
        {
            get
            {
                return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Metadata Url", string.Empty);
            }
        }

        /// <summary>
        /// Defaults to true, so a header line is written unless the property is set to false.
        /// </summary>
        private bool IncludeHeaders
        {
            get { return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Include Header", true); }
        }

        private string ContainerName
        {
            get
            {
                return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Container Name", string.Empty);
            }
        }
        /// <summary>
        /// Reset to null at the start of AcquireConnections and set only if every step there
        /// succeeds; SetupForExecute passes it on to the uploader.
        /// </summary>
        private IAzureStorageConnection _connection;
        private BufferToCsvWriter _csvWriter;
        private AzureStorageUploader _uploader;

        /// <summary>
        /// Property values are read here once, so the writer and uploader keep the container, blob
        /// name and header setting that were current at this point for the whole run.
        /// </summary>
        protected override void SetupForExecute()
        {
            _columns = BuildColumnsList();

            _csvWriter = new BufferToCsvWriter(_columns, IncludeHeaders);
            _uploader = new AzureStorageUploader(_connection, ContainerName, BlobFileName);
        }

        /// <summary>
        /// Each of the three ways this can fail fires a component error and then throws an HRESULT
        /// exception, so a missing slot, an unassigned connection manager or a failed acquisition
        /// all stop the component instead of leaving _connection null.
        /// </summary>
        public override void AcquireConnections(object transaction)
        {
            _connection = null;
            IDTSRuntimeConnection100 connection;

            try
            {
                // The indexer throws when no runtime connection named AZURESTORAGECONNECTION
                // exists; SetupComponent is what creates that slot.
                connection = this.ComponentMetaData.RuntimeConnectionCollection["AZURESTORAGECONNECTION"];
            }
            catch (Exception)
            {
                bool cancel;
                this.ErrorSupport.FireErrorWithArgs(-1071611878, out cancel, new object[] { "AZURESTORAGECONNECTION" });
                throw new PipelineComponentHResultException(-1071611878);
            }

            // A runtime connection slot can exist without a connection manager assigned to it,
            // which shows up here as null.
            IDTSConnectionManager100 wrapper = connection.ConnectionManager;
            if (wrapper == null)
            {
                bool cancel;
                this.ErrorSupport.FireErrorWithArgs(-1071611877, out cancel, new object[] { connection.ConnectionManagerID });
                throw new PipelineComponentHResultException(-1071611877);
            }

            try
            {
                // The cast requires the connection manager to return an IAzureStorageConnection; a
                // failed cast lands in the same catch as an acquisition error, and the exception
                // message is passed along in the fired error.
                _connection = (IAzureStorageConnection)wrapper.AcquireConnection(null);
            }
            catch (Exception ex)
            {
                bool cancel;
                this.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { ex.Message });
                throw new PipelineComponentHResultException(-1071611876);
            }
        }

        /// <summary>
        /// Linear search over the first input's external columns, matching names case-insensitively
        /// with invariant culture; returns the first match or null.
        /// </summary>
        private IDTSExternalMetadataColumn100 GetExternalColumnByName(string name)
        {
            foreach (IDTSExternalMetadataColumn100 column in this.ComponentMetaData.InputCollection[0].ExternalMetadataColumnCollection)
            {
                if (string.Compare(name, column.Name, StringComparison.InvariantCultureIgnoreCase) == 0)
                {
                    return column;
                }
            }
            return null;
        }

        /// <summary>
        /// The current mappings (lineage ID to external column name) are captured first, because
        /// RemoveAll discards the external column IDs the input columns point to. After the
        /// rebuild, each saved name is looked up again. When nothing was mapped before, input
        /// columns are instead auto-mapped by matching name.
        /// </summary>
        public override void ReinitializeMetaData()
        {            
            if (string.IsNullOrEmpty(MetadataUrl))
            {
                base.ReinitializeMetaData();
                return;
            }

            var columnMappings = GetCurrentColumnMappings();

            var sourceElements = AzureMlMetadataGetter.GetDestinationElements(MetadataUrl);

            IDTSInput100 input = ComponentMetaData.InputCollection[0];
            // After this the collection is empty, so GetExternalColumnByName in the loop below
            // only finds columns created earlier in the same loop. A parameter name repeated in
            // the metadata, ignoring case, therefore updates one column rather than adding a
            // second.
            input.ExternalMetadataColumnCollection.RemoveAll();

            foreach (var sourceElement in sourceElements)
            {
                // Attributes are matched by local name, so their namespace does not matter; First
                // throws if a Parameter element has no Name or Type attribute.
                var name = sourceElement.Attributes().First(x => x.Name.LocalName == "Name").Value;
                var typeName = sourceElement.Attributes().First(x => x.Name.LocalName == "Type").Value;
                int length = 0;
                // The converter sets length to 255 for Edm.String and Edm.Binary, to 50 for
                // unrecognized types, and to 0 otherwise.
                var type = AzureMlMetadataGetter.ConvertEdmxTypeToDataType(typeName, ref length);

                IDTSExternalMetadataColumn100 externalMetadataColumn = GetExternalColumnByName(name) ?? input.ExternalMetadataColumnCollection.New();
                externalMetadataColumn.Name = name;
                externalMetadataColumn.DataType = type;
                externalMetadataColumn.Length = length;
                // Precision, scale and code page are always cleared, so for example Edm.Decimal
                // becomes DT_DECIMAL with scale 0.
                externalMetadataColumn.Precision = 0;
                externalMetadataColumn.Scale = 0;
                externalMetadataColumn.CodePage = 0;
            }

            // This branch runs only when no input column had a usable mapping, such as on the
            // first rebuild.
            if(columnMappings.Count == 0)
            {
                IDTSVirtualInput100 virtInput = input.GetVirtualInput();


                foreach (IDTSExternalMetadataColumn100 externalColumn in input.ExternalMetadataColumnCollection)
                {
                    // Only an upstream column whose name equals an external column's name is
                    // selected, as read-only, and linked to it; external columns without a
                    // same-named upstream column stay unmapped.
                    IDTSVirtualInputColumn100 virtualInputColumn = virtInput.VirtualInputColumnCollection.GetVirtualInputColumnByName(string.Empty, externalColumn.Name);
                    if (virtualInputColumn != null)
                    {
                        IDTSInputColumn100 currentInput = null;
                        currentInput = SetUsageType(input.ID, virtInput, virtualInputColumn.LineageID, DTSUsageType.UT_READONLY);
                        currentInput.ExternalMetadataColumnID = externalColumn.ID;
                    }
                }
            }
            else
            {
                // Each saved mapping is restored by name. If that name no longer exists in the new
                // metadata, the link is set to 0, which GetCurrentColumnMappings also treats as
                // unmapped.
                foreach (var importedColumnMap in columnMappings)
                {
                    IDTSInputColumn100 connectionsColumn = ComponentMetaData.InputCollection[0].InputColumnCollection.GetInputColumnByLineageID(importedColumnMap.Key);
                    var outputColumn = GetExternalColumnByName(importedColumnMap.Value);
                    if (outputColumn != null)
                    {
                        connectionsColumn.ExternalMetadataColumnID = outputColumn.ID;
                    }
                    else
                    {
                        connectionsColumn.ExternalMetadataColumnID = 0;
                    }
                }
            }
            base.ReinitializeMetaData();
        }
        /// <summary>
        /// Only input columns with a positive ExternalMetadataColumnID are considered. If looking
        /// up the ID throws, the column is left out of the result, so it ends up unmapped after the
        /// rebuild.
        /// </summary>
        private Dictionary<int, string> GetCurrentColumnMappings()
        {
            Dictionary<int, string> currentMapping = new Dictionary<int, string>();
            foreach (IDTSInputColumn100 connectionsColumn in ComponentMetaData.InputCollection[0].InputColumnCollection)
            {
                if (connectionsColumn.ExternalMetadataColumnID > 0)
                {
                    try
                    {
                        var connectionsExternalCollumn = ComponentMetaData.InputCollection[0].ExternalMetadataColumnCollection.GetObjectByID(connectionsColumn.ExternalMetadataColumnID);
                        currentMapping.Add(connectionsColumn.LineageID, connectionsExternalCollumn.Name);
                    }
                    catch (Exception)
                    {
                    }
                }
            }
            return currentMapping;
        }

        /// <summary>
        /// The ColumnInfo objects are changed in place: each one's "Column Position" custom
        /// property is converted with Convert.ToInt32 and stored as SortKeyPosition, the key
        /// BufferToCsvWriter sorts by.
        /// </summary>
        private List<ColumnInfo> BuildColumnsList()
        {
            var columns = new List<ColumnInfo>();
            foreach (InputInfo inputInfo in InputInfos.Values)
            {
                foreach (ColumnInfo columnInfo in inputInfo.ColumnInfos.Values)
                {
                    columnInfo.SortKeyPosition = Convert.ToInt32(columnInfo.CustomProperties["Column Position"]);
                    columns.Add(columnInfo);
                }
            }
            return columns;
        }

        /// <summary>
        /// The checks run in order: license, then an input present, then input columns still valid
        /// against upstream (otherwise new metadata is requested), then at least one mapped column;
        /// base validation runs only if all of them pass.
        /// </summary>
        public override DTSValidationStatus Validate()
        {
            Licensing.CheckLicense("IsAzureStorageDestinationEnabled");
            if (this.ComponentMetaData.InputCollection.Count < 1)
            {
                this.FireError(7, this.ComponentMetaData.Name, "This component must have at least one input.");
                return DTSValidationStatus.VS_ISBROKEN;
            }
            if (!this.ComponentMetaData.AreInputColumnsValid)
            {
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }
            if (this.ComponentMetaData.InputCollection[0].InputColumnCollection.Count == 0)
            {
                this.FireError(7, this.ComponentMetaData.Name, "This component must have at least one mapped column.");
                return DTSValidationStatus.VS_ISBROKEN;
            }

            return base.Validate();
        }


        protected override string InitialName
        {
            get
            {
                return "TF Azure ML Storage Destination";
            }
        }

        protected override string InitialDescription
        {
            get { return "Sends data to a blob file in an Azure Storage Container for ML."; }
        }

        /// <summary>
        /// All four properties are created with the same final argument true; Include Header is the
        /// only one with a non-string default.
        /// </summary>
        private void CreateCustomProperties()
        {
            CreateCustomProperty("Container Name", "The azure storage container where the file will be stored", string.Empty, string.Empty, true);
            CreateCustomProperty("Metadata Url", "The url for metadata of the azure ml web service", string.Empty, string.Empty, true);
            CreateCustomProperty("Blob File Name", "Name of the blob file", string.Empty, string.Empty, true);
            CreateCustomProperty("Include Header", "Set to true if the generated file will include header definition", true, string.Empty, true);
        }

        /// <summary>
        /// The input's ExternalMetadataColumnCollection is marked as used here, and
        /// ValidateExternalMetadata is set at the end; together they are what make
        /// ReinitializeMetaData's external columns take effect.
        /// </summary>
        protected override void SetupComponent()
        {
            this.ComponentMetaData.UsesDispositions = true;
            this.ComponentMetaData.ContactInfo = ("TF Azure Storage Destination;Contoso Data, Inc; Task Factory (c) 2009 - 2016 Contoso Data, Inc; http://www.contosodata.example;support@contosodata.example");

            IDTSRuntimeConnection100 runtimeConnection = this.ComponentMetaData.RuntimeConnectionCollection.New();
            runtimeConnection.Name = "AZURESTORAGECONNECTION";
            runtimeConnection.Description = "Connection to azure storage";

            CreateCustomProperties();

            IDTSInput100 input = this.ComponentMetaData.InputCollection.New();
            input.Name = "Azure Storage Destination Input";
            input.HasSideEffects = true;
            input.ErrorRowDisposition = DTSRowDisposition.RD_NotUsed;
            input.ExternalMetadataColumnCollection.IsUsed = true;
            // The error output added here is the only output this method creates, so it is the
            // OutputCollection[0] that receives the ErrorDescription column below, a DT_WSTR of
            // length 1024.
            this.AddErrorOutput("Error Output", this.ComponentMetaData.InputCollection[0].ID, 1);


            IDTSOutputColumn100 errorDescriptionCol = ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();
            errorDescriptionCol.Name = "ErrorDescription";
            errorDescriptionCol.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);
            
            this.ComponentMetaData.UsesDispositions = true;

            this.ComponentMetaData.ValidateExternalMetadata = true;
        }

        /// <summary>
        /// The column's current type settings are saved before the new ones are applied. If the
        /// pipeline rejects them with a COMException, the error is fired, the old settings are put
        /// back, and the exception is rethrown so the caller still sees the failure.
        /// </summary>
        public override void SetOutputColumnDataTypeProperties(int iOutputID, int iOutputColumnID, DataType eDataType, int iLength, int iPrecision, int iScale, int iCodePage)
        {
            IDTSOutput100 output = this.ComponentMetaData.OutputCollection.GetObjectByID(iOutputID);
            if (output == null)
            {
                throw new COMException("Unable to find Output.");
            }

            IDTSOutputColumn100 column = output.OutputColumnCollection.GetObjectByID(iOutputColumnID);
            if (column == null)
            {
                throw new COMException("Unable to find Output Column.");
            }

            DataType currentDatatype = column.DataType;
            int currentLength = column.Length;
            int currentPrecision = column.Precision;
            int currentScale = column.Scale;
            int currentCodePage = column.CodePage;

            try
            {
                column.SetDataTypeProperties(eDataType, iLength, iPrecision, iScale, iCodePage);
            }
            catch (COMException ex)
            {
                bool test;
                ErrorSupport.FireError(ex.ErrorCode, out test);
                column.SetDataTypeProperties(currentDatatype, currentLength, currentPrecision, currentScale, currentCodePage);
                throw;
            }
        }

        /// <summary>
        /// Appends a DT_WSTR(50) column named NewColumn to the first output and sets its Column
        /// Position to its zero-based index at the end. For example, with two columns already
        /// there, the new one becomes the third and gets position 2.
        /// </summary>
        public override IDTSOutputColumn100 InsertOutputColumnAt(int outputId, int outputColumnIndex, string name, string description)
        {
            IDTSOutputColumn100 col = this.ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();
            col.Name = "NewColumn";
            col.SetDataTypeProperties(DataType.DT_WSTR, 50, 0, 0, 0);

            IDTSCustomProperty100 prop = col.CustomPropertyCollection.New();
            prop.Name = "Column Position";
            prop.Value = this.ComponentMetaData.OutputCollection[0].OutputColumnCollection.Count - 1;

            return col;
        }

        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
        }

        /// <summary>
        /// The body is empty, so no virtual column or usage type is rejected by this component.
        /// </summary>
        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
        }

        /// <summary>
        /// Each buffer becomes one chunk, and the first call may also carry the header line. An
        /// empty byte array, for example with headers turned off and a buffer with no rows, uploads
        /// nothing.
        /// </summary>
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            
            var data = _csvWriter.Write(new PipelineBufferWrapper(buffer));
            if (data.Length == 0)
            {
                return;
            }
            // The whole chunk is held in memory before it is passed to the uploader.
            var stream = new MemoryStream(data);
            _uploader.WriteChunk(stream);
                   
        }

        /// <summary>
        /// Closes the uploader once the input has delivered its last buffer.
        /// </summary>
        protected override void FinalizeInput(int inputId)
        {
            _uploader.Close();
        }

        /// <summary>
        /// CurrentVersion in the attribute is 1, and no upgrade steps are defined.
        /// </summary>
        protected override void UpgradeComponent(int version)
        {
            
        }
    }

}
