using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.Components.Transforms.UnpackData.Configuration;

namespace GarbeNix.TaskFactory.Components.Transforms.UnpackData
{
    #region Using Directives

    using System.ComponentModel;
    using System.Globalization;
    using Microsoft.SqlServer.Dts.Pipeline;
    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
    using Microsoft.SqlServer.Dts.Runtime.Wrapper;

    #endregion

    /// <summary>
    /// The component which unpacks packed data into the unpacked output
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [DtsPipelineComponent(
        DisplayName = "TF Unpack Data Transform",
        Description = "Unpacks data from large column types and files and sends the data out of the second output.",
        IconResource = "GarbeNix.TaskFactory.Components.Resources.UnpackColumns.ico",
        ComponentType = ComponentType.Transform,
        UITypeName = "GarbeNix.TaskFactory.Components.UI.Transforms.UnpackData.UnpackedDataTransformUI,GarbeNix.TaskFactory.Components140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39",
        CurrentVersion = 3)]
    public class UnpackDataTransform : ComponentBase
    {
        #region Members

        /// <summary>
        /// The unpacker used to unpack the incoming data
        /// </summary>
        private IUnpacker unpacker;

        /// <summary>
        /// The buffer to output the unpacked data to
        /// </summary>
        private PipelineBuffer unpackedOutputBuffer;

        /// <summary>
        /// The buffer indexes for mapping the unpacked columns to the buffer
        /// </summary>
        private Dictionary<string, int> bufferIndexes;

        /// <summary>
        /// The map of the buffer indexes to the buffer including columns
        /// </summary>
        private Dictionary<int, int> includedInputIndexes;

        /// <summary>
        /// The disposition for error rows
        /// </summary>
        private DTSRowDisposition errorDisposition;

        /// <summary>
        /// The lineage ID of the input column to unpack
        /// </summary>
        private int inputColumnLineageId;

        /// <summary>
        /// The output used for error rows
        /// </summary>
        private int outputErrorDescriptionIndex;

        /// <summary>
        /// The buffer index of the input column to unpack
        /// </summary>
        private int inputColumnIndex = -1;

        /// <summary>
        /// The ID of the unpacked output
        /// </summary>
        private int unpackedOutputId = -1;

        /// <summary>
        /// The index of the input column which holds the error message
        /// </summary>
        private int inputErrorDescriptionIndex = -1;


        #endregion

        #region Initialization

        protected override string InitialName
        {
            get { return "TF Unpack Data Transform"; }
        }

        protected override string InitialDescription
        {
            get { return "Unpacks data from large column types and files and sends the data out of the second output."; }
        }

        #endregion


        /// <summary>
        /// Initializes a new instance of the UnpackData class.
        /// </summary>
        public UnpackDataTransform()
            : base()
        {
        }

        /// <summary>
        /// Gets the configuration for unpacking the data
        /// </summary>
        /// <param name="packedDataFormat">The format of the packed data</param>
        /// <returns>A configuration which can be used to unpack the data</returns>
        IUnpackerConfiguration GetConfiguration(PackedDataFormatEnum packedDataFormat)
        {
            switch (packedDataFormat)
            {
                case PackedDataFormatEnum.Delimited:
                    return new DelimitedUnpackerConfiguration(ComponentMetaData, BufferManager);
                case PackedDataFormatEnum.Xml:
                    return new XmlUnpackerConfiguration(ComponentMetaData, BufferManager);
                case PackedDataFormatEnum.Json:
                    return new JsonUnpackerConfiguration(ComponentMetaData, BufferManager);
            }
            return null;
        }

        /// <summary>
        /// Validates the component is properly configured
        /// </summary>
        /// <returns>A validation status which designates if the component can function</returns>
        #region Validation

        public override DTSValidationStatus Validate()
        {
            Licensing.CheckLicense("IsUnpackDataTransformEnabled");

            bool pbCancel;
            DTSValidationStatus status = base.Validate();

            if (status != DTSValidationStatus.VS_ISCORRUPT)
            {
                if (this.ComponentMetaData.InputCollection.Count != 1)
                {
                    this.ErrorSupport.FireErrorWithArgs(-1073548540, out pbCancel, new object[] { "Incorrect number of inputs. Only one is allowed" });
                    return DTSValidationStatus.VS_ISBROKEN;
                }


                if (ComponentMetaData.InputCollection[0].InputColumnCollection.Count == 0)
                {
                    ErrorSupport.FireErrorWithArgs(-1073548540, out pbCancel, new object[] { "You must choose a single column that contains the packed data." });
                    return DTSValidationStatus.VS_ISBROKEN;
                }

                bool containsPackedDataColumn = false;
                foreach (IDTSInputColumn100 column in ComponentMetaData.InputCollection[0].InputColumnCollection)
                {
                    if (GetCustomPropertyValueInCollection(column.CustomPropertyCollection, "Is Packed Data Column", null) != null)
                    {
                        containsPackedDataColumn = true;
                        break;
                    }
                }

                if (containsPackedDataColumn == false)
                {
                    ErrorSupport.FireErrorWithArgs(-1073548540, out pbCancel, new object[] { "You must choose a single column that contains the packed data." });
                    return DTSValidationStatus.VS_ISBROKEN;
                }

                string validationError = GetValidationErrors();
                if (validationError.Length > 0)
                {
                    ErrorSupport.FireErrorWithArgs(-1073548540, out pbCancel, new object[] { validationError });
                    return DTSValidationStatus.VS_ISBROKEN;
                }

                if (ComponentMetaData.AreInputColumnsValid == false)
                {
                    return DTSValidationStatus.VS_NEEDSNEWMETADATA;
                }

                foreach (IDTSOutputColumn100 outputColumn in ComponentMetaData.OutputCollection[1].OutputColumnCollection)
                {
                    IDTSCustomProperty100 pipelineLineageIdProperty = GetCustomPropertyInCollection(outputColumn.CustomPropertyCollection, "Input Column Lineage Id");
                    if (MetadataHelpers.DoesPropertyHaveValue(pipelineLineageIdProperty))
                    {
                        IDTSInputColumn100 currentInputColumn = null;
                        try
                        {
                            currentInputColumn = this.ComponentMetaData.InputCollection[0].InputColumnCollection.GetInputColumnByLineageID(
                                Convert.ToInt32(pipelineLineageIdProperty.Value.ToString().Replace("#", string.Empty)));
                        }
                        catch
                        {
                        }

                        if (currentInputColumn == null)
                        {
                            this.ErrorSupport.FireErrorWithArgs(
                                -1073548540, out pbCancel,
                                new object[] { string.Format(CultureInfo.InvariantCulture, "Input column {0} is missing. Metadata needs to be rebuilt.", outputColumn.Name) });
                            return DTSValidationStatus.VS_NEEDSNEWMETADATA;
                        }
                    }
                }

                return DTSValidationStatus.VS_ISVALID;
            }
            return status;
        }

        /// <summary>
        /// Override to clean up output lineage ids that don't exist anymore because they were removed or refreshed out from underneath the component
        /// </summary>
        public override void ReinitializeMetaData()
        {
            List<int> badIds = new List<int>();
            foreach (IDTSOutputColumn100 outputColumn in ComponentMetaData.OutputCollection[1].OutputColumnCollection)
            {
                IDTSCustomProperty100 pipelineLineageIdProperty = GetCustomPropertyInCollection(outputColumn.CustomPropertyCollection, "Input Column Lineage Id");
                if (MetadataHelpers.DoesPropertyHaveValue(pipelineLineageIdProperty))
                {
                    IDTSInputColumn100 currentInputColumn = null;
                    try
                    {
                        currentInputColumn = this.ComponentMetaData.InputCollection[0].InputColumnCollection.GetInputColumnByLineageID(
                            Convert.ToInt32(pipelineLineageIdProperty.Value.ToString().Replace("#", string.Empty)));
                    }
                    catch 
                    {
                    }

                    if (currentInputColumn == null)
                    {
                        badIds.Add(outputColumn.LineageID);
                    }
                }
            }

            // now remove any bad ids we found
            foreach (int badId in badIds)
            {
                IDTSOutputColumn100 outputColumn = ComponentMetaData.OutputCollection[1].OutputColumnCollection.GetOutputColumnByLineageID(badId);
                ComponentMetaData.OutputCollection[1].OutputColumnCollection.RemoveObjectByID(outputColumn.ID);
            }

            base.ReinitializeMetaData();
        }

        /// <summary>
        /// Gets the validation errors of the packed data configuration
        /// </summary>
        /// <returns>An error message or empty string if the configuration is valid</returns>
        private string GetValidationErrors()
        {
            PackedDataFormatEnum packedDataFormat = (PackedDataFormatEnum)GetCustomPropertyInCollection(this.ComponentMetaData.CustomPropertyCollection, "Packed Data Format").Value;
            return GetConfiguration(packedDataFormat).Validate();
        }

        #endregion

        #region Runtime

        #region Initialize

        /// <summary>
        /// Called by the pipeline to get the buffer to write the unpacked data to
        /// </summary>
        /// <param name="outputs">The number of outputs</param>
        /// <param name="outputIDs">An aray of the IDs of the outputs</param>
        /// <param name="buffers">An array of buffers for each output</param>
        public override void PrimeOutput(int outputs, int[] outputIDs, Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer[] buffers)
        {
            for (int i = 0; i < outputs; i++)
            {
                if (outputIDs[i] == unpackedOutputId)
                {
                    unpackedOutputBuffer = buffers[i];
                }
            }
        }

        /// <summary>
        /// Initialization before execution
        /// </summary>
        protected override void SetupForExecute()
        {
            this.unpackedOutputId = this.ComponentMetaData.OutputCollection[1].ID;
            this.errorDisposition = this.ComponentMetaData.InputCollection[0].ErrorRowDisposition;
            this.outputErrorDescriptionIndex = this.ComponentMetaData.OutputCollection[2].ID;
            try
            {
                this.inputErrorDescriptionIndex = this.BufferManager.FindColumnByLineageID(
                    this.ComponentMetaData.InputCollection[0].Buffer,
                    this.ComponentMetaData.OutputCollection[2].OutputColumnCollection["ErrorDescription"].LineageID);
            }
            catch
            {
            }


            PackedDataFormatEnum packedDataFormat = (PackedDataFormatEnum)GetCustomPropertyInCollection(this.ComponentMetaData.CustomPropertyCollection, "Packed Data Format").Value;
            IUnpackerConfiguration config = GetConfiguration(packedDataFormat);
            unpacker = config.GetUnpacker();
            bufferIndexes = config.GetBufferIndexes();
            includedInputIndexes = config.GetIncludedInputIndexes();

            inputColumnIndex = GetInputPackedColumnIndex();
            inputColumnLineageId = GetInputPackedColumnLineageId();
        }

        /// <summary>
        /// Gets the lineage ID of the input packed column.
        /// </summary>
        /// <returns></returns>
        /// <exception cref="System.Exception">Could not find Input Column marked as 'Used For Packed Input'</exception>
        private int GetInputPackedColumnLineageId()
        {
            IDTSInputColumn100 inputColumn =
              ComponentMetaData.InputCollection[0].InputColumnCollection.Cast<IDTSInputColumn100>()
                  .FirstOrDefault(c => c.CustomPropertyCollection.Cast<IDTSCustomProperty100>().Any(p => p.Name == "Is Packed Data Column"));

            if (inputColumn == null)
            {
                throw new Exception("Could not find Input Column marked as 'Used For Packed Input'");
            }

            return inputColumn.LineageID;
        }

        /// <summary>
        /// Gets the input packed column.
        /// </summary>
        /// <returns></returns>
        /// <exception cref="System.Exception">Could not find Input Column marked as 'Used For Packed Input'</exception>
        private int GetInputPackedColumnIndex()
        {
            IDTSInputColumn100 inputColumn =
              ComponentMetaData.InputCollection[0].InputColumnCollection.Cast<IDTSInputColumn100>()
                  .FirstOrDefault(c => c.CustomPropertyCollection.Cast<IDTSCustomProperty100>().Any(p => p.Name == "Is Packed Data Column"));

            if (inputColumn == null)
            {
                throw new Exception("Could not find Input Column marked as 'Used For Packed Input'");
            }

            return BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer, inputColumn.LineageID);
        }

        #endregion


        #region Processing

        /// <summary>
        /// Called when a buffer has been added to process
        /// </summary>
        /// <param name="inputId">The ID of the input</param>
        /// <param name="buffer">The buffer of data to process</param>
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            while (buffer.NextRow())
            {
                try
                {
                    List<Dictionary<string, object>> unpackedData = unpacker.UnpackData(GetStringValueFromBufferColumn(buffer, inputColumnIndex));
                    if (unpackedData == null)
                    {
                        continue;
                    }

                    foreach (Dictionary<string, object> row in unpackedData)
                    {
                        // add a new row for the output
                        this.unpackedOutputBuffer.AddRow();
                        try
                        {
                            // load the metadata columns
                            foreach (KeyValuePair<string, object> kvp in row)
                            {
                                if (kvp.Value == null)
                                {
                                    this.unpackedOutputBuffer.SetNull(this.bufferIndexes[kvp.Key]);
                                    continue;
                                }

                                if (this.unpackedOutputBuffer.GetColumnInfo(this.bufferIndexes[kvp.Key]).DataType == DataType.DT_NTEXT ||
                                    this.unpackedOutputBuffer.GetColumnInfo(this.bufferIndexes[kvp.Key]).DataType == DataType.DT_TEXT)
                                {
                                    BufferColumn blobColumnInfo = this.unpackedOutputBuffer.GetColumnInfo(this.bufferIndexes[kvp.Key]);
                                    System.Text.Encoding blobEncoding = blobColumnInfo.DataType == DataType.DT_TEXT
                                        ? System.Text.Encoding.GetEncoding(blobColumnInfo.CodePage)
                                        : System.Text.Encoding.Unicode;
                                    this.unpackedOutputBuffer.AddBlobData(this.bufferIndexes[kvp.Key], blobEncoding.GetBytes(kvp.Value.ToString()));
                                    continue;
                                }
                                else
                                {
                                    this.unpackedOutputBuffer[this.bufferIndexes[kvp.Key]] = kvp.Value;
                                }
                            }

                            // load the mapped or non mapped included columns
                            foreach (KeyValuePair<int, int> kvp in this.includedInputIndexes)
                            {
                                if (buffer[kvp.Value] == null)
                                {
                                    this.unpackedOutputBuffer.SetNull(kvp.Key);
                                    continue;
                                }

                                if ((buffer[kvp.Value] is BlobColumn) == true)
                                {
                                    BlobColumn blob = (BlobColumn)buffer[kvp.Value];
                                    Byte[] data = blob.GetBlobData(0, Convert.ToInt32(blob.Length));
                                    this.unpackedOutputBuffer.AddBlobData(kvp.Key, data);
                                }
                                else
                                {
                                    // otherwise it's just a value
                                    this.unpackedOutputBuffer[kvp.Key] = buffer[kvp.Value];
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            // if we fail to process a single column, remove the whole row from the output buffer and let the error rows take over
                            this.unpackedOutputBuffer.RemoveRow();

                            if (errorDisposition != DTSRowDisposition.RD_IgnoreFailure)
                            {
                                throw;
                            }

                            HandleErrorRow(buffer, ex);
                        }
                    }
                }
                catch (Exception ex)
                {
                    HandleErrorRow(buffer, ex);
                }
            }
        }

        /// <summary>
        /// Handles a failed row according to the error disposition of the input
        /// </summary>
        /// <param name="buffer">The buffer holding the failed row</param>
        /// <param name="ex">The exception raised for the row</param>
        private void HandleErrorRow(PipelineBuffer buffer, Exception ex)
        {
            // The error out value, here for possibility to further modify in the future
            int errorOutValue = 1000;

            switch (errorDisposition)
            {
                case DTSRowDisposition.RD_RedirectRow:
                    // write error description if in configuration
                    if (inputErrorDescriptionIndex > -1)
                    {
                        buffer[inputErrorDescriptionIndex] = ex.Message;
                    }
                    buffer.DirectErrorRow(outputErrorDescriptionIndex, errorOutValue, inputColumnLineageId);
                    break;
                case DTSRowDisposition.RD_FailComponent:
                    bool fail;
                    ErrorSupport.FireErrorWithArgs(-1073548540, out fail, new object[] { string.Format(CultureInfo.InvariantCulture,
                        "An error occurred while setting the unpacked buffer data. Error was Error was {0}", ex.Message) });
                    throw new PipelineComponentHResultException(-1071607563);
                case DTSRowDisposition.RD_IgnoreFailure:
                    if (this.DebugMode)
                    {
                        this.FireInformation(0, this.ComponentMetaData.Name, string.Format(CultureInfo.InvariantCulture,
                            "Ignored a failed row. Row # {0} with error {1}", buffer.CurrentRow, ex.Message));
                    }
                    break;
            }
        }

        /// <summary>
        /// Gets the string from a buffer column
        /// </summary>
        /// <param name="buffer">The buffer to get the column from</param>
        /// <param name="index">The index of the column to get the data from</param>
        /// <returns>The correct conversion of the value or simple type conversion</returns>
        /// <exception cref="System.Exception">Unhandled long data.</exception>
        private static string GetStringValueFromBufferColumn(PipelineBuffer buffer, int index)
        {
            object value = buffer[index];
            BlobColumn blob = value as BlobColumn;
            if (blob != null)
            {
                BufferColumn col = blob.ColumnInfo;
                switch (col.DataType)
                {
                    case DataType.DT_IMAGE:
                        return Convert.ToBase64String(blob.GetBlobData(0, Convert.ToInt32(blob.Length)));
                    case DataType.DT_NTEXT:
                    case DataType.DT_TEXT:
                        return buffer.GetString(index);
                    default:
                        throw new Exception("Unhandled long data.");
                }
            }
            return Convert.ToString(value);
        }

        #endregion


        #region Cleanup

        /// <summary>
        /// Called when the component finished all the input
        /// used for ending the rowset of the unpacked output
        /// </summary>
        /// <param name="inputId">The input being finalized</param>
        protected override void FinalizeInput(int inputId)
        {
            if (this.unpackedOutputBuffer != null)
            {
                this.unpackedOutputBuffer.SetEndOfRowset();
            }
        }

        #endregion

        #endregion

        /// <summary>
        /// If necessary, upgrades the component to the latest version
        /// </summary>
        /// <param name="version">The component version to validated against</param>
        protected override void UpgradeComponent(int version)
        {
            int latestVersion = ((DtsPipelineComponentAttribute)Attribute
                .GetCustomAttribute(this.GetType(), typeof(DtsPipelineComponentAttribute), false)).CurrentVersion;
            int currentVersion = this.ComponentMetaData.Version;

            if (latestVersion == currentVersion)
            {
                return;
            }

            // Version 1 -> Version 2
            if (currentVersion <= 1)
            {
                ComponentMetaData.UsesDispositions = true;
                ComponentMetaData.InputCollection[0].ErrorRowDisposition = DTSRowDisposition.RD_IgnoreFailure;

                // add a new output column for error description
                IDTSOutputColumn100 outputColumn = ComponentMetaData.OutputCollection[2].OutputColumnCollection.New();
                outputColumn.Name = "ErrorDescription";
                outputColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);
            }

            // Version 2 -> Version 3
            if (currentVersion <= 2)
            {
                // added Test Text property, nothing special done.
                CreateCustomProperty<string>("Test Text", "The test text used to test the unpack columns", string.Empty, string.Empty);
            }


            this.ComponentMetaData.Version = latestVersion;
        }

        #region Metadata

        /// <summary>
        /// Overriden to make sure we can set the components output datatype, since we are a compounded core
        /// Overriding this method makes everything work correctly
        /// </summary>
        /// <param name="iOutputID">ID of the output.</param>
        /// <param name="iOutputColumnID">ID of the output column.</param>
        /// <param name="eDataType">The new data type.</param>
        /// <param name="iLength">Length of the value.</param>
        /// <param name="iPrecision">The precision.</param>
        /// <param name="iScale">The scale.</param>
        /// <param name="iCodePage">The code page.</param>
        /// <exception cref="System.Runtime.InteropServices.COMException">Unable to find Output.</exception>
        public override void SetOutputColumnDataTypeProperties(
            int iOutputID, int iOutputColumnID, DataType eDataType, int iLength, int iPrecision, int iScale, int iCodePage)
        {
            IDTSOutput100 output = ComponentMetaData.OutputCollection.GetObjectByID(iOutputID);
            if (output == null)
            {
                throw new System.Runtime.InteropServices.COMException("Unable to find Output.");
            }

            IDTSOutputColumn100 column = output.OutputColumnCollection.GetObjectByID(iOutputColumnID);
            if (column == null)
            {
                throw new System.Runtime.InteropServices.COMException("Unable to find Output Column.");
            }

            // note current values
            DataType existingDataType = column.DataType;
            int existingLength = column.Length;
            int existingPrecision = column.Precision;
            int existingScale = column.Scale;
            int existingCodePage = column.CodePage;

            try
            {
                // change to new values and test
                column.SetDataTypeProperties(eDataType, iLength, iPrecision, iScale, iCodePage);
            }
            catch (System.Runtime.InteropServices.COMException ex)
            {
                bool cancel;
                ErrorSupport.FireError(ex.ErrorCode, out cancel);

                // returns back old values if fail
                column.SetDataTypeProperties(existingDataType, existingLength, existingPrecision, existingScale, existingCodePage);
                throw;
            }
        }

        /// <summary>
        /// Called to setup the component on the data flow when it is being added and there is no saved information from a previous situation
        /// </summary>
        protected override void SetupComponent()
        {
            this.ComponentMetaData.UsesDispositions = true;

            // Inputs:
            IDTSInput100 input = ComponentMetaData.InputCollection.New();
            input.Name = "Input";
            input.ErrorRowDisposition = DTSRowDisposition.RD_IgnoreFailure;

            input.HasSideEffects = true;
            input.ErrorOrTruncationOperation = "Unpack";

            // Outputs:
            IDTSOutput100 output = ComponentMetaData.OutputCollection.New();
            output.Name = "Output";
            output.IsErrorOut = false;
            output.SynchronousInputID = input.ID;

            IDTSOutput100 unpackedOutput = ComponentMetaData.OutputCollection.New();
            unpackedOutput.Name = "Unpacked Output";
            unpackedOutput.IsErrorOut = false;

            // Properties:
            CreateCustomProperty<PackedDataFormatEnum>("Packed Data Format", "The format of the data that will be unpacked", PackedDataFormatEnum.Delimited).TypeConverter
                = typeof(PackedDataFormatEnum).AssemblyQualifiedName;
            CreateCustomProperty<string>("Test Text", "The test text used to test the unpack columns", string.Empty);

            // Error Rows
            AddErrorOutput("Error Output", input.ID, 1);

            // error output str col
            IDTSOutputColumn100 colError = ComponentMetaData.OutputCollection[2].OutputColumnCollection.New();
            colError.Name = "ErrorDescription";
            colError.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);
        }

        /// <summary>
        /// Called after an input column is created to set custom properties to it. This is a virtual method that is overridden and called
        /// by the SetUsageType method.
        /// </summary>
        /// <param name="currentInputColumn">The input column that was just created</param>
        /// <param name="usageType">The usage type for the column</param>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
        }

        /// <summary>
        /// Called before the input column is removed from the collection. This also a virtual method that is overridden and
        /// called by the SetUsageType method.
        /// </summary>
        /// <param name="virtualInputColumn">The virtual column of the input column's parent</param>
        /// <param name="usageType">The usage type of the column</param>
        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
        }

        #endregion
    }
}
