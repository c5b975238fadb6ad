/*
 * Reads a file, checks its properties and rows, and writes each row to a valid, an invalid or an
 * error output of an SSIS data flow. At design time SetupComponent creates the custom properties
 * and the three outputs, and InsertExternalMetadataColumnAt adds paired external and output
 * columns, each tagged with a file position. Before execution SetupForExecute caches two things:
 * the column definitions converted from external metadata, and the buffer position of each
 * valid-output column. PrimeOutput then checks the file's properties, wraps the attached buffers
 * in one receiver and hands that receiver to a file gateway, which validates and routes the rows.
 * The settings getters reread their custom property on every call and fall back to a default.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Security.AccessControl;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.Components.Sources.FileGateway.OutputColumnConverters;
using GarbeNix.TaskFactory.FileGateway;
using GarbeNix.TaskFactory.FileGateway.ColumnDefinitions;
using GarbeNix.TaskFactory.FileGateway.FileGateways;
using GarbeNix.TaskFactory.FileGateway.FileProperties;
using GarbeNix.TaskFactory.FileGateway.OutputReceivers;
using Microsoft.SqlServer.Dts.Pipeline;
using GarbeNix.TaskFactory;
using GarbeNix.TaskFactory.Components;

namespace GarbeNix.TaskFactory.Components.Sources.FileGateway
{
    /// <summary>
    /// Source component with no inputs: Validate rejects any input and requires exactly three
    /// outputs, in the order valid, invalid, error, as SetupComponent creates them.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    [DtsPipelineComponent(DisplayName = "TF File Gateway Source",
        ComponentType = ComponentType.Transform,
        IconResource = "GarbeNix.TaskFactory.Components.Resources.FileGatewaySource.ico",
        LocalizationType = typeof(FileGatewaySource),
        UITypeName = "GarbeNix.TaskFactory.Components.UI.Sources.FileGateway.FileGatewaySourceUI, " +
                     "GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39")]
    [System.Runtime.InteropServices.ComVisible(false)]
    public class FileGatewaySource : ComponentBase
    {
        /// <summary>
        /// Comes from the iterator in BuildColumnDefinitions, so each enumeration converts the
        /// metadata columns again rather than reading a stored list.
        /// </summary>
        private IEnumerable<ColumnDefinition> _columnDefinitions;
        /// <summary>
        /// Buffer position of every valid-output column, filled once in SetupForExecute and passed
        /// to the receiver in PrimeOutput.
        /// </summary>
        private IEnumerable<ColumnInfo> _columnInfos;

        /// <summary>
        /// Both caches must be set here, because GetFileGateway and PrimeOutput read them without
        /// null checks.
        /// </summary>
        protected override void SetupForExecute() {
            _columnDefinitions = BuildColumnDefinitions();
            _columnInfos = BuildColumnsList();
        }

        private IEnumerable<ColumnInfo> BuildColumnsList() {
            var columnInfos = new List<ColumnInfo>();
            var outputBuffer = ComponentMetaData.OutputCollection[0];
            foreach (IDTSOutputColumn100 metaDataColumn in outputBuffer.OutputColumnCollection) {
                // The column's position in the buffer is found through its lineage ID, since
                // buffer order need not match the order of the metadata collection.
                int column = BufferManager.FindColumnByLineageID(outputBuffer.Buffer, metaDataColumn.LineageID);
                columnInfos.Add(new ColumnInfo(metaDataColumn.ID, metaDataColumn.Name, column,
                                               metaDataColumn.DataType, metaDataColumn.LineageID));
            }
            return columnInfos;
        }

        public GarbeNix.TaskFactory.FileGateway.FileType FileType {
            get {
                // Stored as an int; the fallback is Csv.
                int data = GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "File Type", (int)FileType.Csv);
                return (FileType)data;
            }
        }

        public DTSRowDisposition InvalidRowDisposition {
            get {
                // The fallback is to redirect invalid rows.
                var value = GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Invalid Row Disposition", (int)DTSRowDisposition.RD_RedirectRow);
                return (DTSRowDisposition)value;
            }
        }

        /// <summary>
        /// An empty path makes Validate ask for new metadata.
        /// </summary>
        public string SourceFile {
            get { return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Source File", string.Empty); }
        }

        public string FileReaderSettings {
            get { return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "File Reader Settings", string.Empty); }
        }

        /// <summary>
        /// Empty means ValidateFileProperties skips the file-level checks.
        /// </summary>
        public string FilePropertiesValidationRules {
            get { return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "File Properties Validation Rules", string.Empty); }
        }

        public string RowValidationRules {
            get { return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Row Validation Rules", string.Empty); }
        }

        /// <summary>
        /// Each valid-output column is matched to its external metadata column by
        /// ExternalMetadataColumnID and converted into a file column definition, which picks up the
        /// Index custom property set when the column was inserted.
        /// </summary>
        private IEnumerable<ColumnDefinition> BuildColumnDefinitions() {
            IOutputColumnConverter converter = GetInputConverter(FileType);
            foreach (IDTSOutputColumn100 outputTableColumn in ComponentMetaData.OutputCollection[0].OutputColumnCollection) {
                IDTSExternalMetadataColumn100 externalMetadataColumn =
                    ComponentMetaData.OutputCollection[0].ExternalMetadataColumnCollection.GetObjectByID(
                        outputTableColumn.ExternalMetadataColumnID);
                yield return converter.ConvertColumnToDefinition(externalMetadataColumn);
            }
        }

        private IOutputColumnConverter GetInputConverter(FileType type) {
            return new CsvOutputColumnConverter(); 
        }

        protected override string InitialName {
            get { return "TF File Gateway Source"; }
        }

        protected override string InitialDescription {
            get { return "Used to validate the rows of a file before sending them to the output"; }
        }

        /// <summary>
        /// Validate depends on the state set here: dispositions enabled, no inputs and exactly
        /// three outputs.
        /// </summary>
        protected override void SetupComponent() {
            ComponentMetaData.UsesDispositions = true;
            ComponentMetaData.Description = "TF File Gateway Source";
            ComponentMetaData.ContactInfo = "TF File Gateway Source;Example Vendor, Inc; Task Factory (c) 2009 - 2016 Example Vendor, Inc; http://www.vendor.example;support@vendor.example";

            CreateCustomProperties();
          
            // Index 0 is the valid output; PrimeOutput treats buffers[0] as this output.
            ComponentMetaData.OutputCollection.New();
            ComponentMetaData.OutputCollection[0].Name = "File Gateway Source Valid Output";
            ComponentMetaData.OutputCollection[0].ExternalMetadataColumnCollection.IsUsed = true;
            ComponentMetaData.OutputCollection[0].ErrorRowDisposition = DTSRowDisposition.RD_IgnoreFailure;

            ComponentMetaData.OutputCollection.New();
            ComponentMetaData.OutputCollection[1].Name = "File Gateway Source Invalid Output";
            ComponentMetaData.OutputCollection[1].ExternalMetadataColumnCollection.IsUsed = true;
            ComponentMetaData.OutputCollection[1].ErrorRowDisposition = DTSRowDisposition.RD_IgnoreFailure;

            ComponentMetaData.ValidateExternalMetadata = false;

            AddErrorOutput("File Gateway Source Error Output", 0, 0);
            // The error output is reached as index 2. Its ErrorDescription column holds Unicode
            // text of up to 1024 characters, and GetErrorDescriptionBufferIndex locates it by that
            // name.
            IDTSOutputColumn100 outputColumn = ComponentMetaData.OutputCollection[2].OutputColumnCollection.New();
            outputColumn.Name = "ErrorDescription";
            outputColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);
        }

        /// <summary>
        /// The getters above read these back by the same names; the two enum properties also store
        /// the enum's type name.
        /// </summary>
        private void CreateCustomProperties() {
            CreateCustomProperty("Source File", "The path to the file to be processed", string.Empty, string.Empty, true);
            CreateCustomProperty("File Type", "The type of file to be processed", FileType.Csv,
                                         typeof (FileType).AssemblyQualifiedName, true);
            CreateCustomProperty("File Properties Validation Rules", "Serialized validation rules for the file properties",
                                         string.Empty, string.Empty, true);
            CreateCustomProperty("Row Validation Rules", "Serialized validation rules for the rows", string.Empty, string.Empty, true);
            CreateCustomProperty("File Reader Settings", "Serialized reader settings for the file", string.Empty, string.Empty, true);
            CreateCustomProperty("Invalid Row Disposition", "The disposition to use when an invalid row is detected",
                                         DTSRowDisposition.RD_RedirectRow,
                                         typeof (DTSRowDisposition).AssemblyQualifiedName, true);
        }

        /// <summary>
        /// Appends a column to the external metadata of the output with ID iID, plus a matching
        /// output column; both are named NewColumn with type DT_WSTR and length 50, whatever
        /// position and name are requested.
        /// </summary>
        public override IDTSExternalMetadataColumn100 InsertExternalMetadataColumnAt(int iID,
                                                                                     int iExternalMetadataColumnIndex,
                                                                                     string strName, string strDescription) {

            IDTSExternalMetadataColumn100 newColumn = 
                ComponentMetaData.OutputCollection.GetObjectByID(iID).ExternalMetadataColumnCollection.New();

            newColumn.Name = "NewColumn";
            newColumn.DataType = DataType.DT_WSTR;
            newColumn.Length = 50;

            IDTSOutputColumn100 outputColumn = ComponentMetaData.OutputCollection.GetObjectByID(iID).OutputColumnCollection.New();
            outputColumn.Name = "NewColumn";
            outputColumn.SetDataTypeProperties(DataType.DT_WSTR, 50, 0, 0, 0);
            // This link is what lets BuildColumnDefinitions find the external column and its
            // Index.
            outputColumn.ExternalMetadataColumnID = newColumn.ID;

            IDTSCustomProperty100 customProp = newColumn.CustomPropertyCollection.New();
            customProp.Name = "Index";
            // Index is the new column's zero-based position, counted after New(). With three
            // existing columns Count becomes 4, so Index is 3; CsvOutputColumnConverter reads it
            // as the file column position.
            customProp.Value = ComponentMetaData.OutputCollection.GetObjectByID(iID).ExternalMetadataColumnCollection.Count - 1;
            return newColumn;
        }

        public override void SetExternalMetadataColumnDataTypeProperties(int iID, int iExternalMetadataColumnID,
                                                                         DataType eDataType, int iLength, int iPrecision,
                                                                         int iScale, int iCodePage) {
            base.SetExternalMetadataColumnDataTypeProperties(iID, iExternalMetadataColumnID, eDataType, iLength, iPrecision, iScale,
                                                             iCodePage);
        }

        /// <summary>
        /// If the metadata rejects the new type, the error is fired, the previous type, length,
        /// precision, scale and code page are restored, and the exception is rethrown so the caller
        /// still sees the failure.
        /// </summary>
        public override void SetOutputColumnDataTypeProperties(int iOutputID, int iOutputColumnID, DataType eDataType, int iLength,
                                                               int iPrecision, int iScale, int iCodePage) {
            IDTSOutput100 output = ComponentMetaData.OutputCollection.GetObjectByID(iOutputID);
            if (output == null) {
                throw new System.Runtime.InteropServices.COMException("Unable to find Output.");
            }

            IDTSOutputColumn100 outputColumn = output.OutputColumnCollection.GetObjectByID(iOutputColumnID);
            if (outputColumn == null) {
                throw new System.Runtime.InteropServices.COMException("Unable to find Output Column.");
            }

            // Captured before the change so the catch block can roll back to these values.
            DataType oldDataType = outputColumn.DataType;
            int oldLength = outputColumn.Length;
            int oldPrecision = outputColumn.Precision;
            int oldScale = outputColumn.Scale;

            int oldCodePage = outputColumn.CodePage;
            try {
                outputColumn.SetDataTypeProperties(eDataType, iLength, iPrecision, iScale, iCodePage);
            } catch (System.Runtime.InteropServices.COMException ex) {
                bool cancel;
                ErrorSupport.FireError(ex.ErrorCode, out cancel);
                outputColumn.SetDataTypeProperties(oldDataType, oldLength, oldPrecision, oldScale, oldCodePage);
                throw;
            }
        }

        /// <summary>
        /// Checks run in order and the first failure decides the result: license, base validation,
        /// component shape, columns, dispositions and source file.
        /// </summary>
        public override DTSValidationStatus Validate() {
            Licensing.CheckLicense("IsFileGatewaySourceEnabled");
            // A corrupt result from the base is returned at once; any other base result is not
            // kept, so the method can still end with VS_ISVALID.
            DTSValidationStatus validationStatus = base.Validate();
            if (validationStatus == DTSValidationStatus.VS_ISCORRUPT) {
                return validationStatus;
            }

            if (ComponentMetaData.InputCollection.Count != 0) {
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            // Three outputs are expected: valid, invalid and error, as built in SetupComponent.
            if (ComponentMetaData.OutputCollection.Count != 3) {
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            // With no valid-output columns there is nothing to map, so new metadata is requested
            // rather than corruption reported.
            if (ComponentMetaData.OutputCollection[0].OutputColumnCollection.Count == 0) {
                bool cancel = false;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "No output columns have been defined.");
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            if (!(ComponentMetaData.UsesDispositions)) {
                bool cancel;
                ErrorSupport.FireError(-1073450961, out cancel);
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            // An empty source path also asks for new metadata rather than reporting corruption.
            if (GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Source File", string.Empty) == string.Empty) {
                bool cancel = false;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "Source file has been been defined.");
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            return DTSValidationStatus.VS_ISVALID;
        }

        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType) {
        }

        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType) {
        }

        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer) {
        }

        /// <summary>
        /// Runs the file-level checks before any row is read. With no rules stored, it returns
        /// without loading the file's properties.
        /// </summary>
        private void ValidateFileProperties() {

            if (String.IsNullOrEmpty(FilePropertiesValidationRules)) {
                return;
            }

            // The factory picks a properties reader for the file type; LoadProperties must run
            // before the validator inspects the properties.
            FilePropertiesBase fileProperties = FileGatewayFactory.GetFileProperties(FileType, SourceFile, FileReaderSettings, FilePropertiesValidationRules);
            fileProperties.LoadProperties();
            FilePropertiesValidator propertyValidator = new FilePropertiesValidator(FilePropertiesValidationRules);
            if (propertyValidator.ValidateFile(fileProperties)) {
                return;
            }

            // On failure two errors are fired, and the HRESULT exception ends PrimeOutput before
            // any row reaches a buffer.
            bool cancel;
            ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "File Validation Failed When Checking File Properties");
            ErrorSupport.FireErrorWithArgs(-1071607563, out cancel, ComponentMetaData.IdentificationString);
            throw new PipelineComponentHResultException(-1071607563);
            
        }

        /// <summary>
        /// buffers[0] is taken as the valid output; a missing or null first buffer means nothing is
        /// produced.
        /// </summary>
        public override void PrimeOutput(int outputs, int[] outputIDs, PipelineBuffer[] buffers) {
            if (outputIDs == null) {
                throw new ArgumentNullException("outputIDs");
            }
            if (buffers == null) {
                throw new ArgumentNullException("buffers");
            }

            if (buffers.Length < 1) {
                return;
            }
            var buffer = buffers[0];
            if (buffer == null) {
                return;
            }

            // File properties are checked first, so a failed check throws before the receiver or
            // gateway is built.
            ValidateFileProperties();
            PipelineBufferWrapper errorReceiver = null;
            PipelineBufferWrapper invalidReceiver = null;
            int errorColumnIndex = -1;
            // With two buffers, the attached flags decide whether buffers[1] is wrapped as the
            // invalid receiver or as the error receiver. The ErrorDescription position is found
            // only for an error receiver and stays -1 otherwise.
            if (buffers.Length == 2) {
                if (ComponentMetaData.OutputCollection[1].IsAttached) {
                    invalidReceiver = new PipelineBufferWrapper(buffers[1]);
                }
                if (ComponentMetaData.OutputCollection[2].IsAttached) {
                    errorReceiver = new PipelineBufferWrapper(buffers[1]);
                    errorColumnIndex = GetErrorDescriptionBufferIndex(buffers[1]);
                }
            }
            // With three buffers, the invalid and error outputs take buffers[1] and buffers[2] in
            // output order.
            if (buffers.Length == 3) {
                invalidReceiver = new PipelineBufferWrapper(buffers[1]);
                errorReceiver = new PipelineBufferWrapper(buffers[2]);
                errorColumnIndex = GetErrorDescriptionBufferIndex(buffers[2]);
            }
            var validReceiver = new PipelineBufferWrapper(buffer);            
            // Passes the valid output's ErrorRowDisposition and the Invalid Row Disposition
            // property, along with the error output's ID.
            BufferOutputReceiver bufferReceiver = new BufferOutputReceiver(validReceiver, errorReceiver, invalidReceiver, errorColumnIndex, ComponentMetaData.OutputCollection[2].ID, ComponentMetaData.OutputCollection[0].ErrorRowDisposition, InvalidRowDisposition, _columnInfos);
            // The gateway reads and validates the rows through bufferReceiver. Close runs only
            // after ValidateRows returns and is skipped if it throws.
            IFileGateway fileRowBatchValidator = GetFileGateway();
            fileRowBatchValidator.ValidateRows(bufferReceiver);
            bufferReceiver.Close();
        }

        /// <summary>
        /// Only Csv has a gateway; any other FileType value, including an out-of-range int stored
        /// in the property, throws ApplicationException.
        /// </summary>
        private IFileGateway GetFileGateway() {
            switch (FileType) {
                case FileType.Csv:
                    // The Select is lazy, so each definition is cast to CsvColumnDefinition only
                    // when the gateway enumerates it.
                    return new CsvFileGateway(SourceFile, _columnDefinitions.Select(x => (CsvColumnDefinition) x),
                                              FileReaderSettings,
                                              RowValidationRules);
                default:
                    throw new ApplicationException("Invalid FileType set. Cannot create the File Gateway object");
            }
        }

        /// <summary>
        /// Returns the ErrorDescription column's buffer position, or -1 when the buffer is null or
        /// the lookup throws, for example when the column is missing. The passed buffer is only
        /// null-checked; the lookup uses the error output's buffer from metadata.
        /// </summary>
        private int GetErrorDescriptionBufferIndex(PipelineBuffer errorBuffer) {
            int column = -1;
            if (errorBuffer == null) {
                return column;
            }
            try {
                column = BufferManager.FindColumnByLineageID(ComponentMetaData.OutputCollection[2].Buffer,
                                                               ComponentMetaData.OutputCollection[2].OutputColumnCollection[
                                                                   "ErrorDescription"].LineageID);

                return column;
            } catch {
            }
            return column;
        }

        protected override void FinalizeInput(int inputId) {
        }
        
        protected override void UpgradeComponent(int version) {
        }
    }
}
