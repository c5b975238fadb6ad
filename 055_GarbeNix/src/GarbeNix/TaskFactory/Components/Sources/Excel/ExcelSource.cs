/*
 * Reads rows from an Excel worksheet, either a numbered region or a named range, and exposes them
 * as an SSIS pipeline source with one data output and one error output. At design time
 * SetupComponent creates the connection slot, the custom properties, both outputs and an
 * ErrorDescription column, and Validate checks those settings before the package runs.
 * InsertExternalMetadataColumnAt adds each column as a linked pair of external and output columns,
 * and the external column carries an "Index" property that later selects the reader ordinal. At
 * run time AcquireConnections stores the connection string, then SetupForExecute builds the column
 * mappings and opens an ExcelDataReader, in a separate AppDomain when _isLicensed is false.
 * PrimeOutput then converts each cell through SetBufferValue, and PostExecute and FinalizeInput
 * release the reader and the domain, so the shared fields are only valid after SetupForExecute has
 * run.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;

using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;

using System.Text;

using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;

namespace GarbeNix.TaskFactory.Components.Sources.Excel
{
    [EditorBrowsable(EditorBrowsableState.Never)]
    [DtsPipelineComponent(DisplayName = "TF Excel Source",
        ComponentType = ComponentType.SourceAdapter,
        UITypeName = "GarbeNix.TaskFactory.Components.UI.Sources.Excel.ExcelSourceUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
        LocalizationType = typeof(ExcelSource),
        IconResource = "GarbeNix.TaskFactory.Components.Resources.ExcelSource.ico")]
    [ComVisible(false)]
    public class ExcelSource : ComponentBase
    {
        /// <summary>
        /// HRESULT codes passed to ErrorSupport and PipelineComponentHResultException; the first
        /// three are raised by AcquireConnections when the runtime connection lookup, the manager
        /// check or the acquire call fails.
        /// </summary>
        private const int ConnectionNotFoundHResult = -1071611878;
        private const int ConnectionManagerNotFoundHResult = -1071611877;
        private const int ConnectionAcquireFailedHResult = -1071611876;
        private const int ErrorWithMessageHResult = -1073548540;
        private const int DispositionsNotUsedHResult = -1073450961;
        private const int ProcessInputFailedHResult = -1071607563;
        /// <summary>
        /// Error code recorded by SetErrorInfo on every row that PrimeOutput redirects to the error
        /// output.
        /// </summary>
        private const int ErrorOutputErrorCode = 1000;

        /// <summary>
        /// Set by AcquireConnections and handed to _reader.Open in SetupForExecute, so acquisition
        /// must happen before setup.
        /// </summary>
        private string _connectionString;
        /// <summary>
        /// Holds either a local instance or one created inside _appDomain; PrimeOutput reads from
        /// it, and PostExecute closes and disposes it.
        /// </summary>
        private ExcelDataReader _reader;
        /// <summary>
        /// One entry per column of output 0, built once in SetupForExecute and then read for every
        /// row by PrimeOutput and AddDataRow.
        /// </summary>
        private List<ColumnInfo> _columnInfo;

        /// <summary>
        /// Culture taken from the component's LocaleID; SetBufferValue uses it for typed
        /// conversions, while text, blob and GUID conversions use the invariant culture.
        /// </summary>
        private CultureInfo _cultureInfo;

        /// <summary>
        /// Created only when _isLicensed is false, and FinalizeInput unloads it under the same
        /// condition.
        /// </summary>
        private AppDomain _appDomain;
        private bool _isLicensed;

        /// <summary>
        /// Buffer index of the ErrorDescription column in the error output; it stays -1 when
        /// SetupForExecute cannot resolve the column.
        /// </summary>
        private int _errorColumnIndex = -1;

        public ExcelSource()
        {
            // Default Constructor
        }

        /// <summary>
        /// Resolves the "EXCELCONNECTION" runtime connection, then its connection manager, then the
        /// connection string. Each failure fires an error and throws, so execution stops before
        /// SetupForExecute can use a missing string.
        /// </summary>
        public override void AcquireConnections(object transaction)
        {
            // Cleared first so that a failed call leaves no string from an earlier acquisition.
            _connectionString = null;

            IDTSRuntimeConnection100 runtimeConnection;
            try
            {
                // A missing entry shows up as an exception from the indexer, which the catch turns
                // into a pipeline error.
                runtimeConnection = ComponentMetaData.RuntimeConnectionCollection["EXCELCONNECTION"];
            }
            catch (Exception)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(ConnectionNotFoundHResult, out cancel, "AZURESTORAGECONNECTION");
                throw new PipelineComponentHResultException(ConnectionNotFoundHResult);
            }

            var cm = runtimeConnection.ConnectionManager;

            // A runtime connection can exist without an assigned manager; the error reports the
            // manager ID it refers to.
            if (cm == null)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(ConnectionManagerNotFoundHResult, out cancel, runtimeConnection.ConnectionManagerID);
                throw new PipelineComponentHResultException(ConnectionManagerNotFoundHResult);
            }

            try
            {
                // Convert.ToString turns a null result into an empty string rather than null.
                _connectionString = Convert.ToString(cm.AcquireConnection(null));
            }
            catch (Exception ex)
            {
                bool cancel;
                // The underlying exception message is logged under the general message code, while
                // the exception thrown uses the acquire-failed code.
                ErrorSupport.FireErrorWithArgs(ErrorWithMessageHResult, out cancel, ex.Message);
                throw new PipelineComponentHResultException(ConnectionAcquireFailedHResult);
            }
        }

        /// <summary>
        /// Reads "Region Mode" as an int, with 0 as the fallback, and casts it to the enum;
        /// SetupForExecute sends any value other than Region down the named-range path.
        /// </summary>
        private RegionMode RegionMode
        {
            get
            {
                return (RegionMode)GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection,
                    "Region Mode",
                    0);
            }
        }

        private string WorksheetName
        {
            get
            {
                return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, 
                    "Worksheet Name", 
                    string.Empty);
            }
        }

        /// <summary>
        /// Falls back to true, which matches the default that SetupProperties gives this property.
        /// </summary>
        private bool HasHeaders
        {
            get
            {
                return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, 
                    "First Row Contains Column Name", 
                    true);
            }
        }

        private string NamedRange
        {
            get
            {
                return GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, 
                    "Named Range", 
                    string.Empty);
            }
        }

        /// <summary>
        /// Falls back to 1 cast to OutputFormatStyle; SetupProperties creates the property with
        /// OutputFormatStyle.Formatted.
        /// </summary>
        private OutputFormatStyle OutputStyle
        {
            get
            {
                return (OutputFormatStyle)GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, 
                    "Output Format", 
                    1);
            }
        }

        // Runtime 
        protected override void SetupForExecute()
        {
            // Any failure here, such as a missing error output or column, is swallowed and leaves
            // _errorColumnIndex at -1.
            try
            {
                _errorColumnIndex = 
                    BufferManager.FindColumnByLineageID(ComponentMetaData.OutputCollection[1].Buffer, ComponentMetaData.OutputCollection[1].OutputColumnCollection["ErrorDescription"].LineageID);
            }
            catch
            {
                // noop
            }

            // get the culture for this project
            _cultureInfo = CultureInfo.GetCultureInfo(ComponentMetaData.LocaleID);

            // Buffer indexes only exist once execution buffers are assigned, so the mapping is
            // built here rather than at design time.
            _columnInfo = 
                GetColumnInfo();

            // Upper-cased with the invariant culture so the name checks ignore case; for example,
            // "devenv" becomes "DEVENV" and matches.
            string currentProcess = Process.GetCurrentProcess().ProcessName.ToUpper(CultureInfo.InvariantCulture);
            // Check to see if the task is executing in the debugger or has configured not to be licensed
            _isLicensed = !(
                currentProcess == "DTSDEBUGHOST" ||
                currentProcess == "DEVENV" ||
                currentProcess == "WORKFLOWXCHANGEWIZARD" ||
                currentProcess == "WORKFLOWXCHANGEWIZARD.VSHOST" ||
                currentProcess == "TFTESTINGAPP.VSHOST" ||
                currentProcess.Contains("GARBENIX.WORKBENCH") ||
                currentProcess.Contains("GARBENIX.SSISUNIT") ||
                currentProcess.Contains("SSISUNITTESTRUNNER"));

            if (!_isLicensed)
            {
                // We need to run the excel reader int another app domain because we could run into a bad image
                // format if not all of the proper Excel components are present.
                AppDomainSetup appDomainSetup = new AppDomainSetup
                {
                    ApplicationBase = AppDomain.CurrentDomain.BaseDirectory
                };

                // Gives the new domain host evidence for the MyComputer security zone.
                var evidence = new System.Security.Policy.Evidence();
                evidence.AddHost(
                    new System.Security.Policy.Zone(System.Security.SecurityZone.MyComputer));

                // The domain name is only a label; FinalizeInput unloads the domain through the
                // _appDomain reference.
                _appDomain = AppDomain.CreateDomain("Excel Writer Domain", evidence, appDomainSetup);

                // At this point there is enough information to create the import target
                _reader = new ExcelDataReader();

                // The full assembly and type names let the new domain load the same
                // ExcelDataReader type this assembly uses.
                var readerAssemblyName = typeof(ExcelDataReader).Assembly.FullName;
                var readerTypeName = typeof(ExcelDataReader).FullName;

                // Creates the reader inside _appDomain through its parameterless constructor,
                // since args is empty, and replaces the instance assigned just above.
                _reader = (ExcelDataReader)_appDomain.CreateInstanceAndUnwrap(
                    assemblyName: readerAssemblyName,
                    typeName: readerTypeName,
                    ignoreCase: false,
                    bindingAttr: System.Reflection.BindingFlags.Default,
                    binder: null,
                    args: new object[] { },
                    culture: CultureInfo.InvariantCulture,
                    activationAttributes: null);
            }
            else
            {
                // Without a separate domain, the reader runs in the current AppDomain.
                _reader = new ExcelDataReader();
            }

            // Both branches pass the metadata headers and header flag; only Region mode uses the
            // numeric row and column bounds, and every other mode reads the NamedRange string.
            switch (RegionMode)
            {
                case RegionMode.Region:
                    ExcelRangeSettings rangeSettings = GetRangeSettings();
                    _reader.Open(_connectionString, WorksheetName, rangeSettings, HasHeaders, GetMetadataHeaders(), OutputStyle);
                    break;

                default:
                    // Named Range
                    _reader.Open(_connectionString, WorksheetName, NamedRange, HasHeaders, GetMetadataHeaders(), OutputStyle);
                    break;
            }
        }

        /// <summary>
        /// For each column of output 0, follows ExternalMetadataColumnID to the external column,
        /// finds the buffer index by lineage ID, and reads the external column's "Index" property,
        /// falling back to 0, as SortKeyPosition. For example, a column whose external column has
        /// Index 2 is filled from _reader[2].
        /// </summary>
        private List<ColumnInfo> GetColumnInfo()
        {
            var list = new List<ColumnInfo>();

            IDTSOutput100 output = ComponentMetaData.OutputCollection[0];
            foreach (IDTSOutputColumn100 col in output.OutputColumnCollection)
            {
                IDTSExternalMetadataColumn100 eCol = ComponentMetaData.OutputCollection[0].ExternalMetadataColumnCollection.GetObjectByID(col.ExternalMetadataColumnID);

                var bufferIndex = BufferManager.FindColumnByLineageID(output.Buffer, col.LineageID);
                var sortKeyIndex = MetadataHelpers.GetCustomPropertyValueInCollection(eCol.CustomPropertyCollection, "Index", 0);

                list.Add(new ColumnInfo(col.ID, col.Name, bufferIndex, col.DataType, col.LineageID)
                { SortKeyPosition = sortKeyIndex });
            }

            return list;
        }

        // Edit Time
        public override DTSValidationStatus Validate()
        {
            // The license check runs before any metadata checks.
            Licensing.CheckLicense("IsExcelSourceEnabled");

            // A corrupt status from the base is returned at once; any other base status is kept
            // and returned at the end if none of the checks below fail.
            DTSValidationStatus status = base.Validate();

            if(status == DTSValidationStatus.VS_ISCORRUPT)
            {
                return status;
            }

            // A source must have no inputs and exactly two outputs: data at index 0 and the error
            // output at index 1, which SetupForExecute and PrimeOutput index directly.
            if(ComponentMetaData.InputCollection.Count != 0)
            {
                return DTSValidationStatus.VS_ISCORRUPT;
            }
            
            if(ComponentMetaData.OutputCollection.Count != 2)
            {
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            if(ComponentMetaData.OutputCollection[0].OutputColumnCollection.Count == 0)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(ErrorWithMessageHResult, out cancel, "No output columns have been defined.");

                return DTSValidationStatus.VS_ERROR;
            }

            // Dispositions must be on because PrimeOutput routes failing cells by the error row
            // disposition.
            if(!ComponentMetaData.UsesDispositions)
            {
                bool cancel;
                ErrorSupport.FireError(DispositionsNotUsedHResult, out cancel);

                return DTSValidationStatus.VS_ISCORRUPT;
            }

            // The worksheet name is required in both region modes, and the named range only in
            // NamedRange mode.
            if(string.IsNullOrEmpty(WorksheetName))
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(ErrorWithMessageHResult, out cancel, "Worksheet name has not been defined.");

                return DTSValidationStatus.VS_ERROR;
            }

            if(RegionMode == RegionMode.NamedRange)
            {
                if(string.IsNullOrEmpty(NamedRange))
                {
                    bool cancel;
                    ErrorSupport.FireErrorWithArgs(ErrorWithMessageHResult, out cancel, "Named ranged has not been defined.");

                    return DTSValidationStatus.VS_ERROR;
                }
            }

            // Get the options and validate the values
            ExcelRangeSettings rangeSettings = GetRangeSettings();
            // -1 means the range is open-ended. With ColumnStart 3, a ColumnEnd of 3 is rejected,
            // while 4 or -1 is accepted; this runs in NamedRange mode too.
            if(rangeSettings.ColumnEnd > -1 && rangeSettings.ColumnEnd <= rangeSettings.ColumnStart)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(ErrorWithMessageHResult, out cancel, "Column end must be greater than column starter if the value is not set to -1.");

                return DTSValidationStatus.VS_ERROR;
            }

            // Applies the same open-ended rule to rows; with RowStart 1, a RowEnd of 1 is rejected
            // and 2 is accepted.
            if(rangeSettings.RowEnd > -1 && rangeSettings.RowEnd <= rangeSettings.RowStart)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(ErrorWithMessageHResult, out cancel, "Row end must be greater than column starter if the value is not set to -1.");

                return DTSValidationStatus.VS_ERROR;
            }

            return status;
        }

        public override void PostExecute()
        {
            // The null-conditional calls allow for SetupForExecute never having created a reader.
            _reader?.Close();
            _reader?.Dispose();

            base.PostExecute();
        }

        /// <summary>
        /// Yields one header per output column, made of the external column's name and "Index"
        /// value, in the same column order that GetColumnInfo walks.
        /// </summary>
        private IList<ExcelHeader> GetMetadataHeaders()
        {
            return ComponentMetaData.OutputCollection[0].OutputColumnCollection
                .Cast<IDTSOutputColumn100>()
                .Select(x => ComponentMetaData.OutputCollection[0].ExternalMetadataColumnCollection.GetObjectByID(x.ExternalMetadataColumnID))
                .Select(x => new ExcelHeader(x.Name, MetadataHelpers.GetCustomPropertyValueInCollection(x.CustomPropertyCollection, "Index", 0)))
                .ToList();
        }

        /// <summary>
        /// The fallbacks of 1, -1, 1 and -1 match the defaults that SetupProperties creates, so a
        /// missing property reads as a range open from the first row and column.
        /// </summary>
        private ExcelRangeSettings GetRangeSettings()
        {
            // Get the options and validate the values
            var rangeSettings = new ExcelRangeSettings
            {
                ColumnStart = GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Column Start", 1),
                ColumnEnd = GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Column End", -1),
                RowStart = GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Row Start", 1),
                RowEnd = GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Row End", -1)
            };

            return rangeSettings;
        }

        protected override string InitialName
        {
            get { return "TF Excel Source"; }
        }

        protected override string InitialDescription
        {
            get { return "Used to read data from an excel spreadsheet"; }
        }

        /// <summary>
        /// Runs when the component is first added; it builds the connection slot, properties, data
        /// output, error output and ErrorDescription column in that order.
        /// </summary>
        protected override void SetupComponent()
        {
            ComponentMetaData.UsesDispositions = true;
            ComponentMetaData.Description = "TF Excel Source";
            ComponentMetaData.ContactInfo = "TF Excel Source;Example Vendor, Inc; Task Factory (c) 2009 - 2017 Example Vendor, Inc; http://www.vendor.example;support@vendor.example";
            
            var azureConnection = ComponentMetaData.RuntimeConnectionCollection.New();
            // AcquireConnections looks up this exact name.
            azureConnection.Name = "EXCELCONNECTION";
            azureConnection.Description = "Excel Connection";

            SetupProperties();

            ComponentMetaData.OutputCollection.New();
            ComponentMetaData.OutputCollection[0].Name = "Excel Source Output";
            // External metadata is used so that each column can carry its "Index" property, and
            // automatic external metadata validation is turned off.
            ComponentMetaData.OutputCollection[0].ExternalMetadataColumnCollection.IsUsed = true;
            // Ignore-failure is the default disposition; PrimeOutput reads this setting to decide
            // what happens to a cell that cannot be converted.
            ComponentMetaData.OutputCollection[0].ErrorRowDisposition = DTSRowDisposition.RD_IgnoreFailure;
            ComponentMetaData.ValidateExternalMetadata = false;

            // Creates the second output that Validate requires and that SetupForExecute and
            // PrimeOutput address as OutputCollection[1].
            AddErrorOutput("Excel Source Error Output", 0, 0);

            IDTSOutputColumn100 errorColumn = ComponentMetaData.OutputCollection[1].OutputColumnCollection.New();
            errorColumn.Name = "ErrorDescription";
            // Error messages longer than 1024 characters are cut to fit this column.
            errorColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);
        }

        #region Properties

        /// <summary>
        /// The defaults given here are the same values the property getters and GetRangeSettings
        /// fall back to.
        /// </summary>
        private void SetupProperties()
        {
            CreateCustomProperty("Column Start",
                "The first column to read data from",
                1,
                string.Empty,
                isRequired: true);

            CreateCustomProperty("Column End",
                "The last column to read data from",
                -1,
                string.Empty,
                isRequired: true);

            CreateCustomProperty("Row Start",
                "The first row to read data from",
                1, 
                string.Empty, 
                isRequired: true);

            CreateCustomProperty("Row End",
                "The last row to read data from",
                -1, string.Empty, isRequired: true);

            CreateCustomProperty("Worksheet Name",
                "The name of the worksheet to read data from",
                string.Empty, string.Empty, isRequired: true);

            CreateCustomProperty("Named Range",
                "Named range to use when reading data",
                string.Empty, string.Empty, isRequired: true);

            // The enum's assembly-qualified name is stored as the type converter for this
            // property.
            CreateCustomProperty("Region Mode",
                "The mode of which to read the region from the excel spreadsheet",
                RegionMode.Region,
                typeof(RegionMode).AssemblyQualifiedName,
                isRequired: true);

            CreateCustomProperty("First Row Contains Column Name",
                "Indicated if the first row of data contains the column names",
                true, string.Empty, isRequired: true);

            CreateCustomProperty("Output Format", 
                "The format to read the rows out of the spreadsheet",
                OutputFormatStyle.Formatted, typeof(OutputFormatStyle).AssemblyQualifiedName, isRequired: true);
        }

        #endregion

        /// <summary>
        /// The position and name arguments are not used: the new external column is appended with
        /// the fixed name "NewColumn" as DT_WSTR of length 250, and a matching output column is
        /// created and linked to it.
        /// </summary>
        public override IDTSExternalMetadataColumn100 InsertExternalMetadataColumnAt(int iID, int iExternalMetadataColumnIndex, string strName, string strDescription)
        {
            IDTSExternalMetadataColumn100 column = ComponentMetaData.OutputCollection.GetObjectByID(iID).ExternalMetadataColumnCollection.New();

            column.Name = "NewColumn";
            column.DataType = DataType.DT_WSTR;
            column.Length = 250;

            IDTSCustomProperty100 property = column.CustomPropertyCollection.New();
            property.Name = "Index";
            // Count minus one after New() is the zero-based position of the new column; the third
            // column added gets Index 2, which becomes its reader ordinal.
            property.Value = ComponentMetaData.OutputCollection.GetObjectByID(iID).ExternalMetadataColumnCollection.Count - 1;

            // Add Column to Output
            IDTSOutputColumn100 outputColumn = ComponentMetaData.OutputCollection.GetObjectByID(iID).OutputColumnCollection.New();

            outputColumn.Name = "NewColumn";
            outputColumn.SetDataTypeProperties(DataType.DT_WSTR,250 , 0, 0, 0);
            // This link is what GetColumnInfo and GetMetadataHeaders follow from the output column
            // to its "Index".
            outputColumn.ExternalMetadataColumnID = column.ID;

            return column;
        }

        /// <summary>
        /// Defers entirely to the base implementation.
        /// </summary>
        public override void SetExternalMetadataColumnDataTypeProperties(int iID, int iExternalMetadataColumnID, DataType eDataType, int iLength, int iPrecision, int iScale, int iCodePage)
        {
            base.SetExternalMetadataColumnDataTypeProperties(
                iID,
                iExternalMetadataColumnID,
                eDataType,
                iLength,
                iPrecision,
                iScale,
                iCodePage);
        }

        // Set Output Column (Output Buffer)
        public override void SetOutputColumnDataTypeProperties(int iOutputID, int iOutputColumnID, DataType eDataType, int iLength, int iPrecision, int iScale, int iCodePage)
        {
            // Get the output with the given ID
            IDTSOutput100 output = ComponentMetaData.OutputCollection.GetObjectByID(iOutputID);
            // Unknown output or column IDs are reported to the designer as COMExceptions.
            if (output == null)
            {
                throw new COMException("Unable to find Output.");
            }

            // Find the external metadata column that should be updated
            IDTSOutputColumn100 oColumn = output.OutputColumnCollection.GetObjectByID(iOutputColumnID);
            if (oColumn == null)
            {
                throw new COMException("Unable to find Output Column.");
            }

            // Save the existing data type settings
            DataType oldDataType = oColumn.DataType;
            // The old settings are captured so that a rejected change can be rolled back.
            int oldLength = oColumn.Length;
            int oldPrecision = oColumn.Precision;
            int oldScale = oColumn.Scale;
            int oldCodePage = oColumn.CodePage;

            try
            {
                // Try to update the datatype
                oColumn.SetDataTypeProperties(eDataType, iLength, iPrecision, iScale, iCodePage);
            }
            catch (COMException ex)
            {
                // Fire an error, revert to the old datatype and rethrow the exception
                bool pbCancel;
                // Fires the COM error code so the designer sees why the type change was refused.
                ErrorSupport.FireError(ex.ErrorCode, out pbCancel);

                // Revert the datatype to teh old one on the column
                oColumn.SetDataTypeProperties(oldDataType, oldLength, oldPrecision, oldScale, oldCodePage);
                // Rethrows after restoring the old type so the caller still sees the failure with
                // the column unchanged.
                throw;
            }
        }

        /// <summary>
        /// Left empty because this source has no inputs.
        /// </summary>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
        }

        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
        }

        /// <summary>
        /// Left empty because rows are produced in PrimeOutput, not through input buffers.
        /// </summary>
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            // This is a source adapter and does not have PR
        }

        /// <summary>
        /// Reads every row from _reader into buffers[0], and buffers[1] is used as the error buffer
        /// only when exactly two buffers arrive. A cell that fails conversion is handled by the
        /// single disposition set on output 0, which applies to every column.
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

            // With no main buffer, the method returns without reading any rows or ending a rowset.
            if (buffers.Length < 1)
            {
                return;
            }

            PipelineBuffer outputBuffer = buffers[0];

            if (outputBuffer == null)
            {
                return;
            }

            // Set a default if not redirected
            PipelineBuffer errorBuffer = null;
            if (buffers.Length == 2)
            {
                errorBuffer = buffers[1];
            }

            // Read once before the loop, so every cell failure in every row follows this one
            // setting.
            DTSRowDisposition errorRowDisposition = ComponentMetaData.OutputCollection[0].ErrorRowDisposition;

            while (_reader.Read())
            {
                outputBuffer.AddRow();
                
                // Loop through the data we take in and populat the data into the output fields
                foreach (var columnInfo in _columnInfo)
                {
                    ColumnInfo capturedColumn = columnInfo;

                    try
                    {
                        // SortKeyPosition is the external column's "Index", so this picks the
                        // reader field by that ordinal, not by column name.
                        var v = _reader[capturedColumn.SortKeyPosition];
                        SetBufferValue(outputBuffer, capturedColumn.DataType, capturedColumn.BufferIndex, v);
                    }
                    catch (Exception ex)
                    {
                        string errorMessage = ex.Message;

                        if (ex is DoesNotFitBufferException)
                        {
                            // The message reads the failing cell again from the reader so that its
                            // raw value appears in the text.
                            errorMessage = $"Column '{capturedColumn.Name}' could not fit data into buffer. Value was '{_reader[capturedColumn.SortKeyPosition]}'";
                        }
                        else
                        {
                            errorMessage = $"Error '{ex.Message}' was caused by column '{capturedColumn.Name}'. Value was '{_reader[capturedColumn.SortKeyPosition]}'";
                        }

                        // With ignore-failure, the failing column keeps whatever AddRow gave it,
                        // and the remaining columns of the row are still filled.
                        if (errorRowDisposition == DTSRowDisposition.RD_IgnoreFailure)
                        {
                            // Skip this column and go on with the next one
                            continue;
                        }
                        else if (errorRowDisposition == DTSRowDisposition.RD_FailComponent)
                        {
                            // Truncation happened so fail the task, otherwise NoOps or Truncation
                            // were taken care of by the component.
                            bool cancel;
                            // Two errors are fired, the cell message and then the component
                            // identification, and the throw then stops the data flow.
                            ErrorSupport.FireErrorWithArgs(ErrorWithMessageHResult, out cancel, errorMessage);

                            ErrorSupport.FireErrorWithArgs(ProcessInputFailedHResult, out cancel, ComponentMetaData.IdentificationString);

                            throw new PipelineComponentHResultException(ProcessInputFailedHResult);
                        }
                        else if (errorRowDisposition == DTSRowDisposition.RD_RedirectRow && errorBuffer != null)
                        {
                            // The bad row leaves the data output and is rebuilt in the error
                            // buffer, where AddDataRow copies each column that converts and skips
                            // the ones that fail.
                            outputBuffer.RemoveRow(); // remove the bad row

                            errorBuffer.AddRow();
                            AddDataRow(errorBuffer, _columnInfo, _reader);

                            // Cut to 1024 characters to fit the ErrorDescription column; a
                            // 1500-character message keeps only its first 1024.
                            errorBuffer[_errorColumnIndex] = errorMessage.Length > 1024 ? errorMessage.Substring(0, 1024) : errorMessage;
                            // Records the error output ID, the fixed code 1000 and the ID of the
                            // column that failed.
                            errorBuffer.SetErrorInfo(
                                ComponentMetaData.OutputCollection[1].ID,
                                ErrorOutputErrorCode,
                                capturedColumn.Id);

                            // The row has moved to the error buffer, so its remaining columns are
                            // not processed.
                            break; // exit foreach
                        }
                    }
                }
            }

            // Both rowsets end only after the reader has no more rows.
            outputBuffer.SetEndOfRowset();
            errorBuffer?.SetEndOfRowset();
        }

        /// <summary>
        /// Copies a row on a best-effort basis; a column that fails conversion is skipped silently
        /// so that the rest of the row still reaches the error output.
        /// </summary>
        private void AddDataRow(PipelineBuffer buffer, List<ColumnInfo> columns, ExcelDataReader excelDataReader)
        {
            foreach (var columnInfo in columns)
            {
                try
                {
                    var v = excelDataReader[columnInfo.SortKeyPosition];
                    SetBufferValue(buffer, columnInfo.DataType, columnInfo.BufferIndex, v);
                }
                catch (Exception)
                {
                    // NOOP
                }
            }
        }

        /// <summary>
        /// Converts one reader value to the column's SSIS type and writes it at bufferIndex.
        /// Conversion exceptions propagate to the caller, where PrimeOutput applies the disposition
        /// and AddDataRow ignores them.
        /// </summary>
        private void SetBufferValue(PipelineBuffer buffer, DataType dataType, int bufferIndex, object value)
        {
            // Handle nulls and empty strings for all types except a true string
            if (value == null)
            {
                buffer.SetNull(bufferIndex);
                return;
            }

            // For non-string types, a value whose invariant text is empty becomes NULL. For
            // example, "" in a DT_I4 column is stored as NULL instead of failing conversion, while
            // a DT_WSTR column stores "".
            if (dataType != DataType.DT_WSTR && dataType != DataType.DT_STR)
            {
                if (string.IsNullOrEmpty(Convert.ToString(value, CultureInfo.InvariantCulture)))
                {
                    buffer.SetNull(bufferIndex);
                    return;
                }
            }

            switch (dataType)
            {
                case DataType.DT_BYTES:
                case DataType.DT_IMAGE:
                // These blob types are stored as UTF-16 bytes of the invariant text. For example,
                // "AB" becomes 4 bytes.
                case DataType.DT_NTEXT:     // Be forgiving if it seems to be unicode
                    buffer.AddBlobData(bufferIndex, Encoding.Unicode.GetBytes(Convert.ToString(value, CultureInfo.InvariantCulture)));
                    break;
                case DataType.DT_TEXT:
                    // DT_TEXT is encoded with the code page of the output column that owns this
                    // buffer index, as found by GetCodePage.
                    buffer.AddBlobData(bufferIndex, Encoding.GetEncoding(GetCodePage(bufferIndex)).GetBytes(Convert.ToString(value, CultureInfo.InvariantCulture)));
                    break;
                case DataType.DT_BOOL:
                    // Typed conversions use the component locale, so text cells are parsed by that
                    // culture's number and date formats.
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
                case DataType.DT_DBTIMESTAMPOFFSET:
                    DateTime dtTemp = Convert.ToDateTime(value, _cultureInfo);

                    // The implicit DateTime-to-DateTimeOffset conversion applies the local time
                    // zone offset unless the DateTime's Kind is Utc, in which case the offset is
                    // zero.
                    DateTimeOffset tmpDtOffset = (DateTimeOffset)dtTemp;

                    buffer[bufferIndex] = tmpDtOffset;
                    break;
                case DataType.DT_DBTIME:
                    // The value is turned into invariant text, then parsed as a time span; for
                    // example, "01:30:00" becomes 1 hour 30 minutes.
                    var temp = TimeSpan.Parse(Convert.ToString(value, CultureInfo.InvariantCulture), _cultureInfo);
                    buffer[bufferIndex] = temp;
                    break;
                case DataType.DT_GUID:
                    // The text must be in a GUID format, or the constructor throws and
                    // PrimeOutput's disposition handling takes over.
                    buffer[bufferIndex] = new Guid(Convert.ToString(value, CultureInfo.InvariantCulture));
                    break;
                case DataType.DT_I1:
                    // An out-of-range value throws OverflowException; for example, 200 in a DT_I1
                    // column fails, because sbyte tops out at 127.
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
                case DataType.DT_STR:
                case DataType.DT_WSTR:
                    // String columns also use the component locale, so a numeric cell is written
                    // as locale-formatted text.
                    buffer[bufferIndex] = Convert.ToString(value, _cultureInfo);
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
                case DataType.DT_NULL:
                    buffer.SetNull(bufferIndex);
                    break;
                default:
                    // Any other type gets the reader value unchanged.
                    buffer[bufferIndex] = value;
                    break;
            }
        }

        /// <summary>
        /// Scans the columns of output 0 for the one whose lineage maps to bufferIndex and returns
        /// its code page, or 0 when none matches; the scan is repeated for each DT_TEXT value.
        /// </summary>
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

        protected override void FinalizeInput(int inputId)
        {
            // Unloads the domain only on the path that created it in SetupForExecute.
            if (!_isLicensed)
            {
                AppDomain.Unload(_appDomain);
            }
        }

        /// <summary>
        /// Left empty, so no metadata changes are made when the component version changes.
        /// </summary>
        protected override void UpgradeComponent(int version)
        {
        }
    }
}
