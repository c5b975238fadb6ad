/*
 * Runs as an Integration Services data flow transform. It takes one input column marked as holding
 * packed data and turns each of its values into zero or more rows with a delimited, XML or JSON
 * unpacker. Those rows go to a second output, while input rows flow on through the first output,
 * which is synchronous with the input. SetupForExecute must run first: it resolves output ids,
 * buffer indexes and the unpacker chosen by the 'Packed Data Format' property. PrimeOutput then
 * captures the unpacked output's buffer, ProcessBuffer fills it row by row, and FinalizeInput
 * closes it. Failures follow the input's error row disposition: redirect to the error output, fail
 * the component, or ignore.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data.SqlTypes;
using System.Diagnostics.CodeAnalysis;
using System.Drawing.Text;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Xml;

using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

using GarbeNix.TaskFactory.ConnectionManagers;
using GarbeNix.TaskFactory.ConnectionManagers.UI;

using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Configuration;


namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData
{
    /// <summary>
    /// UpgradeComponent reads CurrentVersion back from this attribute and brings older saved
    /// metadata up to that number.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [DtsPipelineComponent(
        DisplayName = "TF Unpack Data Transform",
        Description = "Unpacks data from large column types and files and sends the data out of the second output.",
        UITypeName = "GarbeNix.TaskFactory.Components.UI.Transforms.UnpackData.UnpackedDataTransformUI,GarbeNix.TaskFactory.Components120.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39",
        CurrentVersion = 3,
        IconResource = "GarbeNix.TaskFactory.Components.Resources.UnpackColumns.ico",
        ComponentType = ComponentType.Transform)]
    public class UnpackDataTransform : ComponentBase
    {
        #region Variables

        /// <summary>
        /// Built in SetupForExecute from the configuration for the selected format; ProcessBuffer
        /// calls it once per input row.
        /// </summary>
        private IUnpacker _unpacker;
        /// <summary>
        /// Position of the packed column in the input buffer, resolved in SetupForExecute; -1 until
        /// then.
        /// </summary>
        private int _packedDataColumnBufferIndex = -1;


        /// <summary>
        /// Buffer of the unpacked output, handed over by PrimeOutput. It stays null if that output
        /// was not primed, and FinalizeInput then skips closing it.
        /// </summary>
        private PipelineBuffer _unpackedBuffer = null;

        /// <summary>
        /// Id of the unpacked output, set in SetupForExecute and matched in PrimeOutput to pick the
        /// right buffer.
        /// </summary>
        private int _unpackedOutputId = -1;

        /// <summary>
        /// Positions in the output collection follow the order SetupComponent creates them in: 0 is
        /// the pass-through output, 1 the unpacked output, 2 the error output.
        /// </summary>
        private const int UnpackedOutputIndex = 1;
        private const int ErrorOutputIndex = 2;

        /// <summary>
        /// Maps each key of an unpacked row to its column index in the unpacked buffer.
        /// </summary>
        private Dictionary<string, int> _bufferIndexes;
        /// <summary>
        /// Index of the ErrorDescription column in the input buffer. It stays -1 if the lookup
        /// fails, and the description is then not written on redirect.
        /// </summary>
        private int _errorDescriptionIndex = -1;
        /// <summary>
        /// The key is a column index in the unpacked buffer. The value is the index in the input
        /// buffer of the column whose value is copied into every unpacked row.
        /// </summary>
        private Dictionary<int, int> _includedInputIndexes;

        /// <summary>
        /// Copied from the input in SetupForExecute and used by HandleBufferException to decide how
        /// a failure is treated.
        /// </summary>
        private DTSRowDisposition _errorRowDisposition = DTSRowDisposition.RD_NotUsed;
        /// <summary>
        /// Passed to DirectErrorRow as the column that caused a redirected row.
        /// </summary>
        private int _packedDataColumnLineageId = 0;
        private int _errorOutputId = -1;

        #endregion

        /// <summary>
        /// Returns the configuration object for the given format, built over the current metadata
        /// and buffer manager; any other format value gives null.
        /// </summary>
        private IUnpackerConfiguration GetUnpackerConfiguration(PackedDataFormatEnum format)
        {
            switch (format)
            {
                case PackedDataFormatEnum.Delimited:
                    return new DelimitedUnpackerConfiguration(ComponentMetaData, BufferManager);
                case PackedDataFormatEnum.Xml:
                    return new XmlUnpackerConfiguration(ComponentMetaData, BufferManager);
                case PackedDataFormatEnum.Json:
                    return new JsonUnpackerConfiguration(ComponentMetaData, BufferManager);
                default:
                    return null;
            }
        }

        #region Methods

        /// <summary>
        /// Checks run in a fixed order and stop at the first failure: exactly one input, at least
        /// one selected input column, a column carrying the packed-data property, the
        /// format-specific settings, valid input columns, and finally that every unpacked output
        /// column tied to an input column can still find it. Setup problems return
        /// VS_NEEDSNEWMETADATA, while broken input columns or a missing mapped column return
        /// VS_ISBROKEN. A corrupt status from the base is returned unchanged.
        /// </summary>
        public override DTSValidationStatus Validate()
        {
            Licensing.CheckLicense("IsUnpackDataTransformEnabled");

            var status = base.Validate();
            if (status != DTSValidationStatus.VS_ISCORRUPT)
            {
                bool fireAgain = false;
                if (ComponentMetaData.InputCollection.Count != 1)
                {
                    ErrorSupport.FireErrorWithArgs(-1073548540, out fireAgain, new object[]
						{
							"Incorrect number of inputs. Only one is allowed"
						});
                    return DTSValidationStatus.VS_NEEDSNEWMETADATA;
                }
                if (ComponentMetaData.InputCollection[0].InputColumnCollection.Count == 0)
                {
                    ErrorSupport.FireErrorWithArgs(-1073548540, out fireAgain, new object[]
						{
							"You must choose a single column that contains the packed data."
						});
                    return DTSValidationStatus.VS_NEEDSNEWMETADATA;
                }

                // Only a property value that is not null counts, and the first such column ends
                // the search.
                bool hasPackedInput = false;
                foreach (
                    IDTSInputColumn100 inputColumn in ComponentMetaData.InputCollection[0].InputColumnCollection)
                {
                    if (GetCustomPropertyValueInCollection(inputColumn.CustomPropertyCollection,
                                                           "Is Packed Data Column", null) != null)
                    {
                        hasPackedInput = true;
                        break;
                    }
                }
                if (!hasPackedInput)
                {
                    ErrorSupport.FireErrorWithArgs(-1073548540, out fireAgain, new object[]
						{
							"You must choose a single column that contains the packed data."
						});
                    return DTSValidationStatus.VS_NEEDSNEWMETADATA;
                }

                // An empty string from the format configuration means its settings are valid; any
                // other text is raised as the error message.
                var validationError = ValidateDesignTimeSettings();
                if (validationError.Length > 0)
                {
                    ErrorSupport.FireErrorWithArgs(-1073548540, out fireAgain, new object[] { validationError });
                    return DTSValidationStatus.VS_NEEDSNEWMETADATA;
                }

                if (!ComponentMetaData.AreInputColumnsValid)
                {
                    return DTSValidationStatus.VS_ISBROKEN;
                }

                // Output columns without an 'Input Column Lineage Id' value come from the unpacked
                // data and are not checked here.
                foreach (IDTSOutputColumn100 column in ComponentMetaData.OutputCollection[UnpackedOutputIndex].OutputColumnCollection)
                {
                    IDTSCustomProperty100 outputCustomProperty = MetadataHelpers.GetCustomPropertyInCollection(column.CustomPropertyCollection, "Input Column Lineage Id");
                    if (MetadataHelpers.DoesPropertyHaveValue(outputCustomProperty))
                    {
                        IDTSInputColumn100 inputColumn = null;
                        try
                        {
                            // The stored id may carry '#' characters, which are stripped before
                            // conversion, so '#42' becomes 42. A conversion failure or a failed
                            // lookup leaves inputColumn null, and the column is then reported as
                            // missing.
                            inputColumn =
                                ComponentMetaData.InputCollection[0].InputColumnCollection.GetInputColumnByLineageID(Convert.ToInt32(outputCustomProperty.Value.ToString().Replace("#", String.Empty)));
                        }
                        catch { }
                        if (inputColumn == null)
                        {

                            ErrorSupport.FireErrorWithArgs(-1073548540, out fireAgain, new object[]
						   {
							   string.Format(CultureInfo.InvariantCulture, 
                               "Input column {0} is missing. Metadata needs to be rebuilt.", column.Name)
						   });
                            return DTSValidationStatus.VS_ISBROKEN;
                        }
                    }
                }

                return DTSValidationStatus.VS_ISVALID;
            }
            return status;
        }

        /// <summary>
        /// Removes unpacked output columns whose mapped input column no longer exists, using the
        /// same lookup as Validate, before the base rebuild runs.
        /// </summary>
        public override void ReinitializeMetaData()
        {
            var columnsToRemove = new List<int>();
            foreach (IDTSOutputColumn100 column in ComponentMetaData.OutputCollection[UnpackedOutputIndex].OutputColumnCollection)
            {
                IDTSCustomProperty100 outputCustomProperty = MetadataHelpers.GetCustomPropertyInCollection(column.CustomPropertyCollection, "Input Column Lineage Id");
                if (MetadataHelpers.DoesPropertyHaveValue(outputCustomProperty))
                {
                    IDTSInputColumn100 inputColumn = null;
                    try
                    {
                        inputColumn =
                            ComponentMetaData.InputCollection[0].InputColumnCollection.GetInputColumnByLineageID(Convert.ToInt32(outputCustomProperty.Value.ToString().Replace("#", String.Empty)));
                    }
                    catch { }
                    if (inputColumn == null)
                    {
                        columnsToRemove.Add(column.LineageID);
                    }
                }
            }
            // Lineage ids are gathered first and removed in a second pass, so the collection is
            // not changed while it is being enumerated.
            foreach (int lineageId in columnsToRemove)
            {
                IDTSOutputColumn100 column =
                    ComponentMetaData.OutputCollection[UnpackedOutputIndex].OutputColumnCollection.GetOutputColumnByLineageID(
                        lineageId);
                ComponentMetaData.OutputCollection[UnpackedOutputIndex].OutputColumnCollection.RemoveObjectByID(column.ID);
            }
            base.ReinitializeMetaData();
        }

        /// <summary>
        /// Reads the 'Packed Data Format' property and returns the matching configuration's
        /// validation text, which is empty when the settings are valid.
        /// </summary>
        private string ValidateDesignTimeSettings()
        {
            var format = (PackedDataFormatEnum)GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Packed Data Format").Value;
            return GetUnpackerConfiguration(format).Validate();
        }

        /// <summary>
        /// The engine passes one buffer per output it primes. Only the buffer whose id matches the
        /// unpacked output is kept, so SetupForExecute must already have set _unpackedOutputId.
        /// </summary>
        public override void PrimeOutput(int outputs, int[] outputIDs, PipelineBuffer[] buffers)
        {
            for (int i = 0; i < outputs; i++)
            {
                if (outputIDs[i] == _unpackedOutputId)
                {
                    _unpackedBuffer = buffers[i];
                }
            }

        }

        /// <summary>
        /// Caches ids, indexes and the unpacker before rows arrive; ProcessBuffer and
        /// HandleBufferException read these fields without checking them.
        /// </summary>
        protected override void SetupForExecute()
        {
            _unpackedOutputId = ComponentMetaData.OutputCollection[1].ID;

            _errorRowDisposition = ComponentMetaData.InputCollection[0].ErrorRowDisposition;
            _errorOutputId = ComponentMetaData.OutputCollection[2].ID;
            try
            {
                // The error output is tied to the input, so its ErrorDescription column is found
                // in the input buffer. If the column is absent, the exception is swallowed and the
                // index stays -1.
                _errorDescriptionIndex = BufferManager.FindColumnByLineageID(
                    ComponentMetaData.InputCollection[0].Buffer,
                    ComponentMetaData.OutputCollection[2].OutputColumnCollection["ErrorDescription"].LineageID);
            }
            catch { }

            var format = (PackedDataFormatEnum)GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Packed Data Format").Value;
            var unpackerConfig = GetUnpackerConfiguration(format);
            _unpacker = unpackerConfig.GetUnpacker();
            _bufferIndexes = unpackerConfig.GetBufferIndexes();
            _includedInputIndexes = unpackerConfig.GetIncludedInputIndexes();

            // Both lookups throw if no input column carries the packed-data property, which stops
            // execution before any row is read.
            _packedDataColumnBufferIndex = GetPackedColumnBufferIndex();
            _packedDataColumnLineageId = GetPackedColumnLineageId();
        }

        /// <summary>
        /// Picks the first input column that has a property named 'Is Packed Data Column', whatever
        /// its value, and returns that column's position in the input buffer.
        /// </summary>
        private int GetPackedColumnBufferIndex()
        {
            var packedInputColumn =
                ComponentMetaData.InputCollection[0].InputColumnCollection.Cast<IDTSInputColumn100>().FirstOrDefault(
                    inputColumn => inputColumn.CustomPropertyCollection.Cast<IDTSCustomProperty100>().Any(property => property.Name == "Is Packed Data Column"));
            if (packedInputColumn == null)
            {
                throw new Exception("Could not find Input Column marked as 'Used For Packed Input'");
            }
            return BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer, packedInputColumn.LineageID);
        }

        /// <summary>
        /// Uses the same selection as GetPackedColumnBufferIndex but returns the column's lineage
        /// id.
        /// </summary>
        private int GetPackedColumnLineageId()
        {
            var packedInputColumn =
                ComponentMetaData.InputCollection[0].InputColumnCollection.Cast<IDTSInputColumn100>().FirstOrDefault(
                    inputColumn => inputColumn.CustomPropertyCollection.Cast<IDTSCustomProperty100>().Any(property => property.Name == "Is Packed Data Column"));
            if (packedInputColumn == null)
            {
                throw new Exception("Could not find Input Column marked as 'Used For Packed Input'");
            }
            return packedInputColumn.LineageID;
        }

        protected override string InitialName
        {
            get
            {
                return "TF Unpack Data Transform";
            }
        }

        protected override string InitialDescription
        {
            get { return "Unpacks data from large column types and files and sends the data out of the second output."; }
        }


        /// <summary>
        /// Applies the requested data type settings to an output column. If the change is rejected
        /// with a COMException, the error is fired and the column's previous type, length,
        /// precision, scale and code page are put back. The exception is then rethrown, so the
        /// caller still sees the failure.
        /// </summary>
        public override void SetOutputColumnDataTypeProperties(int iOutputID, int iOutputColumnID, DataType eDataType,
                                                               int iLength, int iPrecision, int iScale, int iCodePage)
        {
            IDTSOutput100 output = ComponentMetaData.OutputCollection.GetObjectByID(iOutputID);
            if (output == null)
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
                bool fireAgain;
                ErrorSupport.FireError(ex.ErrorCode, out fireAgain);
                column.SetDataTypeProperties(oldDataType, oldLength, oldPrecision, oldScale, oldCodePage);
                throw;
            }
        }

        /// <summary>
        /// Builds the initial metadata. The creation order fixes the output positions that the rest
        /// of the class uses by index: the pass-through output first, the unpacked output second
        /// and the error output third.
        /// </summary>
        protected override void SetupComponent()
        {
            // Lets the input carry an error row disposition, which SetupForExecute later reads.
            ComponentMetaData.UsesDispositions = true;

            IDTSInput100 input = ComponentMetaData.InputCollection.New();
            input.Name = "Input";
            // New components ignore failed rows until another disposition is chosen.
            input.ErrorRowDisposition = DTSRowDisposition.RD_IgnoreFailure;
            input.HasSideEffects = true;
            input.ErrorOrTruncationOperation = "Unpack";

            IDTSOutput100 output = ComponentMetaData.OutputCollection.New();
            output.Name = "Output";
            output.IsErrorOut = false;
            // Only this output is tied to the input. The unpacked output has no synchronous input
            // and receives the rows added in ProcessBuffer.
            output.SynchronousInputID = input.ID;

            IDTSOutput100 unpackedOutput = ComponentMetaData.OutputCollection.New();
            unpackedOutput.Name = "Unpacked Output";
            unpackedOutput.IsErrorOut = false;

           // Defaults to the delimited format; the type converter name lets the property be edited
           // as the enum.
           var format = this.CreateCustomProperty<PackedDataFormatEnum>("Packed Data Format", "The format of the data that will be unpacked", PackedDataFormatEnum.Delimited, string.Empty, true);
           format.TypeConverter = typeof(PackedDataFormatEnum).AssemblyQualifiedName;

            this.CreateCustomProperty("Test Text", "The test text used to test the unpack columns", string.Empty, string.Empty, true);


            // The error output is attached to the input. Its ErrorDescription column, up to 1024
            // wide characters, receives the exception message of redirected rows.
            AddErrorOutput("Error Output", input.ID, 1);
            var errorDescription = ComponentMetaData.OutputCollection[ErrorOutputIndex].OutputColumnCollection.New();
            errorDescription.Name = "ErrorDescription";
            errorDescription.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);
        }

        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
        }

        protected override void ValidateUsageType(
            IDTSVirtualInputColumn100 virtualInputColumn,
            DTSUsageType usageType)
        {
        }

        /// <summary>
        /// For each input row, the packed value is read as text and unpacked into a list of rows; a
        /// null result means no rows. Each unpacked row becomes a new row in the unpacked buffer,
        /// filled from the unpacked values through _bufferIndexes and then with copies of the
        /// included input columns. Example: an input value unpacks to three rows and the second one
        /// fails. Under ignore, rows one and three are kept. Under redirect or fail, row one stays,
        /// row two is removed, the whole input row goes to the outer catch, and row three is never
        /// added.
        /// </summary>
        protected override void ProcessBuffer(
            int inputId,
            PipelineBuffer buffer)
        {
            while (buffer.NextRow())
            {
                try
                {
                    var unpackedData = _unpacker.UnpackData(GetDataFromBuffer(buffer, _packedDataColumnBufferIndex));
                    if (unpackedData == null)
                    {
                        continue;
                    }

                    foreach (var row in unpackedData)
                    {
                        _unpackedBuffer.AddRow();
                        try
                        {
                            foreach (var datum in row)
                            {
                                // A key with no entry in _bufferIndexes throws
                                // KeyNotFoundException, which the catch below handles.
                                if (datum.Value == null)
                                {
                                    _unpackedBuffer.SetNull(_bufferIndexes[datum.Key]);
                                }
                                else
                                {
                                    _unpackedBuffer[_bufferIndexes[datum.Key]] = datum.Value;
                                }
                            }
                            foreach (var column in _includedInputIndexes)
                            {
                                // A null input value becomes null in the unpacked row.
                                if (buffer[column.Value] == null)
                                {
                                    _unpackedBuffer.SetNull(column.Key);
                                }
                                else
                                {
                                    var blobColumn = buffer[column.Value] as BlobColumn;
                                    if (blobColumn != null)
                                    {
                                        // Blob values are copied whole, from offset 0 for the full
                                        // length. A length above Int32.MaxValue makes
                                        // Convert.ToInt32 throw, which the catch below handles.
                                        var blobData = blobColumn.GetBlobData(0, Convert.ToInt32(blobColumn.Length));
                                        _unpackedBuffer.AddBlobData(column.Key, blobData);
                                    }
                                    else
                                        _unpackedBuffer[column.Key] = buffer[column.Value];
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            // Drops the row added above so that a half-filled row is not sent
                            // downstream.
                            _unpackedBuffer.RemoveRow();
                            // Only an ignored failure is handled here, and the remaining rows from
                            // the same input row are still attempted. Any other disposition is
                            // handled once for the input row by the outer catch.
                            if (_errorRowDisposition != DTSRowDisposition.RD_IgnoreFailure)
                            {
                                throw;
                            }

                            HandleBufferException(buffer, ex);
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Receives unpacking failures and failures rethrown from the inner catch, so
                    // each input row is handled here at most once.
                    HandleBufferException(buffer, ex);
                }
            }
        }

        /// <summary>
        /// Applies the stored disposition. Redirect writes the message into ErrorDescription when
        /// that column was found, then sends the current input row to the error output with error
        /// code 1000 and the packed column as the failing column. Fail fires an error and throws,
        /// which stops the component. Ignore logs the row number, but only in debug mode. Any other
        /// disposition leaves the row as it is.
        /// </summary>
        private void HandleBufferException(PipelineBuffer buffer, Exception ex)
        {
            switch (_errorRowDisposition)
            {
                case DTSRowDisposition.RD_RedirectRow:
                    if (_errorDescriptionIndex > -1)
                    buffer[_errorDescriptionIndex] = ex.Message;
                    buffer.DirectErrorRow(_errorOutputId, 1000, _packedDataColumnLineageId);
                    break;

                case DTSRowDisposition.RD_FailComponent:
                    bool causedFailure;
                    ErrorSupport.FireErrorWithArgs(-1073548540, out causedFailure, new object[]
						{
							string.Format(CultureInfo.InvariantCulture, 
                            "An error occurred while setting the unpacked buffer data. Error was Error was {0}", ex.Message)
						});
                    throw new PipelineComponentHResultException(-1071607563);

                case DTSRowDisposition.RD_IgnoreFailure:
                    if (DebugMode)
                    {
                        FireInformation(0, ComponentMetaData.Name, string.Format(CultureInfo.InvariantCulture,
                            "Ignored a failed row. Row # {0} with error {1}", buffer.CurrentRow, ex.Message));
                    }
                    break;
            }
        }

        /// <summary>
        /// Turns the packed column value into text for the unpacker. Image data becomes a Base64
        /// string, text and ntext blobs are read as strings, and any other blob type throws.
        /// Non-blob values go through Convert.ToString, which turns a null value into an empty
        /// string.
        /// </summary>
        private static string GetDataFromBuffer(PipelineBuffer buffer, int bufferIndex)
        {
            var fromBuffer = buffer[bufferIndex];
            var blobColumn = fromBuffer as BlobColumn;
            if (blobColumn != null)
            {
                switch (blobColumn.ColumnInfo.DataType)
                {
                    case DataType.DT_IMAGE:
                        return Convert.ToBase64String(blobColumn.GetBlobData(0,
                                                                             Convert.ToInt32(blobColumn.Length)));
                    case DataType.DT_NTEXT:
                    case DataType.DT_TEXT:
                        return buffer.GetString(bufferIndex);
                    default:
                        throw new Exception("Unhandled long data.");
                }
            }
            return Convert.ToString(fromBuffer);
        }

        /// <summary>
        /// Marks the unpacked output as finished once input ends, so downstream components stop
        /// waiting for rows. This is skipped when no unpacked buffer was primed.
        /// </summary>
        protected override void FinalizeInput(int inputId)
        {
            if (_unpackedBuffer != null)
                _unpackedBuffer.SetEndOfRowset();
        }

        /// <summary>
        /// Brings saved metadata up to the attribute's CurrentVersion, and leaves metadata already
        /// at that version alone. The steps are cumulative. Metadata at version 1 gets
        /// dispositions, an ignore default, the ErrorDescription column and the 'Test Text'
        /// property, while version 2 gets only 'Test Text'. Both end at version 3.
        /// </summary>
        protected override void UpgradeComponent(int version)
        {
            int newVersion = ((DtsPipelineComponentAttribute)Attribute.GetCustomAttribute(GetType(), typeof(DtsPipelineComponentAttribute), false)).CurrentVersion;
            if (newVersion == ComponentMetaData.Version)
            {
                return;
            }
             if (ComponentMetaData.Version <= 1)
            {
                ComponentMetaData.UsesDispositions = true;
                ComponentMetaData.InputCollection[0].ErrorRowDisposition = DTSRowDisposition.RD_IgnoreFailure;
                IDTSOutputColumn100 errorDescription = ComponentMetaData.OutputCollection[ErrorOutputIndex].OutputColumnCollection.New();
                errorDescription.Name = "ErrorDescription";
                errorDescription.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);
            }
            if (ComponentMetaData.Version <= 2)
            {
                this.CreateCustomProperty("Test Text", "The test text used to test the unpack columns", string.Empty, string.Empty, true);
            }
            ComponentMetaData.Version = newVersion;
        }

        #endregion
    }
}
