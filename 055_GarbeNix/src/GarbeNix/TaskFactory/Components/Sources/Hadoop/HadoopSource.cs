using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using DTSRuntimeWrapper = Microsoft.SqlServer.Dts.Runtime.Wrapper;
using SSISPipeline100 = Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using GarbeNix.TaskFactory.Components.Sources.Hadoop.FileProcessors;
using GarbeNix.TaskFactory.ConnectionManagers.Hadoop;
using GarbeNix.TaskFactory.DelimitedFileReader;
using System.ComponentModel;
using System.Text.RegularExpressions;
using System.Globalization;

namespace GarbeNix.TaskFactory.Components.Sources.Hadoop
{
    /// <summary>
    /// SSIS source adapter that streams a delimited file read through a Hadoop connection into its
    /// single output. The connection is acquired in AcquireConnections and the file is opened in
    /// SetupForExecute, so both must run before PrimeOutput.
    /// </summary>
    [ComVisible(false)]
    [DtsPipelineComponent(
    DisplayName = "TF Hadoop WebHDFS Source",
    LocalizationType = typeof(HadoopSource),
    ComponentType = ComponentType.SourceAdapter,
    IconResource = "GarbeNix.TaskFactory.Components.Resources.HadoopSource.ico",
    UITypeName = "GarbeNix.TaskFactory.Components.UI.Sources.Hadoop.HadoopSourceUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class HadoopSource : ComponentBase
    {
        #region Instance Variables
        private IHadoopConnection _HadoopConnection = null;
        private char _columnDelimiter;
        private char _quotedCharacter;
        private char _rowDelimiter;
        private bool _containsHeaders;
        private Stream fileStream;
        private CultureInfo _cultureInfo;
        private ColumnInfo[] _columns;
        private string _fileName = string.Empty;

        #endregion

        #region Constructors

        /// <summary>
        /// Default constructor
        /// </summary>
        public HadoopSource()
        {
        }
        #endregion

        #region DesignmTime

        /// <summary>
        /// Called to acquire any connection managers that will be needed for Design Time and Run Time
        /// </summary>
        /// <param name="transaction">The parent transaction object that will be passed to the connection managers</param>
        public override void AcquireConnections(System.Object transaction)
        {
            // Cleared first so a failed acquisition never leaves a connection from an earlier call
            // in place.
            _HadoopConnection = null;

            IDTSRuntimeConnection100 connection;

            /* Acquire the connection from the runtime connection collection. */
            try
            {
                // The name must match the runtime connection created in SetupComponent. A missing
                // entry throws, and that is reported as a component error rather than passed on
                // raw.
                connection = this.ComponentMetaData.RuntimeConnectionCollection["HADOOPCONNECTION"];
            }
            catch (Exception)
            {
                bool pbCancel;
                ErrorSupport.FireErrorWithArgs(-1071611878, out pbCancel, "HADOOPCONNECTION");
                throw new PipelineComponentHResultException(-1071611878);
            }


            /* Convert the runtime connection to a connection manager. */
            DTSRuntimeWrapper.IDTSConnectionManager100 connMgr = connection.ConnectionManager;

            // A runtime connection can exist without a connection manager being assigned. In that
            // case the error names the connection manager ID.
            if (connMgr == null)
            {
                bool pbCancel;
                ErrorSupport.FireErrorWithArgs(-1071611877, out pbCancel, connection.ConnectionManagerID);
                throw new PipelineComponentHResultException(-1071611877);
            }

            try
            {
                // The cast requires the assigned connection manager to produce an
                // IHadoopConnection. Any other type fails here and is reported through the same
                // error path as a failed acquisition.
                _HadoopConnection = (IHadoopConnection)connMgr.AcquireConnection(null);
            }
            catch (Exception e)
            {
                bool pbCancel;
                // The reported error carries the underlying message, while the exception thrown
                // uses a different HRESULT from the one fired.
                ErrorSupport.FireErrorWithArgs(-1073548540, out pbCancel, e.Message);

                //Fail with error where we can't acquire the Hadoop Connection
                throw new PipelineComponentHResultException(-1071611876);
            }
        }


        /// <summary>
        /// Sets the data type properties of an output column, restoring the previous settings if the change fails.
        /// </summary>
        /// <param name="iOutputID">The ID for the output being updated.</param>
        /// <param name="iOutputColumnID">The ID of the output column being updated so that changes can be propogated through the metadata.</param>
        /// <param name="eDataType">The Data Type being updated.</param>
        /// <param name="iLength">The Length Setting for the output column.</param>
        /// <param name="iPrecision">The Precision Setting for the output column.</param>
        /// <param name="iScale">The Scale Setting for the output column.</param>
        /// <param name="iCodePage">The CodePage for blob output columns.</param>
        public override void SetOutputColumnDataTypeProperties(int iOutputID, int iOutputColumnID, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType eDataType, int iLength, int iPrecision, int iScale, int iCodePage)
        {
            IDTSOutput100 output = ComponentMetaData.OutputCollection.GetObjectByID(iOutputID);
            if (output == null)
            {
                throw new COMException("Unable to find Output.");
            }
            IDTSOutputColumn100 outputColumn = output.OutputColumnCollection.GetObjectByID(iOutputColumnID);
            if (outputColumn == null)
            {
                throw new COMException("Unable to find Output Column.");
            }
            // The current type settings are captured before the change so they can be put back if
            // the new combination is rejected.
            Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType oldDataType = outputColumn.DataType;
            int oldLength = outputColumn.Length;
            int oldPrecision = outputColumn.Precision;
            int oldScale = outputColumn.Scale;
            int oldCodePage = outputColumn.CodePage;

            try
            {
                outputColumn.SetDataTypeProperties(eDataType, iLength, iPrecision, iScale, iCodePage);
            }
            catch (COMException e)
            {
                bool cancel;
                ErrorSupport.FireError(e.ErrorCode, out cancel);
                // Restore old settings and preserve the original exception that was thrown
                outputColumn.SetDataTypeProperties(oldDataType, oldLength, oldPrecision, oldScale, oldCodePage);
                // Rethrows with the original stack once the old settings are restored. The caller
                // still sees the failure, but the column is left in its prior state.
                throw;
            }
        }

        /// <summary>
        /// Reads the delimiter settings and the column layout and opens the file before execution.
        /// </summary>
        protected override void SetupForExecute()
        {
            var output = this.ComponentMetaData.OutputCollection[0];
            // Regex.Unescape turns escape text typed in the property, such as "\t" or "\n", into
            // the real character. Convert.ToChar then requires exactly one character and throws if
            // the result is longer or empty.
            var columnDelimiter = Regex.Unescape(MetadataHelpers.GetCustomPropertyInCollection(
                                  output.CustomPropertyCollection, "Column Delimiter").Value.ToString());
            _columnDelimiter = Convert.ToChar(columnDelimiter);

            // Retrieve the row delimiter
            var rowDelimiter = Regex.Unescape(MetadataHelpers.GetCustomPropertyInCollection(
                               output.CustomPropertyCollection, "Row Delimiter").Value.ToString());
            _rowDelimiter = Convert.ToChar(rowDelimiter);

            // Defaults to false when the property is absent, so the first line is treated as data.
            _containsHeaders =
                MetadataHelpers.GetCustomPropertyValueInCollection(output.CustomPropertyCollection,
                    "Does Data Contain Headers", false);

            // Retrieve the quoted character
            var quotedCharacter = Regex.Unescape(MetadataHelpers.GetCustomPropertyInCollection(
                                  output.CustomPropertyCollection, "Quoted Text Character").Value.ToString());
            // Same single-character rule as the delimiters. An empty or multi-character value
            // makes execution fail here.
            _quotedCharacter = Convert.ToChar(quotedCharacter);

            _fileName = GetCustomPropertyValueInCollection(this.ComponentMetaData.CustomPropertyCollection, "File Name", string.Empty);
            _columns = GetColumnInfoArray();
            // The culture is taken from the component locale and passed to the file processor.
            _cultureInfo = CultureInfo.GetCultureInfo(this.ComponentMetaData.LocaleID);

            // The stream is opened here and consumed in PrimeOutput. SetupForExecute therefore has
            // to run after AcquireConnections.
            fileStream = _HadoopConnection.OpenFile(_fileName);
        }

        /// <summary>
        /// Builds one ColumnInfo per output column, in collection order, pairing its packed index
        /// with its buffer position.
        /// </summary>
        private ColumnInfo[] GetColumnInfoArray()
        {
            List<ColumnInfo> columns = new List<ColumnInfo>();
            foreach (IDTSOutputColumn100 column in this.ComponentMetaData.OutputCollection[0].OutputColumnCollection)
            {
                // Every output column must have a "Packed Data Column Index" property convertible
                // to an integer. Otherwise the conversion throws during setup.
                ColumnInfo ci = new ColumnInfo(Convert.ToInt32(column.CustomPropertyCollection["Packed Data Column Index"].Value), column.Name,
                    this.BufferManager.FindColumnByLineageID(
                        this.ComponentMetaData.OutputCollection[0].Buffer, column.LineageID),
                    column.DataType, column.LineageID);

                columns.Add(ci);
            }

            return columns.ToArray();
        }

        #endregion

        #region Events

        /// <summary>
        /// The Name of the component as displayed in the designer
        /// </summary>
        protected override string InitialName
        {
            get
            {
                return "TF Hadoop WebHDFS Source";
            }
        }

        /// <summary>
        /// The description the component is given in the designer
        /// </summary>
        protected override string InitialDescription
        {
            get
            {
                return "Retrieve data from from stored on Hadoop WebHDFS";
            }
        }

        /// <summary>
        /// The initial setup of the the Pipeline. This is called one time when the component is first dragged onto the designer.
        /// </summary>
        protected override void SetupComponent()
        {
            // Dispositions must stay enabled because Validate rejects the component when they are
            // off.
            this.ComponentMetaData.UsesDispositions = true;
            this.ComponentMetaData.Description = "Retrieve data from from stored on Hadoop WebHDFS";
            this.ComponentMetaData.ContactInfo = "TF Hadoop WebHDFS Source;Example Vendor, Inc; Task Factory (c) 2009 - 2017 Example Vendor, Inc; http://www.vendor.example;support@vendor.example";

            // The name set here is the key AcquireConnections looks up, so the two strings must
            // stay identical.
            IDTSRuntimeConnection100 runtimeConnection = ComponentMetaData.RuntimeConnectionCollection.New();
            runtimeConnection.Name = "HADOOPCONNECTION";
            runtimeConnection.Description = "Connection to the Hadoop WebHDFS Server";
            //create component custom properties
            MetadataHelpers.CreateCustomPropertyInCollection(this.ComponentMetaData.CustomPropertyCollection, "File Name", string.Empty, string.Empty, string.Empty, true);


            MetadataHelpers.CreateCustomPropertyInCollection(this.ComponentMetaData.CustomPropertyCollection, "File Type", string.Empty,
                    FileTypeEnum.Delimited, typeof(FileTypeEnum).AssemblyQualifiedName, true);

            //create output
            ComponentMetaData.OutputCollection.New();
            ComponentMetaData.OutputCollection[0].Name = "Hadoop Source Output";
           

            // External metadata is not validated for this component
            ComponentMetaData.ValidateExternalMetadata = false;
        }

        /// <summary>
        /// Validate is called to verify that the component is configured correctly.
        /// </summary>
        public override DTSValidationStatus Validate()
        {
            Licensing.CheckLicense("IsHadoopSourceEnabled");

            DTSValidationStatus status = base.Validate();
            // If base class status failed, then return base class status
            if (status == DTSValidationStatus.VS_ISBROKEN)
            {
                return status;
            }

            // A source must have no inputs and exactly one output. Every other member reads
            // OutputCollection[0].
            if (this.ComponentMetaData.InputCollection.Count != 0)
            {
                return DTSValidationStatus.VS_ISBROKEN;
            }
            if (this.ComponentMetaData.OutputCollection.Count != 1)
            {
                return DTSValidationStatus.VS_ISBROKEN;
            }
            // Missing columns or delimiter settings return NEEDSNEWMETADATA rather than ISBROKEN,
            // so the designer can offer to fix the metadata.
            if (this.ComponentMetaData.OutputCollection[0].OutputColumnCollection.Count == 0)
            {
                bool cancel = false;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "No output columns have been defined.");
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            if (!ComponentMetaData.UsesDispositions)
            {
                bool cancel;
                ErrorSupport.FireError(-1073450961, out cancel);
                return DTSValidationStatus.VS_ISBROKEN;
            }

            IDTSOutput100 output = this.ComponentMetaData.OutputCollection[0];
            // Only emptiness is checked here. A value that unescapes to more than one character
            // passes validation and fails later in SetupForExecute.
            if (GetCustomPropertyValueInCollection(output.CustomPropertyCollection, "Row Delimiter", string.Empty) == string.Empty)
            {
                bool cancel = false;
                this.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "Row Separator property has not been defined.");
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }
            if (GetCustomPropertyValueInCollection(output.CustomPropertyCollection, "Column Delimiter", string.Empty) == string.Empty)
            {
                bool cancel = false;
                this.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "Column Separator property has not been defined.");
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            if (GetCustomPropertyValueInCollection(output.CustomPropertyCollection, "Quoted Text Character", string.Empty) == string.Empty)
            {
                bool cancel = false;
                this.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "Text Qualifier property has not been defined.");
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            if (GetCustomPropertyValueInCollection(this.ComponentMetaData.CustomPropertyCollection, "File Name", string.Empty) == string.Empty)
            {
                bool cancel = false;
                this.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "FileName property has not been defined.");
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            return status;
        }

        /// <summary>
        /// Primes the output buffers of the component with any initial data, or, if the component is an asynchronous component, starts any
        /// threads necessary to retrieve data.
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
            // Returning without SetEndOfRowset is acceptable here, since no buffer exists to
            // close.
            if (buffers.Length < 1)
            {
                //There is no buffer, so there is nothing to do. We do not
                //fire an error because it is perfectly legitimate for
                //the source to have no output buffer.
                return;
            }

            PipelineBuffer buffer = buffers[0];
            if (buffer == null)
            {
                //No data flowing on this output, so we have nothing to do.
                return;
            }

            // A new processor is built on each call, parsing with the component locale's culture.
            var lineProcessor = new DelimitedFileProcessor(_columns, _columnDelimiter, _rowDelimiter, _quotedCharacter, _containsHeaders) { Culture = _cultureInfo };

            // Malformed input or a value that does not convert stops reading with an error.
            lineProcessor.ProcessFile(fileStream, buffer);


            // Must always follow processing, or downstream components wait for more rows.
            buffer.SetEndOfRowset();
        }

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

        protected override void UpgradeComponent(int version)
        {
        }
        #endregion


        #region Enums
        public enum FileTypeEnum
        {
            Delimited = 1
        }
        #endregion
    }
}
