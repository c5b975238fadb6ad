/*
 * Reads a delimited file from Hadoop WebHDFS into a data flow as a source with no inputs and one
 * output. SetupComponent creates the connection slot, the File Name and File Type properties and
 * the output, and Validate checks that shape and that the delimiters, text qualifier and file name
 * are set. At run time AcquireConnections stores the Hadoop connection. SetupForExecute then reads
 * the settings, maps output columns to buffer positions and opens the file through that
 * connection. PrimeOutput hands the stream and buffer to a DelimitedFileProcessor, so
 * SetupForExecute must run before it.
 */
namespace GarbeNix.TaskFactory.Components.Sources.Hadoop
{
    using global::GarbeNix.TaskFactory.ConnectionManagers;
    using global::GarbeNix.TaskFactory.ConnectionManagers.Hadoop;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.IO;
    using System.Linq;
    using System.Runtime.InteropServices;
    using System.Text.RegularExpressions;
    using Microsoft.SqlServer.Dts.Pipeline;
    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
    using Microsoft.SqlServer.Dts.Runtime.Wrapper;
    using global::GarbeNix.TaskFactory.Components;
    using global::GarbeNix.TaskFactory.Components.Sources.Hadoop.FileProcessors;
    using System.Globalization;
    using ZENMEFEN.TaskFactory.SCDComponentUtilities;
    
    /// <summary>
    /// The attribute registers this class as a source adapter and ties it to the designer UI type,
    /// icon and display name held in Constants.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [global::Microsoft.SqlServer.Dts.Pipeline.DtsPipelineComponentAttribute(ComponentType = ComponentType.SourceAdapter, 
                                                                            UITypeName = Constants.UITypeName,
                                                                            LocalizationType = typeof(HadoopSource),
                                                                            IconResource = Constants.IconFile, 
                                                                            DisplayName = Constants.ComponentName)]
    [System.Runtime.InteropServices.ComVisible(false)]
    public class HadoopSource : ComponentBase
    {
        /// <summary>
        /// Stored as the File Type property with Delimited as the default; PrimeOutput builds a
        /// DelimitedFileProcessor whatever this value is.
        /// </summary>
        public enum FileTypeEnum { Delimited = 1 }

        /// <summary>
        /// Represents a filename to open.
        /// </summary>
        private string _filePath = string.Empty;

        /// <summary>
        /// Represents the Hadoop connection manager.
        /// </summary>
        private IHadoopConnection _connection = null;

        /// <summary>
        /// Each is parsed in SetupForExecute from a string property on the output, after regex
        /// unescaping, and passed to the file processor in PrimeOutput.
        /// </summary>
        private char _columnDelimiter;
        private char _textQualifier;
        private char _rowDelimiter;
        private bool _dataContainsHeaders;
        
        /// <summary>
        /// Opened in SetupForExecute by the Hadoop connection and read in PrimeOutput; it is null
        /// until then.
        /// </summary>
        private Stream _fileStream = null;

        /// <summary>
        /// Built from the component's LocaleID and given to the processor as its Culture.
        /// </summary>
        private CultureInfo _mCultureInfo;
        /// <summary>
        /// One entry per output column, pairing its packed-data index with its buffer column index;
        /// see BuildColumns.
        /// </summary>
        private ColumnInfo[] _columns;

		/// <summary>
		/// Looks up the runtime connection named by Constants.ConnectionName and stores the object
		/// its manager returns. Three failures are handled: a missing connection entry, no manager
		/// assigned, and a failing or wrongly typed AcquireConnection. Each fires an error event
		/// and throws an HRESULT exception that stops the pipeline. The last one fires -1073548540
		/// with the exception message but throws -1071611876.
		/// </summary>
		public override void AcquireConnections(object transaction)
        {
            // Cleared first so that a failed call leaves null instead of an earlier connection.
            this._connection = null;

            IDTSRuntimeConnection100 runtimeConnection;
            IDTSConnectionManager100 wrapper;
            try 
            {
                runtimeConnection = base.ComponentMetaData.RuntimeConnectionCollection[Constants.ConnectionName];
            }
            catch (Exception exception)
            {
                bool cancel;
                base.ErrorSupport.FireErrorWithArgs(-1071611878, out cancel, new object[] { Constants.ConnectionName });
                throw new PipelineComponentHResultException(-1071611878);
            }

            wrapper = runtimeConnection.ConnectionManager;

            if (wrapper == null)
            {
                bool cancel; base.ErrorSupport.FireErrorWithArgs(-1071611877, out cancel, new object[] { runtimeConnection.ConnectionManagerID });
                throw new PipelineComponentHResultException(-1071611877);
            }

            try
            {
                // If the manager returns an object that does not implement IHadoopConnection, this
                // cast throws, and the catch below reports it like any other acquisition failure.
                this._connection = (IHadoopConnection)wrapper.AcquireConnection(null);
            }
            catch (Exception acquireConnectionException)
            {
                bool cancel;
                base.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { acquireConnectionException.Message });
                throw new PipelineComponentHResultException(-1071611876);
            }
        }
        
        /// <summary>
        /// Applies a data type change requested for an output column. The current type, length,
        /// precision, scale and code page are saved first. If the change raises a COMException, the
        /// error is fired and the saved values are put back, so the column keeps its last valid
        /// type. The exception is then rethrown to the caller.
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
        /// Needs AcquireConnections to have stored _connection, because the last step opens the
        /// file through it.
        /// </summary>
        protected override void SetupForExecute()
        {
            IDTSOutput100 output = base.ComponentMetaData.OutputCollection[0];
            var ColumnDelimiterList              = MetadataHelpers.GetCustomPropertyInCollection(output.CustomPropertyCollection, Constants.ColumnDelimiter);
            // Regex.Unescape turns a stored escape such as "\t" into a real tab, and
            // Convert.ToChar then demands exactly one character: "," works, while "\r\n" unescapes
            // to two characters and throws a FormatException.
            var columnDelimiter                  = Regex.Unescape(ColumnDelimiterList.Value.ToString());
            _columnDelimiter                     = Convert.ToChar(columnDelimiter);
            var rowDelimiterList                 = MetadataHelpers.GetCustomPropertyInCollection(output.CustomPropertyCollection, Constants.RowDelimiter);
            var rowDelimiter                     = Regex.Unescape(rowDelimiterList.Value.ToString());
            _rowDelimiter                        = Convert.ToChar(rowDelimiter);
            // A missing property reads as false.
            _dataContainsHeaders                 = MetadataHelpers.GetCustomPropertyValueInCollection<bool>(output.CustomPropertyCollection, Constants.DoesDataContainHeaders, false);
            var textQualifierList                = MetadataHelpers.GetCustomPropertyInCollection(output.CustomPropertyCollection, Constants.QuotedTextCharacter);
            var textQualifier                    = Regex.Unescape(textQualifierList.Value.ToString());
            _textQualifier                       = Convert.ToChar(textQualifier);
            // Unlike the three settings above, the file name comes from the component's own
            // property collection, not the output's.
            _filePath                            = ComponentBase.GetCustomPropertyValueInCollection<string>(base.ComponentMetaData.CustomPropertyCollection, Constants.FileName, string.Empty);

            _columns = this.BuildColumns();
            // LocaleID is a Windows locale identifier, so GetCultureInfo(int) maps it to the
            // matching culture.
            _mCultureInfo = CultureInfo.GetCultureInfo(base.ComponentMetaData.LocaleID);
            
            // The stream is opened last, after every setting has parsed, so a bad delimiter throws
            // before any file is opened.
            _fileStream = _connection.OpenFile(_filePath);
        }

        /// <summary>
        /// Walks the first output's columns in collection order. For each column it reads the
        /// Packed Data Column Index property and finds the column's buffer position by lineage ID.
        /// It uses BufferManager, which the pipeline supplies for execution, and is called from
        /// SetupForExecute.
        /// </summary>
        private ColumnInfo[] BuildColumns()
        {
            var columns = new List<ColumnInfo>();

            var outputColumns = base.ComponentMetaData.OutputCollection[0].OutputColumnCollection;
            var outputBuffer = base.ComponentMetaData.OutputCollection[0].Buffer;

            foreach (IDTSOutputColumn100 outputColumn in outputColumns)
            {
                // Convert.ToInt32 accepts the value as stored, so a string "2" and an int 2 both
                // give 2.
                var columnIndex = Convert.ToInt32(outputColumn.CustomPropertyCollection[Constants.ColumnIndex].Value);


                // The lineage ID links the design-time column to its slot in the run-time buffer;
                // the index found here travels in ColumnInfo to the processor.
                var columnInfo = new ColumnInfo(columnIndex, outputColumn.Name, base.BufferManager.FindColumnByLineageID(outputBuffer, outputColumn.LineageID), outputColumn.DataType, outputColumn.LineageID);

                columns.Add(columnInfo);
            }

            return columns.ToArray();
        }

        protected override string InitialName
        {
            get { return "TF Hadoop WebHDFS Source"; }
        }

        protected override string InitialDescription
        {
            // Same text as the Description set in SetupComponent.
            get { return "Retrieve data from from stored on Hadoop WebHDFS"; }
        }

        /// <summary>
        /// Runs when the component is first added. The runtime connection gets the same text as
        /// Constants.ConnectionName, which AcquireConnections uses to find it. Only File Name and
        /// File Type are created here, both on the component itself. Validate and SetupForExecute
        /// read the delimiter, qualifier and header settings from the output's own properties.
        /// </summary>
        protected override void SetupComponent()
        {
            // Validate reports the component as corrupt when this flag is off.
            base.ComponentMetaData.UsesDispositions = true;
            base.ComponentMetaData.Description = "Retrieve data from from stored on Hadoop WebHDFS";
            base.ComponentMetaData.ContactInfo = "TF Hadoop WebHDFS Source;Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.vendor.example;support@vendor.example";

            IDTSRuntimeConnection100 connection = base.ComponentMetaData.RuntimeConnectionCollection.New();
            connection.Name = "HADOOPCONNECTION";
            connection.Description = "Connection to the Hadoop WebHDFS Server";
            
            MetadataHelpers.CreateCustomPropertyInCollection<string>(base.ComponentMetaData.CustomPropertyCollection, Constants.FileName, string.Empty, string.Empty, string.Empty, true);
            MetadataHelpers.CreateCustomPropertyInCollection<FileTypeEnum>(base.ComponentMetaData.CustomPropertyCollection, Constants.FileType, string.Empty, FileTypeEnum.Delimited, typeof(FileTypeEnum).AssemblyQualifiedName, true);

			base.ComponentMetaData.OutputCollection.New();
            base.ComponentMetaData.OutputCollection[0].Name = "Hadoop Source Output";
            base.ComponentMetaData.ValidateExternalMetadata = false;
        }

        /// <summary>
        /// Checks both delimiters and the text qualifier, since SetupForExecute needs one
        /// character for each of the three.
        /// </summary>
        public override DTSValidationStatus Validate()
        {
            Licensing.CheckLicense("IsHadoopSourceEnabled");

            // A corrupt result from the base class ends validation. Any other status carries on
            // and is returned at the end if every check below passes.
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

            // Missing columns or settings return VS_NEEDSNEWMETADATA rather than VS_ISCORRUPT,
            // which keeps them apart from a wrong input or output count.
            if (base.ComponentMetaData.OutputCollection[0].OutputColumnCollection.Count == 0)
            {
                bool cancel = false;
                base.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { "No output columns have been defined." });
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }
            if (!base.ComponentMetaData.UsesDispositions)
            {
                bool cancel = false;
                base.ErrorSupport.FireError(-1073450961, out cancel);
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            IDTSOutput100 output = base.ComponentMetaData.OutputCollection[0];
            
            // Checks stop at the first missing setting, so each call reports only one error; with
            // both the row and column delimiters unset, only the row message appears.
            if (ComponentBase.GetCustomPropertyValueInCollection<string>(output.CustomPropertyCollection, Constants.RowDelimiter, string.Empty) == string.Empty)
            {
                bool cancel = false;
                base.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { "Row Separator property has not been defined." });
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }
            if (ComponentBase.GetCustomPropertyValueInCollection<string>(output.CustomPropertyCollection, Constants.ColumnDelimiter, string.Empty) == string.Empty)
            {
                bool cancel = false;
                base.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { "Column Separator property has not been defined." });
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }
            if (ComponentBase.GetCustomPropertyValueInCollection<string>(output.CustomPropertyCollection, Constants.QuotedTextCharacter, string.Empty) == string.Empty)
            {
                bool cancel = false;
                base.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { "Text Qualifier property has not been defined." });
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }
            if (ComponentBase.GetCustomPropertyValueInCollection<string>(base.ComponentMetaData.CustomPropertyCollection, Constants.FileName, string.Empty) == string.Empty)
            {
                bool cancel = false;
                base.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { "FileName property has not been defined." });
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }
            return status;
        }

        /// <summary>
        /// Fills only buffers[0], the single output. Null arguments throw. An empty array or a null
        /// first buffer returns without writing rows and without calling SetEndOfRowset.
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


            // The processor gets the separators, qualifier, header flag, column map and culture
            // prepared in SetupForExecute, then reads the stream into the buffer.
            var processor = new DelimitedFileProcessor(_columns, _columnDelimiter, _rowDelimiter, _textQualifier, _dataContainsHeaders) { Culture = _mCultureInfo };
            processor.ProcessFile(_fileStream, buffer);
            
            // Tells downstream components that no more rows follow; it is reached only when
            // ProcessFile returns without throwing.
            buffer.SetEndOfRowset();
        }

        /// <summary>
        /// A source has no inputs, so this override and the input-side overrides after it do
        /// nothing.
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
