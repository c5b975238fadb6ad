/*
 * Acts as a data flow source that reads one file, checks the file and its rows against serialized
 * rules, and routes rows to three outputs: valid (index 0), invalid (index 1) and error (index 2,
 * with an ErrorDescription column). At design time SetupComponent creates the custom properties
 * and the outputs, and Validate enforces that layout. At run time SetupForExecute caches column
 * definitions and buffer positions from output 0. PrimeOutput then hands these to the file gateway
 * and the output receiver. PrimeOutput first checks the file properties, then wraps the attached
 * buffers, lets the gateway read the file and route its rows, and closes the receiver.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using GarbeNix.TaskFactory.FileGateway.ColumnDefinitions;
using GarbeNix.TaskFactory.FileGateway;
using GarbeNix.TaskFactory.FileGateway.FileGateways;
using GarbeNix.TaskFactory.FileGateway.FileProperties;
using GarbeNix.TaskFactory.Components.Sources.FileGateway.OutputColumnConverters;
using GarbeNix.TaskFactory.FileGateway.OutputReceivers;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace GarbeNix.TaskFactory.Components.Sources.FileGateway
{
    /// <summary>
    /// Registers the class with the pipeline as a source adapter, with a display name, an icon and
    /// a designer UI type held in a separate assembly.
    /// </summary>
    [
    EditorBrowsable(EditorBrowsableState.Never)
    , ComVisible(false)
    , DtsPipelineComponent
        (
            UITypeName = "GarbeNix.TaskFactory.Components.UI.Sources.FileGateway.FileGatewaySourceUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
            DisplayName = "TF File Gateway Source",
            LocalizationType = typeof(FileGatewaySource),
            ComponentType = Microsoft.SqlServer.Dts.Pipeline.ComponentType.SourceAdapter,
            IconResource = "GarbeNix.TaskFactory.Components.Resources.FileGatewaySource.ico"
        )
    ]
    public class FileGatewaySource : ComponentBase
    {

        /// <summary>
        /// Column definitions for output 0, built by the iterator in GetColumnDefinitions. Nothing
        /// is converted until the sequence is enumerated, and each enumeration runs the conversion
        /// again.
        /// </summary>
        private IEnumerable<ColumnDefinition> _columns;
        /// <summary>
        /// Buffer positions of output 0's columns, found by lineage ID. Set in SetupForExecute and
        /// passed to the output receiver in PrimeOutput.
        /// </summary>
        private IEnumerable<ColumnInfo> _columnMapping;

        public FileGatewaySource()
            : base()
        {
        }


        /// <summary>
        /// Fills both cached fields before PrimeOutput runs. PrimeOutput and GetFileGateway read
        /// them, so they rely on this having run first.
        /// </summary>
        protected override void SetupForExecute()
        {
            _columns = GetColumnDefinitions();
            _columnMapping = GetColumnMappings();
        }

        /// <summary>
        /// Builds the list eagerly. For each output column of output 0 it records the ID, name,
        /// data type and lineage ID, plus the buffer column index that BufferManager reports for
        /// that lineage ID in the output's buffer. A column's buffer index need not match its
        /// position in the collection, which is why it is looked up rather than counted.
        /// </summary>
        private IEnumerable<ColumnInfo> GetColumnMappings()
        {
            List<ColumnInfo> _columnInfo = new List<ColumnInfo>();
            IDTSOutput100 output = ComponentMetaData.OutputCollection[0];
            foreach (IDTSOutputColumn100 outputColumn in output.OutputColumnCollection)
            {
                int bufferColumnIndex = BufferManager.FindColumnByLineageID(output.Buffer, outputColumn.LineageID);
                _columnInfo.Add(new ColumnInfo(outputColumn.ID, outputColumn.Name, bufferColumnIndex, outputColumn.DataType, outputColumn.LineageID));
            }

            return _columnInfo;
        }

        /// <summary>
        /// Stored as an int custom property and cast back to FileType. Csv is passed as the default
        /// value.
        /// </summary>
        public FileType FileType
        {
            get
            {
                return (FileType)GetCustomPropertyValueInCollection<int>(ComponentMetaData.CustomPropertyCollection, "File Type", (int)FileType.Csv);
            }
        }
        /// <summary>
        /// Read on every access, with RD_RedirectRow passed as the default. PrimeOutput hands this
        /// value to the output receiver.
        /// </summary>
        public DTSRowDisposition InvalidRowDisposition
        {
            get
            {
                return (DTSRowDisposition)GetCustomPropertyValueInCollection<int>(ComponentMetaData.CustomPropertyCollection, "Invalid Row Disposition", (int)DTSRowDisposition.RD_RedirectRow);
            }
        }

        /// <summary>
        /// Empty by default, and Validate reports the component as broken while it stays empty.
        /// </summary>
        public string SourceFile
        {
            get
            {
                return GetCustomPropertyValueInCollection<String>(ComponentMetaData.CustomPropertyCollection, "Source File", String.Empty);
            }
        }

        /// <summary>
        /// Serialized reader settings, passed both to the file properties factory and to the CSV
        /// gateway.
        /// </summary>
        public string FileReaderSettings
        {
            get
            {
                return GetCustomPropertyValueInCollection<string>(ComponentMetaData.CustomPropertyCollection, "File Reader Settings", string.Empty);
            }

        }

        /// <summary>
        /// When this is empty, ValidateFileProperties skips the file-level check entirely.
        /// </summary>
        public string FilePropertiesValidationRules
        {
            get
            {
                return GetCustomPropertyValueInCollection<string>(ComponentMetaData.CustomPropertyCollection, "File Properties Validation Rules", string.Empty);
            }
        }

        /// <summary>
        /// Serialized row rules handed to the CSV gateway in GetFileGateway.
        /// </summary>
        public string RowValidationRules
        {
            get
            {
                return GetCustomPropertyValueInCollection<String>(ComponentMetaData.CustomPropertyCollection, "Row Validation Rules", String.Empty);
            }
        }

        /// <summary>
        /// Because it uses yield return, the body runs only when the sequence is enumerated, and
        /// that includes reading FileType and creating the converter. Each output column of output
        /// 0 is paired with its external metadata column through ExternalMetadataColumnID. Only
        /// that external column is given to the converter.
        /// </summary>
        private IEnumerable<ColumnDefinition> GetColumnDefinitions()
        {
            var outputColumnConverter = GetOutputColumnConverter(FileType);

            // get the output columns
            IDTSOutput100 output = ComponentMetaData.OutputCollection[0];
            foreach (IDTSOutputColumn100 outputColumn in output.OutputColumnCollection)
            {
                IDTSExternalMetadataColumn100 externalColumn = ComponentMetaData.OutputCollection[0].ExternalMetadataColumnCollection.GetObjectByID(outputColumn.ExternalMetadataColumnID);

                yield return outputColumnConverter.ConvertColumnToDefinition(externalColumn);
            }
        }

        /// <summary>
        /// Returns a CSV converter whatever file type is passed.
        /// </summary>
        private IOutputColumnConverter GetOutputColumnConverter(FileType fileType)
        {
            return new OutputColumnConverters.CsvOutputColumnConverter();
        }

        /// <summary>
        /// Name and description supplied for a newly created instance of the component.
        /// </summary>
        protected override string InitialName { get { return "TF File Gateway Source"; } }
        protected override string InitialDescription { get { return "Used to validate the rows of a file before sending them to the output"; } }

        /// <summary>
        /// Builds the design-time layout that Validate and PrimeOutput depend on. The outputs must
        /// end up at indices 0 (valid), 1 (invalid) and 2 (error), in that order of creation.
        /// </summary>
        protected override void SetupComponent()
        {
            // Validate rejects the component as corrupt if this is false.
            ComponentMetaData.UsesDispositions = true;
            ComponentMetaData.Description = "TF File Gateway Source";
            ComponentMetaData.ContactInfo = "TF File Gateway Source;Example Software, Inc; Task Factory (c) 2009 - 2017 Example Software, Inc; http://www.vendor.example;support@vendor.example";

            setupCustomProperties();





            // add an output
            ComponentMetaData.OutputCollection.New();
            // Output 0 carries the rows that pass. Its columns drive both the column definitions
            // and the buffer mappings.
            ComponentMetaData.OutputCollection[0].Name = "File Gateway Source Valid Output";
            ComponentMetaData.OutputCollection[0].ExternalMetadataColumnCollection.IsUsed = true;
            // Row failures on this output are routed by the receiver in PrimeOutput, which is given
            // this setting.
            ComponentMetaData.OutputCollection[0].ErrorRowDisposition = DTSRowDisposition.RD_IgnoreFailure;


            // add the invalid output
            ComponentMetaData.OutputCollection.New();
            ComponentMetaData.OutputCollection[1].Name = "File Gateway Source Invalid Output";
            ComponentMetaData.OutputCollection[1].ExternalMetadataColumnCollection.IsUsed = true;
            ComponentMetaData.OutputCollection[1].ErrorRowDisposition = DTSRowDisposition.RD_IgnoreFailure;

            // Turns off validation against external metadata, even though both data outputs use
            // external metadata columns.
            ComponentMetaData.ValidateExternalMetadata = false;

            // Called after the two data outputs so the error output lands at index 2, which the
            // next line and GetDescriptionColumnIndex index directly.
            AddErrorOutput("File Gateway Source Error Output", 0, 0);

            // The ErrorDescription column is found by this exact name at run time. It holds up to
            // 1024 Unicode characters.
            IDTSOutputColumn100 errDescCol = ComponentMetaData.OutputCollection[2].OutputColumnCollection.New();
            errDescCol.Name = "ErrorDescription";
            errDescCol.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, 1024, 0, 0, 0);


        }

        /// <summary>
        /// Each property name here must exactly match the string its getter and Validate read,
        /// since values are looked up by name.
        /// </summary>
        private void setupCustomProperties()
        {
            //
            // Create all the component's custom properties
            //

            // Source File
            CreateCustomProperty<string>("Source File",
                    "The path to the file to be processed",
                    String.Empty,
                    String.Empty,
                    true);

            // File Type (defines the type of File to expect -- CSV, Excel, XML, etc)
            CreateCustomProperty<FileType>("File Type",
                "The type of file to be processed",
                FileType.Csv,
                typeof(FileType).AssemblyQualifiedName,
                true);

            // File Properties Validation Rules (serialized FileValidationRule that defines the rules for validating the file itself)
            CreateCustomProperty<string>("File Properties Validation Rules",
                "Serialized validation rules for the file properties",
                String.Empty,
                String.Empty,
                true);

            // Row Validation Rules (serialized rules passed to the CSV gateway for the rows)
            CreateCustomProperty<string>("Row Validation Rules",
                "Serialized validation rules for the rows",
                String.Empty,
                String.Empty,
                true);

            // Reader Settings (serialized values needed to open the specific filetype)
            CreateCustomProperty<string>("File Reader Settings",
                "Serialized reader settings for the file",
                String.Empty,
                String.Empty,
                true);

            // Invalid Row Disposition (defines actions when reading invalid rows from a file
            CreateCustomProperty<DTSRowDisposition>("Invalid Row Disposition",
                "The disposition to use when an invalid row is detected",
                DTSRowDisposition.RD_RedirectRow,
                typeof(DTSRowDisposition).AssemblyQualifiedName,
                true);

        }

        /// <summary>
        /// Every new column is added in pairs: one external metadata column and one matching output
        /// column, both DT_WSTR of length 50. The external column's "Index" property is its
        /// zero-based position, counted after it was added. For example, adding to a collection
        /// that already has 3 columns gives Index 3.
        /// </summary>
        public override IDTSExternalMetadataColumn100 InsertExternalMetadataColumnAt(int iID, int iExternalMetadataColumnIndex, string strName, string strDescription)
        {

            // Both collections are reached through the same output ID, so the new external column
            // and its output column belong to the same output.
            IDTSExternalMetadataColumn100 externalMetadataColumn = ComponentMetaData.OutputCollection.GetObjectByID(iID).ExternalMetadataColumnCollection.New();

            externalMetadataColumn.Name = "NewColumn";
            externalMetadataColumn.DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR;
            externalMetadataColumn.Length = 50;

            IDTSOutputColumn100 column = ComponentMetaData.OutputCollection.GetObjectByID(iID).OutputColumnCollection.New();
            column.Name = "NewColumn";
            // This link is how GetColumnDefinitions finds the external column behind each output
            // column.
            column.ExternalMetadataColumnID = externalMetadataColumn.ID;
            column.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, 50, 0, 0, 0);

            var prop = externalMetadataColumn.CustomPropertyCollection.New();
            prop.Name = "Index";
            prop.Value = ComponentMetaData.OutputCollection.GetObjectByID(iID).ExternalMetadataColumnCollection.Count - 1;


            return externalMetadataColumn;
        }

        /// <summary>
        /// Defers entirely to the base class and adds no checks of its own for external columns.
        /// </summary>
        public override void SetExternalMetadataColumnDataTypeProperties(int iID, int iExternalMetadataColumnID, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType eDataType, int iLength, int iPrecision, int iScale, int iCodePage)
        {
            base.SetExternalMetadataColumnDataTypeProperties(iID, iExternalMetadataColumnID, eDataType, iLength, iPrecision, iScale, iCodePage);
        }


        /// <summary>
        /// Changes a column's type properties, and if the change fails, puts back the previous
        /// settings before passing the error on.
        /// </summary>
        public override void SetOutputColumnDataTypeProperties(int iOutputID, int iOutputColumnID, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType eDataType, int iLength, int iPrecision, int iScale, int iCodePage)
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

            // The current settings are saved first so that a rejected change can be rolled back.
            Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType oldDataType = outputColumn.DataType;
            int oldLength = outputColumn.Length;
            int oldPrecision = outputColumn.Precision;
            int oldScale = outputColumn.Scale;
            int oldCodePage = outputColumn.CodePage;

            try
            {
                outputColumn.SetDataTypeProperties(eDataType, iLength, iPrecision, iScale, iCodePage);
            }
            catch (System.Runtime.InteropServices.COMException ex)
            {
                bool cancel;
                // The error is reported with the COM error code. The old settings are then
                // restored and the exception is rethrown, so the caller still sees the failure.
                this.ErrorSupport.FireError(ex.ErrorCode, out cancel);
                outputColumn.SetDataTypeProperties(oldDataType, oldLength, oldPrecision, oldScale, oldCodePage);
                throw;
            }
        }

        /// <summary>
        /// Checks run in order and stop at the first failure. Structural problems return
        /// VS_ISCORRUPT, while a missing output column or an empty source file returns VS_ISBROKEN.
        /// </summary>
        public override Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSValidationStatus Validate()
        {
            // The license check comes before any metadata checks.
            Licensing.CheckLicense("IsFileGatewaySourceEnabled");

            var result = base.Validate();

            // Only a corrupt result from the base class ends validation at this point.
            if (result == Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSValidationStatus.VS_ISCORRUPT)
                return result;


            // Source components cannot have any input
            if (ComponentMetaData.InputCollection.Count != 0)
                return Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSValidationStatus.VS_ISCORRUPT;

            // should have valid, invalid, error outputs
            if (ComponentMetaData.OutputCollection.Count != 3)
                return Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSValidationStatus.VS_ISCORRUPT;


            // must have at least one output column
            if (ComponentMetaData.OutputCollection[0].OutputColumnCollection.Count == 0)
            {
                bool cancel = false;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "No output columns have been defined.");
                return DTSValidationStatus.VS_ISBROKEN;
            }


            if (ComponentMetaData.UsesDispositions == false)
            {
                bool cancel;
                ErrorSupport.FireError(-1073450961, out cancel);

                return Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSValidationStatus.VS_ISCORRUPT;
            }

            // Reads the property directly rather than through SourceFile, and fails only on an
            // exactly empty string.
            if (GetCustomPropertyValueInCollection<string>(ComponentMetaData.CustomPropertyCollection, "Source File", string.Empty) == string.Empty)
            {
                bool cancel = false;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "Source file has been been defined.");
                return DTSValidationStatus.VS_ISBROKEN;
            }


            return Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSValidationStatus.VS_ISVALID;
        }

        /// <summary>
        /// The component has no inputs, since Validate rejects any, so the input-side hooks below
        /// have nothing to do.
        /// </summary>
        protected override void PostProcessInputColumn(Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 currentInputColumn, Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSUsageType usageType)
        {
        }

        protected override void ValidateUsageType(Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSVirtualInputColumn100 virtualInputColumn, Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSUsageType usageType)
        {
        }

        /// <summary>
        /// Rows are produced in PrimeOutput, not here.
        /// </summary>
        protected override void ProcessBuffer(int inputId, Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer buffer)
        {

        }

        /// <summary>
        /// Called once from PrimeOutput, before any row is read.
        /// </summary>
        private void ValidateFileProperties()
        {

            if (String.IsNullOrEmpty(FilePropertiesValidationRules))
                return;

            // The factory chooses the property reader from FileType, and the properties are loaded
            // before the validator checks them.
            var fileProperties = FileGatewayFactory.GetFileProperties(FileType, SourceFile, FileReaderSettings, FilePropertiesValidationRules);
            fileProperties.LoadProperties();

            var validator = new FilePropertiesValidator(FilePropertiesValidationRules);

            var passed = validator.ValidateFile(fileProperties);

            // On failure two errors are fired and an HRESULT exception is thrown. This ends
            // PrimeOutput before any buffer is wrapped or any row is sent.
            if (!passed)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "File Validation Failed When Checking File Properties");
                ErrorSupport.FireErrorWithArgs(-1071607563, out cancel, ComponentMetaData.IdentificationString);
                throw new PipelineComponentHResultException(-1071607563);
            }

        }


        /// <summary>
        /// Receives one buffer per attached output, and buffers[0] is taken as the valid output's
        /// buffer.
        /// </summary>
        public override void PrimeOutput(int outputs, int[] outputIDs, PipelineBuffer[] buffers)
        {
            if (null == outputIDs)
            {
                throw new System.ArgumentNullException("outputIDs");
            }

            if (null == buffers)
            {
                throw new System.ArgumentNullException("buffers");
            }
            // With no buffers there is nothing to fill, so the method returns without checking the
            // file.
            if (buffers.Length < 1)
            {
                return;
            }

            PipelineBuffer primaryBuffer = buffers[0];

            // No buffers were created because the component does not have a downstream component 
            if (null == primaryBuffer)
            {
                return;
            }

            // Runs after the buffer checks, so the file is not examined when the valid output has
            // no buffer.
            ValidateFileProperties();

            PipelineBufferWrapper errorBuffer = null;
            PipelineBufferWrapper invalidRowsBuffer = null;
            int DescriptionColumnIndex = -1;


            // With two buffers, the IsAttached flags of outputs 1 and 2 decide how buffers[1] is
            // wrapped.
            if (buffers.Length == 2)
            {
                if (this.ComponentMetaData.OutputCollection[1].IsAttached)
                {
                    invalidRowsBuffer = new PipelineBufferWrapper(buffers[1]);
                }

                if (this.ComponentMetaData.OutputCollection[2].IsAttached)
                {
                    errorBuffer = new PipelineBufferWrapper(buffers[1]);
                    DescriptionColumnIndex = GetDescriptionColumnIndex(buffers[1]);
                }
            }

            // With three buffers, positions 1 and 2 map straight to the invalid and error outputs.
            if (buffers.Length == 3)
            {
                invalidRowsBuffer = new PipelineBufferWrapper(buffers[1]);
                errorBuffer = new PipelineBufferWrapper(buffers[2]);

                DescriptionColumnIndex = GetDescriptionColumnIndex(buffers[2]);

            }

            // The error and invalid buffers stay null when their outputs are not attached. The
            // description index stays -1 when there is no error buffer. The receiver also gets the
            // valid output's ErrorRowDisposition, the Invalid Row Disposition setting and the error
            // output's ID, so it can decide how to route rows.
            BufferOutputReceiver outputReceiver = new BufferOutputReceiver(
                    new PipelineBufferWrapper(primaryBuffer),
                    errorBuffer,
                    invalidRowsBuffer,
                    DescriptionColumnIndex,
                    ComponentMetaData.OutputCollection[2].ID,
                    ComponentMetaData.OutputCollection[0].ErrorRowDisposition,
                    InvalidRowDisposition,
                    _columnMapping
                    );


            // Built from the cached column definitions. An unsupported FileType throws here, after
            // the receiver already exists.
            var gateway = GetFileGateway();

            // this method will open the file, read it all and
            // send the rows to the proper output buffers
            gateway.ValidateRows(outputReceiver);


            // Reached only after ValidateRows returns normally.
            outputReceiver.Close();

        }



        /// <summary>
        /// Only Csv is supported, and any other FileType throws ApplicationException. Each column
        /// definition is cast to CsvColumnDefinition lazily, as the sequence is enumerated.
        /// </summary>
        private IFileGateway GetFileGateway()
        {
            switch (FileType)
            {
                case FileType.Csv:
                    return new CsvFileGateway(SourceFile, _columns.Select(cd => (CsvColumnDefinition)cd), FileReaderSettings, RowValidationRules);

                default:
                    throw new ApplicationException("Invalid FileType set. Cannot create the File Gateway object");

            }
        }

        /// <summary>
        /// Returns -1 when no buffer is passed or when the lookup throws, since every exception is
        /// swallowed. The index comes from output 2's buffer, using the lineage ID of the
        /// ErrorDescription column. The passed buffer only decides whether to look at all.
        /// </summary>
        private int GetDescriptionColumnIndex(PipelineBuffer errorBuffer)
        {
            int index = -1;

            if (errorBuffer == null)
                return index;

            try
            {
                index = BufferManager.FindColumnByLineageID(
                                ComponentMetaData.OutputCollection[2].Buffer,
                                ComponentMetaData.OutputCollection[2].OutputColumnCollection["ErrorDescription"].LineageID
                                );
            }
            catch { }

            return index;
        }

        /// <summary>
        /// Nothing to finalize, because the component has no inputs.
        /// </summary>
        protected override void FinalizeInput(int inputId)
        {
            return;
        }


        /// <summary>
        /// Accepts any stored version without changing the metadata.
        /// </summary>
        protected override void UpgradeComponent(int version)
        {
            return;
        }
    }
}
