/*
 * An SSIS data-flow source that reads a delimited blob file from an Azure Storage container and
 * sends its rows downstream. Its column layout comes from complex-type properties read from a
 * metadata URL. At design time, SetupComponent creates the connection slot, the custom properties,
 * a main output and an error output with an ErrorDescription column. ReinitializeMetaData then
 * rebuilds the columns from the metadata and tags each with a "Column Position" index. At run
 * time, AcquireConnections stores the storage connection and SetupForExecute collects the
 * positioned output columns. PrimeOutput hands both, with container, blob name and skip-first-row
 * settings, to a reader that fills the buffers, and reports failures through ErrorSupport before
 * throwing.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Linq;
using InputCaching;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.ConnectionManagers.AzureStorage;
using GarbeNix.TaskFactory.Components.Sources.AzureMLStorage.Readers;

namespace GarbeNix.TaskFactory.Components.Sources.AzureMLStorage
{
    [
        ComVisible(false),
        DtsPipelineComponent(
            UITypeName = Constants.UiTypeName,
            DisplayName = Constants.ComponentName,
            LocalizationType = typeof(AzureMLStorageSource),            
            ComponentType = ComponentType.SourceAdapter,
            IconResource = Constants.IconFile
        ),
        EditorBrowsable(EditorBrowsableState.Never)
    ]
    public class AzureMLStorageSource : ComponentBase
    {
        #region Private Variables

        /// <summary>
        /// Output columns that carry a "Column Position" value, with their buffer index and
        /// position; built in SetupForExecute and passed to the reader in PrimeOutput.
        /// </summary>
        private List<ColumnInfo> _outputCols;
        /// <summary>
        /// Set in AcquireConnections and cleared to null at the start of each acquire, so it stays
        /// null if acquisition fails; PrimeOutput passes it to the download stream.
        /// </summary>
        private IAzureStorageConnection _azureStorageConnection;

        #endregion //Private Variables

        #region Constructor
        public AzureMLStorageSource() { }
        #endregion //Constructor

        #region Properites

        /// <summary>
        /// Custom property getters; string ones fall back to an empty string when the property has
        /// no value.
        /// </summary>
        public string BlobFileName
        {
            get
            {
                return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Blob File Name", string.Empty);
            }
        }

        public string MetadataUrl
        {
            get
            {
                return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Metadata Url", string.Empty);
            }
        }

        private bool SkipFirstRow
        {
            get
            {
                // Defaults to true, the same default AddCustomProperties gives the property when
                // it is created.
                return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Skip First Row", true);
            }
        }

        private string StorageContainer
        {
            get
            {
                return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Container Name", string.Empty);
            }
        }
        #endregion //Properites

        #region Private Methods
        protected override void SetupForExecute()
        {
            _outputCols = BuildOutputColumns();
        }

        /// <summary>
        /// Columns without a "Column Position" value are left out, so only positioned columns reach
        /// the reader. Each column's buffer index is found by lineage ID in output 0's buffer, so
        /// this needs the execution-time buffer layout.
        /// </summary>
        private List<ColumnInfo> BuildOutputColumns()
        {
            var outputBuffer = this.ComponentMetaData.OutputCollection[0];
            List<ColumnInfo> orderedColumns = new List<ColumnInfo>();

            foreach (IDTSOutputColumn100 outputColumn in outputBuffer.OutputColumnCollection)
            {
                var sortKeyColumnPosition =
                    MetadataHelpers.GetCustomPropertyInCollection(outputColumn.CustomPropertyCollection,
                        "Column Position");

                if (MetadataHelpers.DoesPropertyHaveValue(sortKeyColumnPosition))
                {
                    // Get the column position in the underlying buffer.
                    int pos = Convert.ToInt32(sortKeyColumnPosition.Value);
                    int col = BufferManager.FindColumnByLineageID(outputBuffer.Buffer, outputColumn.LineageID);
                    orderedColumns.Add(new ColumnInfo(outputColumn.ID, outputColumn.Name, col, outputColumn.DataType, outputColumn.LineageID) { SortKeyPosition = pos });
                }
            }

            return orderedColumns;
        }

        #endregion //Private Methods

        #region Overriden Methods

        /// <summary>
        /// Checks run in order: license, base validation, then Metadata Url, Blob File Name and
        /// Container Name; the first empty property fires an error and returns VS_NEEDSNEWMETADATA,
        /// so later ones are not reported in the same pass.
        /// </summary>
        public override DTSValidationStatus Validate()
        {
            Licensing.CheckLicense("IsAzureStorageSourceEnabled");

            DTSValidationStatus dtsOut = base.Validate();
            // Only a corrupt base result ends validation here; any other base result is not
            // returned.
            if (dtsOut == DTSValidationStatus.VS_ISCORRUPT) return dtsOut;

            if (GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Metadata Url",
                    string.Empty) == String.Empty)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "Metadata url has not been defined.");
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }
            if (GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Blob File Name",
                    string.Empty) == String.Empty)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "The file name not been defined.");
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }
            if (GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Container Name",
                    string.Empty) == String.Empty)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "The storage container not been defined.");
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }
            return DTSValidationStatus.VS_ISVALID;
        }

        /// <summary>
        /// Looks up the runtime connection by the name SetupComponent gives it through
        /// Constants.ConnectionName. A missing slot, a missing connection manager, or a failing or
        /// wrongly typed AcquireConnection result each fires an error and throws.
        /// </summary>
        public override void AcquireConnections(object transaction)
        {
            _azureStorageConnection = null;

            IDTSRuntimeConnection100 connection;
            IDTSConnectionManager100 connectionManager=null;

            try
            {
                connection = this.ComponentMetaData.RuntimeConnectionCollection["AZURESTORAGECONNECTION"];
            }
            catch (Exception)
            {
                bool cancel;
                this.ErrorSupport.FireErrorWithArgs(-1071611878, out cancel, new object[]{"AZURESTORAGECONNECTION"});
                throw new PipelineComponentHResultException(-1071611878);
            }

            connectionManager = connection.ConnectionManager;

            if (connectionManager == null)
            {
                bool cancel;
                this.ErrorSupport.FireErrorWithArgs(-1071611877, out cancel, new object[] { connection.ConnectionManagerID });
                throw new PipelineComponentHResultException(-1071611877);
            }

            try
            {
                // A returned object that is not an IAzureStorageConnection fails the cast and is
                // handled by the same catch.
                _azureStorageConnection = (IAzureStorageConnection)connectionManager.AcquireConnection(null);
            }
            catch (Exception ex)
            {
                bool cancel;
                this.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { ex.Message });
                throw new PipelineComponentHResultException(-1071611876);
            }
        }

        protected override string InitialName
        {
            get { return Constants.ComponentName; }
        }

        protected override string InitialDescription
        {
            get { return Constants.Description; }
        }

        /// <summary>
        /// On a COMException the error is fired, the column's previous type, length, precision,
        /// scale and code page are restored, and the exception is rethrown so the caller still sees
        /// the rejection.
        /// </summary>
        public override void SetOutputColumnDataTypeProperties(int iOutputID, int iOutputColumnID, DataType eDataType, int iLength,
          int iPrecision, int iScale, int iCodePage)
        {
            // Get the underlying datatype
            IDTSOutput100 output = ComponentMetaData.OutputCollection.GetObjectByID(iOutputID);
            if(output == null)
                throw new COMException("Unable to find Output.");

            IDTSOutputColumn100 column = output.OutputColumnCollection.GetObjectByID(iOutputColumnID);
            if (column == null)
                throw new COMException("Unable to find Output Column.");

            var oldDataType = column.DataType;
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
                bool cancel;
                this.ErrorSupport.FireError(ex.ErrorCode, out cancel);
                column.SetDataTypeProperties(oldDataType, oldLength, oldPrecision, oldScale, oldCodePage);
                throw;
            }
        }
        /// <summary>
        /// Order matters: the main output is created first and AddErrorOutput adds the error output
        /// after it, so the error output sits at index 1, which PrimeOutput and the
        /// ErrorDescription lookup rely on.
        /// </summary>
        protected override void SetupComponent()
        {
            // Setup custom properties
            ComponentMetaData.UsesDispositions = true;
            ComponentMetaData.Description = Constants.ComponentName;
            ComponentMetaData.ContactInfo = "TF Azure ML Storage Source;GarbeNix, Inc; Task Factory (c) 2009 - 2017 GarbeNix, Inc; http://www.garbenix.example;support@garbenix.example";

            IDTSRuntimeConnection100 runtime = ComponentMetaData.RuntimeConnectionCollection.New();
            runtime.Name = Constants.ConnectionName;
            runtime.Description = "Azure ML Storage Connection";

            AddCustomProperties();

            //  Add output column
            ComponentMetaData.OutputCollection.New();
            ComponentMetaData.OutputCollection[0].Name = "Azure ML Source Output";
            ComponentMetaData.OutputCollection[0].ExternalMetadataColumnCollection.IsUsed = true;
            ComponentMetaData.OutputCollection[0].ErrorRowDisposition = DTSRowDisposition.RD_IgnoreFailure;
            ComponentMetaData.ValidateExternalMetadata = false;

            AddErrorOutput("Azure ML Source Error Output", 0, 0);

            // Unicode string of up to 1024 characters; PrimeOutput finds it by name to give the
            // reader a column for error text.
            IDTSOutputColumn100 column = ComponentMetaData.OutputCollection[1].OutputColumnCollection.New();
            column.Name = "ErrorDescription";
            column.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);
        }

        /// <summary>
        /// Always adds to output 0, whatever output ID, index, name and description are given, as a
        /// 50-character Unicode "NewColumn". Its Column Position is its own index after appending:
        /// with three existing columns, Count becomes 4 and the position is 3.
        /// </summary>
        public override IDTSOutputColumn100 InsertOutputColumnAt(int outputId, int outputColumnIndex, string name, string description)
        {
            IDTSOutputColumn100 newColumn = ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();

            newColumn.Name = "NewColumn";
            newColumn.SetDataTypeProperties(DataType.DT_WSTR, 50, 0, 0, 0);

            IDTSCustomProperty100 colPos = newColumn.CustomPropertyCollection.New();
            colPos.Name = "Column Position";
            colPos.Value = ComponentMetaData.OutputCollection[0].OutputColumnCollection.Count - 1;

            return newColumn;
        }

        /// <summary>
        /// Each key comes from Constants and matches the literal names the getters and Validate
        /// read; Skip First Row starts as true, the others as empty strings.
        /// </summary>
        private void AddCustomProperties()
        {
            CreateCustomProperty(Constants.MetadataUrl, "The url for metadata of the azure ml web service",
                string.Empty, string.Empty, true);

            CreateCustomProperty(Constants.StorageContainer,
                "The azure storage container where the file will be retrieved from",
                string.Empty, string.Empty, true);

            CreateCustomProperty(Constants.BlobFileName,
                "Name of the blob file",
                string.Empty, string.Empty, true);

            CreateCustomProperty(Constants.SkipFirstRow, "Set to true if the file being downloaded has header definition that needs to be skipped", true, string.Empty, true);
        }

        /// <summary>
        /// These input-side overrides do nothing; SetupComponent creates no input.
        /// </summary>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
            //Not needed
        }

        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
            //Not needed
        }

        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            //Not needed
        }

        protected override void FinalizeInput(int inputId)
        {
            //Not needed
        }

        protected override void UpgradeComponent(int version)
        {
            //not needed
        }

        /// <summary>
        /// Case-insensitive, invariant-culture match on name over output 0's external metadata
        /// columns; returns null when none matches.
        /// </summary>
        private IDTSExternalMetadataColumn100 GetExternalMetadataColumnByName(string columnName)
        {
            foreach (IDTSExternalMetadataColumn100 externalColumn in this.ComponentMetaData.OutputCollection[0].ExternalMetadataColumnCollection)
            {
                if (string.Compare(columnName, externalColumn.Name, StringComparison.InvariantCultureIgnoreCase) == 0)
                    return externalColumn;
            }

            return null;
        }
        #endregion //Overriden Methods

        /// <summary>
        /// Without a Metadata Url only base reinitialization runs. Otherwise the names of currently
        /// selected columns are saved, the metadata is loaded, both collections are cleared, and
        /// each metadata property becomes an external column with its zero-based position.
        /// </summary>
        public override void ReinitializeMetaData()
        {
            if (string.IsNullOrEmpty(this.MetadataUrl))
            {
                base.ReinitializeMetaData();
                return;
            }

            List<string> columnNames = GetExistingColumnNames();
            // Loaded before anything is removed, so if loading throws, the existing columns are
            // left as they were.
            List<XElement> workspaceMetadata = EdmxMetadataLoader.ReadComplexTypeProperties(MetadataUrl);

            ComponentMetaData.OutputCollection[0].ExternalMetadataColumnCollection.RemoveAll();
            ComponentMetaData.OutputCollection[0].OutputColumnCollection.RemoveAll();

            int columnPosition = 0;
            foreach (var column in workspaceMetadata)
            {
                // First throws if a property element lacks a Name or Type attribute.
                string columnName = column.Attributes().First(x => x.Name.LocalName == "Name").Value;
                string columnTypeName = column.Attributes().First(x => x.Name.LocalName == "Type").Value;
                int length = 0;

                // The mapper fills length through the ref argument; it starts at 0.
                DataType columnType = EdmxMetadataLoader.MapEdmTypeToDataType(columnTypeName,
                    ref length);

                var externalMetadataCol = ComponentMetaData.OutputCollection[0].ExternalMetadataColumnCollection.New();
                externalMetadataCol.Name = columnName;
                externalMetadataCol.DataType = columnType;
                externalMetadataCol.Length = length;
                externalMetadataCol.Precision = 0;
                externalMetadataCol.Scale = 0;
                externalMetadataCol.CodePage = 0;

                var colPosProp = externalMetadataCol.CustomPropertyCollection.New();
                colPosProp.Name = "Column Position";
                colPosProp.Value = columnPosition;

                // An output column is recreated only if its name was selected before, or if
                // nothing was, so a first load brings in every column. Example: previous outputs A
                // and C with metadata A, B, C give external columns at 0, 1, 2 and outputs A at 0
                // and C at 2. Contains compares case-sensitively.
                if (columnNames.Contains(columnName) || !columnNames.Any())
                {
                    var outputCol = ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();
                    outputCol.Name = columnName;
                    outputCol.SetDataTypeProperties(columnType, length, 0, 0, 0);
                    outputCol.ExternalMetadataColumnID = externalMetadataCol.ID;

                    IDTSCustomProperty100 colPos = outputCol.CustomPropertyCollection.New();
                    colPos.Name = "Column Position";
                    colPos.Value = columnPosition;
                }

                // Counts every metadata property, including those without an output column, so
                // positions follow the metadata order rather than the output column order.
                columnPosition++;
            }

            base.ReinitializeMetaData();
        }

        /// <summary>
        /// Names come from the linked external metadata columns, so an output column renamed by the
        /// user still matches. Columns with an ID of 0 or less are skipped, and failed lookups are
        /// ignored.
        /// </summary>
        private List<string> GetExistingColumnNames()
        {
            List<string> columnNames = new List<string>();
            foreach (IDTSOutputColumn100 outputColumn in ComponentMetaData.OutputCollection[0].OutputColumnCollection)
            {
                if (outputColumn.ExternalMetadataColumnID > 0)
                {
                    try
                    {
                        IDTSExternalMetadataColumn100 metaDataColumn =
                            ComponentMetaData.OutputCollection[0].ExternalMetadataColumnCollection.GetObjectByID(
                                outputColumn.ExternalMetadataColumnID);
                        columnNames.Add(metaDataColumn.Name);
                    }
                    catch (Exception)
                    {
                        //Ignore, this happens when an outpout column does not have an External Metadata column.
                    }
                }
            }
            return columnNames;
        }

        public override void PrimeOutput(int outputs, int[] outputIDs, PipelineBuffer[] buffers)
        {
            // Null arrays throw; an empty buffer array or a null first buffer returns without
            // reading anything.
            if (outputIDs == null)
                throw new ArgumentNullException("outputIDs");
            if (buffers == null)
                throw new ArgumentNullException("buffers");
            if (buffers.Length < 1)
                return;

            var outputBuffer = buffers[0];
            if (outputBuffer == null)
                return;

            PipelineBuffer errorBuffer = null;
            // An error buffer is used only when exactly two buffers are passed.
            if (buffers.Length == 2)
                errorBuffer = buffers[1];

            AzureMlCsvToBufferReader reader =
                new AzureMlCsvToBufferReader(new AzureStorageStreamDownload(_azureStorageConnection), new PipelineBufferWrapper(outputBuffer),
                    _outputCols,
                    this.StorageContainer, this.BlobFileName, this.SkipFirstRow);

            if (errorBuffer != null)
            {
                // Stays -1 if the ErrorDescription lookup fails and is passed to the reader as it
                // is.
                int errorProndId = -1;
                try
                {
                    errorProndId = this.BufferManager.FindColumnByLineageID(this.ComponentMetaData.OutputCollection[1].Buffer,
                        this.ComponentMetaData.OutputCollection[1].OutputColumnCollection["ErrorDescription"].LineageID);
                }
                catch
                {
                }
                
                reader.SetErrorBuffer(new PipelineBufferWrapper(errorBuffer), errorProndId,
                    ComponentMetaData.OutputCollection[1].ID);
                // The error row disposition is only set when there is an error buffer.
                reader.SetErrorRowDisposition(ComponentMetaData.OutputCollection[0].ErrorRowDisposition);
            }

            try
            {
                reader.BuildBuffer();
            }
            catch (Exception ex)
            {
                string errorMessage = ex.Message;

                // Malformed rows get record index, field index, message and raw row data; the
                // format placeholders are not in argument order ({0} record, {2} field, {1}
                // message, {3} data).
                if (ex is GarbeNix.TaskFactory.DelimitedFileReader.MalformedDelimitedException)
                {
                    var errorEx = ex as GarbeNix.TaskFactory.DelimitedFileReader.MalformedDelimitedException;
                    errorMessage =
                        string.Format(
                            "Could not process file. Error occurred on line {0}. Field index {2}. Exception message was '{1}'. Data from the row '{3}'",
                            errorEx.CurrentRecordIndex, errorEx.Message, errorEx.CurrentFieldIndex, errorEx.RawData);
                }

                // Two errors are fired, the message and then one carrying this component's
                // identification string, before the exception fails the component.
                bool cancel;
                this.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel,
                    new object[]
                    {
                        errorMessage
                    });
                this.ErrorSupport.FireErrorWithArgs(-1071607563, out cancel,
                    new object[]
                    {
                        this.ComponentMetaData.IdentificationString
                    });
                throw new PipelineComponentHResultException(-1071607563);
            }
        }
    }
}
