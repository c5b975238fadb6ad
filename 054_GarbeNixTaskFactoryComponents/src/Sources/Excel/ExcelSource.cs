using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Runtime.InteropServices;
using System.Security;
using System.Security.Policy;
using System.Text;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.Components.Properties;
using GarbeNix.TaskFactory.Constants;
using GarbeNix.TaskFactory.SecureProperties;

using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;
using DtsRuntime = Microsoft.SqlServer.Dts.Runtime.Wrapper.Dts;
using RowDisposition = Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSRowDisposition;
using ValidationStatus = Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSValidationStatus;
using Wrapper = Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace GarbeNix.TaskFactory.Components.Sources.Excel
{
    /// <summary>
    /// Implementation of the SSIS custom component for importing data from an excel file
    /// </summary>
    [DtsPipelineComponent(
        DisplayName = "TF Excel Source",
        IconResource = "GarbeNix.TaskFactory.Components.Resources.ExcelSource.ico",
        ComponentType = ComponentType.SourceAdapter,
        LocalizationType = typeof(ExcelSource),
        UITypeName = "GarbeNix.TaskFactory.Components.UI.Sources.Excel.ExcelSourceUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39")]
   [EditorBrowsable(EditorBrowsableState.Never)]
    [ComVisible(false)]
    public class ExcelSource : ComponentBase
    {
        #region Private Properties

        /// <summary>
        /// Path of the Excel File
        /// </summary>
        private string _filePath;

        /// <summary>
        /// Excel Reader
        /// </summary>
        private ExcelDataReader _reader;

        /// <summary>
        /// Stores the index of the description column in the output collection
        /// </summary>
        private int _descriptionBufferIndex = -1;

        /// <summary>
        /// List of columns we're supposed to be returning
        /// </summary>
        private List<ColumnInfo> _columns;

        /// <summary>
        /// Stores the local culture info
        /// </summary>
        private CultureInfo _cultureInfo;

        /// <summary>
        /// Stores a seperate app domain for testing and running inside of the bids environment
        /// </summary>
        private AppDomain _appDomain;

        /// <summary>
        /// Running outside of bids
        /// </summary>
        private bool _isRunningOutOfBids;

        /// <summary>
        /// As part of acquiring connections in SSIS we setup the excel file path 
        /// </summary>
        /// <param name="transaction">DTS Transaction object</param>
        public override void AcquireConnections(object transaction)
        {
            // Clearing the path first keeps a path from an earlier run from being reused after a
            // failed acquire.
            _filePath = null;

            // Get the excel connection manager
            Wrapper.IDTSRuntimeConnection100 excelRuntimeConnection;
            Microsoft.SqlServer.Dts.Runtime.Wrapper.IDTSConnectionManager100 excelConnectionManager;
            try
            {
                // The indexer throws when the named connection is missing, so the failure is
                // turned into a pipeline error instead of leaking a raw COM exception.
                excelRuntimeConnection = ComponentMetaData.RuntimeConnectionCollection["EXCELCONNECTION"];
            }
            catch (Exception)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1071611878, out cancel, new object[] { "EXCELCONNECTION" });
                throw new PipelineComponentHResultException(-1071611878);
            }
            excelConnectionManager = excelRuntimeConnection.ConnectionManager;
            if (excelConnectionManager == null)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1071611877, out cancel, new object[] { excelRuntimeConnection.ConnectionManagerID });
                throw new PipelineComponentHResultException(-1071611877);
            }

            // Grab file path of the excel file
            try
            {
                // The connection manager returns the file path as its connection object, so it is
                // converted to a string rather than used as an open connection.
                _filePath = Convert.ToString(excelConnectionManager.AcquireConnection(null));
            }
            catch (Exception ex)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { ex.Message });
                throw new PipelineComponentHResultException(-1071611876);
            }
        }

        /// <summary>
        /// Stores the region mode of the source
        /// </summary>
        private RegionMode RegionMode
        {
            get
            {
                return (RegionMode) GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                    "Region Mode", 0);
            }
        }

        /// <summary>
        /// Stores the name of the sheet to read from
        /// </summary>
        private string SheetName
        {
            get
            {
                return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Worksheet Name", String.Empty);
            }
        }

        /// <summary>
        /// Stores that property indicating if the first row of data contains headers
        /// </summary>
        private bool FirstRowContainsColumnNames
        {
            get
            {
                return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "First Row Contains Column Name", true);
            }
        }

        /// <summary>
        /// Stores the name of the named range to read from
        /// </summary>
        private string NamedRange
        {
            get
            {
                return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Named Range", String.Empty);
            }
        }

        /// <summary>
        /// Stores the output format for the spreadsheet
        /// </summary>
        private OutputFormatStyle OutputFormat
        {
            get
            {
                return (OutputFormatStyle) GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Output Format", 1);
            }
        }

        /// <summary>
        /// Builds out the information needed to execute
        /// </summary>
        protected override void SetupForExecute()
        {
            try
            {
                // The error output or its description column may be absent, so a failed lookup is
                // swallowed and the index stays -1.
                _descriptionBufferIndex =
                    BufferManager.FindColumnByLineageID(ComponentMetaData.OutputCollection[1].Buffer,
                    ComponentMetaData.OutputCollection[1].OutputColumnCollection["ErrorDescription"].LineageID);
            }
            catch
            {
            }

            // The component's locale is used for all numeric and date conversions, so for example
            // "1,5" becomes 1.5 under a locale that uses a comma as the decimal separator.
            _cultureInfo = CultureInfo.GetCultureInfo(ComponentMetaData.LocaleID);
            _columns = BuildColumnsList();

            // Check if we're running inside the designer or a test host
            // seems like the ExcelDataReader is not unloading well so we have to create a seperate
            // app domain for testing
            string processName = Process.GetCurrentProcess().ProcessName.ToUpper(CultureInfo.InvariantCulture);
            // Hosts in this list run the reader in a separate app domain so that it can be
            // unloaded after each run. Any other process, such as a production runtime, uses the
            // reader in the current domain.
            _isRunningOutOfBids = (processName != "DTSDEBUGHOST" && processName != "DEVENV" && processName != "WORKFLOWXCHANGEWIZARD"
                && processName != "WORKFLOWXCHANGEWIZARD.VSHOST" && processName != "TFTESTINGAPP.VSHOST"
                && !processName.Contains("GARBENIX.WORKBENCH") && !processName.Contains("GARBENIX.SSISUNIT")
                && !processName.Contains("SSISUNITTESTRUNNER"));

            if (!_isRunningOutOfBids)
            {
                var psInfo = new AppDomainSetup();
                psInfo.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory;
                Evidence adevidence = new Evidence();
                adevidence.AddHostEvidence(new Zone(SecurityZone.MyComputer));
                // The MyComputer zone evidence gives the new domain the same permissions as local
                // code, so the reader assembly can load from the application base.
                _appDomain = AppDomain.CreateDomain("Excel Writer Domain", adevidence, psInfo);
                _reader = new ExcelDataReader();
                // The reader is created inside the new domain and used across the boundary through
                // a proxy; this depends on ExcelDataReader being marshalable by reference.
                _reader = (ExcelDataReader) _appDomain.CreateInstanceAndUnwrap(typeof (ExcelDataReader).Assembly.FullName,
                    typeof(ExcelDataReader).FullName, false, BindingFlags.Default, null, new object[]{}, CultureInfo.InvariantCulture, null);
            }
            else
            {
                _reader = new ExcelDataReader();
            }

            // In region mode the row and column bounds come from the custom properties. In
            // named-range mode the named range decides the cells and those bounds are not used.
            if (RegionMode == RegionMode.Region)
            {
                ExcelRangeSettings settings = BuildExcelReaderSettings();
                _reader.Open(_filePath, SheetName, settings, FirstRowContainsColumnNames,
                    BuildExcelHeaders(), OutputFormat);
            }
            else
            {
                _reader.Open(_filePath, SheetName, NamedRange, FirstRowContainsColumnNames,
                    BuildExcelHeaders(), OutputFormat);
            }
        }

        /// <summary>
        /// Constructs the col of columns to be returning
        /// </summary>
        private List<ColumnInfo> BuildColumnsList()
        {
            var infoCol = new List<ColumnInfo>();
            IDTSOutput100 output = ComponentMetaData.OutputCollection[0];
            foreach (IDTSOutputColumn100 column in output.OutputColumnCollection)
            {
                IDTSExternalMetadataColumn100 ec =
                    ComponentMetaData.OutputCollection[0].ExternalMetadataColumnCollection.GetObjectByID(column.ExternalMetadataColumnID);
                int bufferIndex = BufferManager.FindColumnByLineageID(output.Buffer, column.LineageID);
                // When a column has no "Index" property it reads position 0, so several such
                // columns would all read the first spreadsheet column.
                int index = MetadataHelpers.GetCustomPropertyValueInCollection(ec.CustomPropertyCollection, "Index", 0);

                infoCol.Add(new ColumnInfo(column.ID, column.Name, bufferIndex, column.DataType, column.LineageID)
                {
                    SortKeyPosition = index
                });
            }
            return infoCol;
        }

        /// <summary>
        /// Runs some initial validation on the component before moving forward
        /// </summary>
        /// <returns></returns>
        public override ValidationStatus Validate()
        {
            Licensing.CheckLicense("IsExcelSourceEnabled");

            ValidationStatus status = base.Validate();
            if (status == ValidationStatus.VS_ISCORRUPT)
            {
                return status;
            }
            // A source must have no inputs and exactly two outputs: the data output and the error
            // output.
            if (ComponentMetaData.InputCollection.Count != 0)
            {
                return ValidationStatus.VS_ISCORRUPT;
            }
            if (ComponentMetaData.OutputCollection.Count != 2)
            {
                return ValidationStatus.VS_ISCORRUPT;
            }

            if (ComponentMetaData.OutputCollection[0].OutputColumnCollection.Count == 0)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { "No output columns have been defined." });
                return ValidationStatus.VS_NEEDSNEWMETADATA;
            }

            // Dispositions must stay enabled, because PrimeOutput chooses between ignore, fail and
            // redirect from the data output's error disposition.
            if (!ComponentMetaData.UsesDispositions)
            {
                bool cancel;
                ErrorSupport.FireError(-1073450961, out cancel);
                return ValidationStatus.VS_ISCORRUPT;
            }

            if (String.IsNullOrEmpty(SheetName))
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { "Worksheet name has not been defined." });
                return ValidationStatus.VS_NEEDSNEWMETADATA;
            }

            // A named range name is required only in named-range mode; a worksheet name is always
            // required.
            if (RegionMode == RegionMode.NamedRange && String.IsNullOrEmpty(NamedRange))
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { "Named ranged has not been defined." });
                return ValidationStatus.VS_NEEDSNEWMETADATA;
            }

            ExcelRangeSettings settings = BuildExcelReaderSettings();
            // An end value of -1 means the range is open to the last used column; any other end
            // must be strictly greater than the start, so start 2 with end 2 is rejected.
            if (settings.ColumnEnd > -1 && settings.ColumnEnd <= settings.ColumnStart)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { "Column end must be greater than column starter if the value is not set to -1." });
                return ValidationStatus.VS_NEEDSNEWMETADATA;
            }

            // An end value of -1 means the range is open to the last used row; any other end must
            // be strictly greater than the start row.
            if (settings.RowEnd > -1 && settings.RowEnd <= settings.RowStart)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { "Row end must be greater than column starter if the value is not set to -1." });
                return ValidationStatus.VS_NEEDSNEWMETADATA;
            }

            return status;
        }

        /// <summary>
        /// Tear down of the excel reader if needed
        /// </summary>
        public override void PostExecute()
        {
            // Close and Dispose are guarded because SetupForExecute may have failed before a
            // reader was created.
            _reader?.Close();
            _reader?.Dispose();
            base.PostExecute();
        }

        /// <summary>
        /// Gets the list of ExcelHeaders from the external columns in the meta data
        /// </summary>
        /// <returns></returns>
        private IList<ExcelHeader> BuildExcelHeaders()
        {
            return ComponentMetaData.OutputCollection[0].OutputColumnCollection.Cast<IDTSOutputColumn100>()
                .Select(column => ComponentMetaData.OutputCollection[0].ExternalMetadataColumnCollection.GetObjectByID(column.ExternalMetadataColumnID))
                .Select(
                    externalColumn =>
                        new ExcelHeader(externalColumn.Name,
                            MetadataHelpers.GetCustomPropertyValueInCollection(externalColumn.CustomPropertyCollection, "Index", 0))).ToList();
        }

        /// <summary>
        /// Builds an excel reader settings object from custom properties
        /// </summary>
        /// <returns></returns>
        private ExcelRangeSettings BuildExcelReaderSettings()
        {
            return new ExcelRangeSettings
            {
                ColumnStart =
                    GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                        "Column Start", 1),
                ColumnEnd =
                    GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                        "Column End", -1),
                RowStart =
                    GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                        "Row Start", 1),
                RowEnd = GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                    "Row End", -1)
            };
        }

        #endregion

        #region Property Accessor Overrides

        /// <summary>
        /// Stores the default name of the component
        /// </summary>
        protected override string InitialName => "TF Excel Source";

        /// <summary>
        /// Stores the default description of the component
        /// </summary>
        protected override string InitialDescription => "Used to read data from an excel spreadsheet";

        #endregion

        #region Component Setup Overrides

        /// <summary>
        /// As part of the pipeline component setup properties such as Name and ContctInfo are set to their initial values.
        /// </summary>
        protected override void SetupComponent()
        {
            ComponentMetaData.UsesDispositions = true;

            ComponentMetaData.Description = "TF Excel Source";
            ComponentMetaData.ContactInfo =
               "TF Excel Source;Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.vendor.example;support@vendor.example";

            IDTSRuntimeConnection100 excelConnection = ComponentMetaData.RuntimeConnectionCollection.New();
            excelConnection.Name = "EXCELCONNECTION";
            excelConnection.Description = "Excel Connection";
            CreateCustomProperties();

            ComponentMetaData.OutputCollection.New();
            ComponentMetaData.OutputCollection[0].Name = "Excel Source Output";
            ComponentMetaData.OutputCollection[0].ExternalMetadataColumnCollection.IsUsed = true;
            // New components ignore conversion failures by default, so a bad cell does not fail
            // the run until the user chooses otherwise.
            ComponentMetaData.OutputCollection[0].ErrorRowDisposition = RowDisposition.RD_IgnoreFailure;
            // External metadata is not checked against the file at validation time, so the file
            // does not have to be present while the package is designed.
            ComponentMetaData.ValidateExternalMetadata = false;

            AddErrorOutput("Excel Source Error Output", 0, 0);
            IDTSOutputColumn100 descriptionColumn = ComponentMetaData.OutputCollection[1].OutputColumnCollection.New();
            descriptionColumn.Name = "ErrorDescription";
            // The description column holds up to 1024 Unicode characters, and longer error
            // messages have to fit within this length.
            descriptionColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);
        }

        #endregion



        #region Creating Custom Component Properties

        /// <summary>
        /// Creates all of the specific properties for this component
        /// </summary>
        private void CreateCustomProperties()
        {
            CreateCustomProperty("Column Start", "The first column to read data from", 1, String.Empty, true);
            CreateCustomProperty("Column End", "The last column to read data from", -1, String.Empty, true);
            CreateCustomProperty("Row Start", "The first row to read data from", 1, String.Empty, true);
            CreateCustomProperty("Row End", "The last row to read data from", -1, String.Empty, true);
            CreateCustomProperty("Worksheet Name", "The name of the worksheet to read data from", String.Empty, String.Empty, true);
            CreateCustomProperty("Named Range", "Named range to use when reading data", String.Empty, String.Empty, true);
            CreateCustomProperty("Region Mode", "The mode of which to read the region from the excel spreadsheet", RegionMode.Region, typeof(RegionMode).AssemblyQualifiedName, true);
            CreateCustomProperty("First Row Contains Column Name", "Indicated if the first row of data contains the column names", true, String.Empty, true);
            CreateCustomProperty(
                "Output Format",
                "The format to read the rows out of the spreadsheet",
                OutputFormatStyle.Formatted,
                typeof(OutputFormatStyle).AssemblyQualifiedName,
                true);
        }

        #endregion

        #region Property Overrides

        /// <summary>
        /// Called to insert an external meta data column
        /// </summary>
        /// <param name="iID">ID of input/output</param>
        /// <param name="iExternalMetadataColumnIndex">index of external col</param>
        /// <param name="strName">name of col to insert</param>
        /// <param name="strDescription">description of col to insert</param>
        /// <returns>IDTSExternalMetadataColumn100</returns>
        public override IDTSExternalMetadataColumn100 InsertExternalMetadataColumnAt(int iID, int iExternalMetadataColumnIndex, string strName,
            string strDescription)
        {
            IDTSExternalMetadataColumn100 exColumn =
                ComponentMetaData.OutputCollection.GetObjectByID(iID).ExternalMetadataColumnCollection.New();
            exColumn.Name = "NewColumn";
            exColumn.DataType = DataType.DT_WSTR;
            exColumn.Length = 250;

            IDTSCustomProperty100 customProperty = exColumn.CustomPropertyCollection.New();
            customProperty.Name = "Index";
            // The new column's index is its position at creation, so the first column inserted
            // gets 0, the next 1, and so on. Deleting columns later does not renumber existing
            // indexes.
            customProperty.Value = ComponentMetaData.OutputCollection.GetObjectByID(iID).ExternalMetadataColumnCollection.Count - 1;

            IDTSOutputColumn100 output = ComponentMetaData.OutputCollection.GetObjectByID(iID).OutputColumnCollection.New();
            output.Name = "NewColumn";
            output.SetDataTypeProperties(DataType.DT_WSTR, 250, 0, 0, 0);
            output.ExternalMetadataColumnID = exColumn.ID;

            return exColumn;
        }

        /// <summary>
        /// Called to set data type properties of external meta data column
        /// </summary>
        /// <param name="iID">id of input/output parent</param>
        /// <param name="iExternalMetadataColumnID">id of external column</param>
        /// <param name="eDataType">new data type</param>
        /// <param name="iLength">new length</param>
        /// <param name="iPrecision">new precision</param>
        /// <param name="iScale">new scale</param>
        /// <param name="iCodePage">new code page</param>
        public override void SetExternalMetadataColumnDataTypeProperties(int iID, int iExternalMetadataColumnID, DataType eDataType, int iLength,
            int iPrecision, int iScale, int iCodePage)
        {
            base.SetExternalMetadataColumnDataTypeProperties(iID, iExternalMetadataColumnID, eDataType, iLength, iPrecision, iScale, iCodePage);
        }

        /// <summary>
        /// Called to set the data type properties of an output column
        /// </summary>
        /// <param name="iOutputID">parent id</param>
        /// <param name="iOutputColumnID">id of output column</param>
        /// <param name="eDataType">data type to set</param>
        /// <param name="iLength">length to set</param>
        /// <param name="iPrecision">precision to set</param>
        /// <param name="iScale">scale to set</param>
        /// <param name="iCodePage">code page to set</param>
        public override void SetOutputColumnDataTypeProperties(int iOutputID, int iOutputColumnID, DataType eDataType, int iLength, int iPrecision,
            int iScale, int iCodePage)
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

            DataType oldDataType = outputColumn.DataType;
            int oldLength = outputColumn.Length;
            int oldPrecision = outputColumn.Precision;
            int oldScale = outputColumn.Scale;
            int oldCodepage = outputColumn.CodePage;

            try
            {
                outputColumn.SetDataTypeProperties(eDataType, iLength, iPrecision, iScale, iCodePage);
            }
            catch (COMException ex)
            {
                bool cancel;
                ErrorSupport.FireError(ex.ErrorCode, out cancel);
                // When the pipeline rejects the new type, the previous type, length, precision,
                // scale and code page are put back before rethrowing, so the column is never left
                // half changed.
                outputColumn.SetDataTypeProperties(oldDataType, oldLength, oldPrecision, oldScale, oldCodepage);
                throw;
            }
        }

        /// <summary>
        /// This function is called for each column so that additional per-column processing can be accomplished.
        /// </summary>
        /// <param name="currentInputColumn"></param>
        /// <param name="usageType"></param>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn,
            Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSUsageType usageType)
        {
        }

        /// <summary>
        /// Checks whether a column can be used in a particular manner.
        /// </summary>
        /// <param name="virtualInputColumn"></param>
        /// <param name="usageType"></param>
        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn,
            Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSUsageType usageType)
        {
        }

        #endregion

        #region Primary Pipeline Overrides

        /// <summary>
        /// Asks source components to provide data.
        /// </summary>
        /// <param name="inputId"></param>
        /// <param name="buffer"></param>
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            // source component, no input. This method only called for inputs.
        }

        /// <summary>
        /// Fills the buffer with data
        /// </summary>
        /// <param name="outputs">Number of outputs that data was requested for</param>
        /// <param name="outputIDs">List of output IDs we're supposed to be pumping for</param>
        /// <param name="buffers">Buffer for each of the requested outputs</param>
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
            // The pipeline may pass no buffers or a null data buffer, and in either case nothing
            // is read.
            if (buffers.Length < 1)
            {
                return;
            }

            PipelineBuffer buffer = buffers[0];
            if (buffer == null)
            {
                return;
            }

            PipelineBuffer errorBuffer = null;
            // The error buffer exists only when the error output is attached downstream, so it is
            // taken only when two buffers are passed.
            if (buffers.Length == 2)
            {
                errorBuffer = buffers[1];
            }

            RowDisposition errorDisposition = ComponentMetaData.OutputCollection[0].ErrorRowDisposition;
            while (_reader.Read())
            {
                buffer.AddRow();
                foreach (ColumnInfo colInfo in _columns)
                {
                    try
                    {
                        // Columns are read by their stored "Index" position rather than by output
                        // order, so reordering output columns does not change which spreadsheet
                        // cell feeds which column.
                        object value = _reader[colInfo.SortKeyPosition];
                        SetBufferData(buffer, colInfo.DataType, colInfo.BufferIndex, value);
                    }
                    catch (Exception ex)
                    {
                        string errorDescription = ex.Message;
                        if (ex is DoesNotFitBufferException)
                        {
                            // The raw reader value is read again here to put it in the message;
                            // this second read happens only after conversion has failed.
                            errorDescription = $"Column '{colInfo.Name}' could not fit data into buffer. Value was '{_reader[colInfo.SortKeyPosition]}'";
                        }
                        else
                        {
                            errorDescription = $"Error '{ex.Message}' was caused by column '{colInfo.Name}'. Value was '{_reader[colInfo.SortKeyPosition]}'";
                        }

                        if (errorDisposition == RowDisposition.RD_IgnoreFailure)
                        {
                            // With ignore, only the failing column is skipped; the row stays in
                            // the main output with the columns that did convert, and the failing
                            // column keeps whatever the buffer held for it.
                            continue;
                        }
                        else if (errorDisposition == RowDisposition.RD_FailComponent)
                        {
                            bool cancel;
                            ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { errorDescription });
                            ErrorSupport.FireErrorWithArgs(-1071607563, out cancel, new object[] { ComponentMetaData.IdentificationString });
                            throw new PipelineComponentHResultException(-1071607563);
                        }
                        else if (errorDisposition == RowDisposition.RD_RedirectRow)
                        {
                            // A redirect disposition with no error buffer attached skips the
                            // failing column and keeps the row in the main output.
                            if (errorBuffer != null)
                            {
                                // Remove the row from the main buffer
                                // Add the row to the error buffer
                                buffer.RemoveRow();
                                errorBuffer.AddRow();
                                // Set the data
                                SetErrorRowBuffer(errorBuffer, _columns, _reader);
                                // Set the description
                                errorBuffer[_descriptionBufferIndex] = errorDescription.Length > 1024 ? errorDescription.Substring(0, 1024) : errorDescription;
                                // The failing column's ID is passed as the error column, so
                                // downstream error handling can tell which cell caused the
                                // redirect.
                                errorBuffer.SetErrorInfo(ComponentMetaData.OutputCollection[1].ID, 1000, colInfo.Id);
                                // Leaving the column loop after a redirect means only the first
                                // failing column in a row is reported, and the rest of that row is
                                // not converted a second time.
                                break;
                            }
                        }
                    }
                }
            }

            // Both outputs must be closed even when no rows were read, or the downstream path
            // waits for more data.
            buffer.SetEndOfRowset();
            errorBuffer?.SetEndOfRowset();
        }

        /// <summary>
        /// Sets the information for the error output buffer
        /// </summary>
        /// <param name="buffer"></param>
        /// <param name="columns"></param>
        /// <param name="reader"></param>
        private void SetErrorRowBuffer(PipelineBuffer buffer, List<ColumnInfo> columns, ExcelDataReader reader)
        {
            foreach (ColumnInfo colInfo in columns)
            {
                try
                {
                    object value = reader[colInfo.SortKeyPosition];
                    SetBufferData(buffer, colInfo.DataType, colInfo.BufferIndex, value);
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// Called to set a value on the buffer based on SSIS type
        /// </summary>
        /// <param name="buffer"></param>
        /// <param name="dt"></param>
        /// <param name="bufferIndex"></param>
        /// <param name="value"></param>
        private void SetBufferData(PipelineBuffer buffer, DataType dt, int bufferIndex, object value)
        {
            // A null cell always becomes a buffer null, whatever the column type.
            if (value == null)
            {
                buffer.SetNull(bufferIndex);
                return;
            }
            if (dt != DataType.DT_WSTR && dt != DataType.DT_STR)
            {
                // Empty or blank text is written as null instead of being passed to a converter,
                // which would throw on an empty string for most numeric and date types.
                if (String.IsNullOrEmpty(Convert.ToString(value)))
                {
                    buffer.SetNull(bufferIndex);
                    return;
                }
            }
           
            switch (dt)
            {
                case DataType.DT_BOOL:
                    buffer[bufferIndex] = Convert.ToBoolean(value, _cultureInfo);
                    break;
                case DataType.DT_CY:
                case DataType.DT_DECIMAL:
                case DataType.DT_NUMERIC:
                    buffer[bufferIndex] = Convert.ToDecimal(value, _cultureInfo);
                    break;
                case DataType.DT_DATE:
                case DataType.DT_DBDATE:
                case DataType.DT_DBTIMESTAMP:
                case DataType.DT_DBTIMESTAMP2:
                    buffer[bufferIndex] = Convert.ToDateTime(value, _cultureInfo);
                    break;
                case DataType.DT_GUID:
                    // GUID cells are parsed from their text form, so a cell holding anything but a
                    // GUID string throws and follows the error disposition.
                    buffer[bufferIndex] = new Guid(Convert.ToString(value));
                    break;
                case DataType.DT_I1:
                    buffer[bufferIndex] = Convert.ToSByte(value, _cultureInfo);
                    break;
                case DataType.DT_I2:
                    buffer[bufferIndex] = Convert.ToInt16(value, _cultureInfo);
                    break;
                case DataType.DT_I4:
                    buffer[bufferIndex] = Convert.ToInt32(value, _cultureInfo);
                    break;
                case DataType.DT_I8:
                    buffer[bufferIndex] = Convert.ToInt64(value, _cultureInfo);
                    break;
                case DataType.DT_R4:
                    buffer[bufferIndex] = Convert.ToSingle(value, _cultureInfo);
                    break;
                case DataType.DT_R8:
                    buffer[bufferIndex] = Convert.ToDouble(value, _cultureInfo);
                    break;
                case DataType.DT_UI1:
                    buffer[bufferIndex] = Convert.ToByte(value, _cultureInfo);
                    break;
                case DataType.DT_UI2:
                    buffer[bufferIndex] = Convert.ToUInt16(value, _cultureInfo);
                    break;
                case DataType.DT_UI4:
                    buffer[bufferIndex] = Convert.ToUInt32(value, _cultureInfo);
                    break;
                case DataType.DT_UI8:
                    buffer[bufferIndex] = Convert.ToUInt64(value, _cultureInfo);
                    break;
                case DataType.DT_STR:
                case DataType.DT_WSTR:
                    buffer[bufferIndex] = Convert.ToString(value, _cultureInfo);
                    break;
                case DataType.DT_NULL:
                    buffer.SetNull(bufferIndex);
                    break;
                case DataType.DT_BYTES:
                case DataType.DT_NTEXT:
                case DataType.DT_IMAGE:
                    // These blob columns receive the text as UTF-16 bytes, including binary and
                    // image types; for example "AB" becomes four bytes.
                    buffer.AddBlobData(bufferIndex, Encoding.Unicode.GetBytes(Convert.ToString(value)));
                    break;
                case DataType.DT_TEXT:
                    buffer.AddBlobData(bufferIndex, Encoding.GetEncoding(GetCodePage(bufferIndex)).GetBytes(Convert.ToString(value)));
                    break;
                case DataType.DT_DBTIMESTAMPOFFSET:
                    // The offset is taken from the local time zone of the converted DateTime,
                    // because the cell value carries no offset of its own.
                    DateTimeOffset offset = (DateTimeOffset) Convert.ToDateTime(value, _cultureInfo);
                    buffer[bufferIndex] = offset;
                    break;
                case DataType.DT_DBTIME:
                    // Time cells are parsed as text under the component locale, for example
                    // "13:45:00" becomes 13 hours and 45 minutes.
                    TimeSpan timeSpan = TimeSpan.Parse(Convert.ToString(value), _cultureInfo);
                    buffer[bufferIndex] = timeSpan;
                    break;
                default:
                    // Any type not listed is written unchanged and relies on the buffer to accept
                    // the reader's value as it is.
                    buffer[bufferIndex] = value;
                    break;
            }
        }

        private int GetCodePage(int bufferIndex)
        {
            IDTSOutput100 output = ComponentMetaData.OutputCollection[0];
            foreach (IDTSOutputColumn100 col in output.OutputColumnCollection)
            {
                if (BufferManager.FindColumnByLineageID(output.Buffer, col.LineageID) == bufferIndex)
                {
                    return col.CodePage;
                }
            }

            return 0;
        }

        #endregion

        /// <summary>
        /// Called as the buffer close out
        /// </summary>
        /// <param name="inputId">ID of the input that's ending</param>
        protected override void FinalizeInput(int inputId)
        {
            if (!_isRunningOutOfBids)
            {
                // Unloading the domain releases the reader's loaded assemblies and any file
                // handles it still holds. It depends on SetupForExecute having created the domain
                // in the same host.
                AppDomain.Unload(_appDomain);
            }
        }

        /// <summary>
        /// Method to actually update the component when MigrateProperty is called
        /// </summary>
        /// <param name="version">Version to migrate to</param>
        protected override void UpgradeComponent(int version) { }
    }
}
