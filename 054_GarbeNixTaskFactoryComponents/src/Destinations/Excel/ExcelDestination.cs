/*
 * Implements a data-flow destination adapter that writes incoming pipeline rows to a worksheet
 * through an ExcelDataWriter. At design time it creates the component's custom properties, a
 * runtime connection named EXCELCONNECTION, one input, and an error output carrying an
 * ErrorDescription column. It also gives each attached input column header, mapping and style
 * properties. At run time AcquireConnections resolves the file path, SetupForExecute turns the
 * input columns and properties into a column list and builds the writer, ProcessBuffer passes
 * buffers to it, and FinalizeInput finishes and closes the document. The path, the writer and the
 * optional separate AppDomain are state shared across these steps, so those steps depend on
 * running in that order.
 */
using System;
using System.Collections.Generic;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;
using System.Security;
using System.Security.Policy;
using System.Reflection;
using GarbeNix.TaskFactory.Components.Sources.Excel;
using System.Diagnostics;
using System.Globalization;
using GarbeNix.TaskFactory.Components;

namespace GarbeNix.TaskFactory.Components.Destinations.Excel
{
    /// <summary>
    /// Registers the class as a destination adapter with its icon, design-time UI type and display
    /// name. CurrentVersion is 1, which matches the empty UpgradeComponent below.
    /// </summary>
    [global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Never)]
    [global::System.Runtime.InteropServices.ComVisible(false)]
    [DtsPipelineComponent(
        IconResource = "GarbeNix.TaskFactory.Components.Resources.ExcelDestination.ico",
        ComponentType = ComponentType.DestinationAdapter,
        UITypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.Excel.ExcelDestinationUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
        CurrentVersion = 1,
        LocalizationType = typeof(ExcelDestination),
        DisplayName = "TF Excel Destination"
        )]
    public class ExcelDestination : ComponentBase, IDisposable
    {
        /// <summary>
        /// Column descriptions built from the input columns in SetupForExecute and passed unchanged
        /// to the writer's constructor.
        /// </summary>
        private List<ExcelColumnInfo> _columns;
        /// <summary>
        /// File path taken from the connection manager in AcquireConnections. It is reset to null
        /// there first, so it stays null if the lookup fails.
        /// </summary>
        private string _filePath;
        /// <summary>
        /// Writer that receives every buffer. It lives either in this AppDomain or in the separate
        /// one held by _appDomain.
        /// </summary>
        private ExcelDataWriter _writer;
        /// <summary>
        /// Set only when the writer is created in its own domain. FinalizeInput unloads it under
        /// the same flag test.
        /// </summary>
        private AppDomain _appDomain;
        /// <summary>
        /// True when the current process name matches none of the names listed in SetupForExecute.
        /// In that case no separate AppDomain is made.
        /// </summary>
        private bool _isRunningOutOfBids;

        #region Private Methods

        private string SheetName
        {
            get
            {
                // Empty string is the fallback here, and Validate reports the component as broken
                // when the name is empty.
                return GetCustomPropertyValueInCollection<string>(
                    ComponentMetaData.CustomPropertyCollection, "Worksheet Name", String.Empty);
            }
        }

        private bool FirstRowContainsColumnNames
        {
            get
            {
                return GetCustomPropertyValueInCollection<bool>(
                     ComponentMetaData.CustomPropertyCollection, "First Row Contains Column Name",
                     true);

            }
        }

        private bool CreateTable
        {
            get
            {
                return GetCustomPropertyValueInCollection<bool>(
                     ComponentMetaData.CustomPropertyCollection, "Create Table",
                     true);
            }
        }

        private string TableName
        {
            get
            {
                return GetCustomPropertyValueInCollection<string>(
                    ComponentMetaData.CustomPropertyCollection, "Table Name", String.Empty);
            }
        }

        private bool CreateTableAutoFilters
        {
            get
            {
                return GetCustomPropertyValueInCollection<bool>(
                     ComponentMetaData.CustomPropertyCollection, "Create Table Auto Filters",
                     true);

            }
        }

        private int RowStart
        {
            get
            {
                // Passes 1 as the fallback row position handed to the writer.
                return GetCustomPropertyValueInCollection<int>(
                    ComponentMetaData.CustomPropertyCollection,
                    "Row Start", 1);

            }
        }

        private int ColumnStart
        {
            get
            {
                // Passes 1 as the fallback column position handed to the writer.
                return GetCustomPropertyValueInCollection<int>(
                   ComponentMetaData.CustomPropertyCollection,
                   "Column Start", 1);
            }
        }

        private ExistingDataOption ExistingDataOption
        {
            get
            {
                // The property is read as an int and cast to the enum. The fallback is the raw
                // value 1, not a named member.
                return (ExistingDataOption) GetCustomPropertyValueInCollection<int>(
                     ComponentMetaData.CustomPropertyCollection, "Existing Data Option",
                     1);

            }
        }

        #endregion

        #region Protected Methods required

        protected override void SetupForExecute()
        {
            // Reads the input buffer, so the buffer layout must already be available when this
            // runs.
            _columns = BuildColumnsList();
            
            // Stays -1 when the ErrorDescription lookup throws, because the empty catch swallows
            // the error. The writer then receives -1 as the error column index.
            int index = -1;
            try
            {
                index =
                    BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection[0].Buffer,
                        ComponentMetaData.OutputCollection[0].OutputColumnCollection["ErrorDescription"].LineageID);
            }
            catch
            {}

             // Upper-cased with the invariant culture so the comparisons below do not depend on
             // the current culture.
             var processName =
                Process.GetCurrentProcess().ProcessName.ToUpper(System.Globalization.CultureInfo.InvariantCulture);

            // Exact matches are used for some names and substring matches for the rest, so any
            // process name containing one of the last three strings also counts as listed.
            _isRunningOutOfBids = processName != "DTSDEBUGHOST" && processName != "DEVENV" &&
                                  processName != "WORKFLOWXCHANGEWIZARD" &&
                                  processName != "WORKFLOWXCHANGEWIZARD.VSHOST" && processName != "TFTESTINGAPP.VSHOST" &&
                                  !processName.Contains("GARBENIX.WORKBENCH") &&
                                  !processName.Contains("GARBENIX.SSISUNIT") &&
                                  !processName.Contains("SSISUNITTESTRUNNER");

            if (!_isRunningOutOfBids)
            {
                // The new domain reuses this domain's base directory, so it can load the same
                // assemblies.
                var apSetup = new AppDomainSetup();
                apSetup.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory;

                var evidence = new Evidence();
                // Gives the new domain MyComputer zone host evidence.
                evidence.AddHostEvidence(new Zone(SecurityZone.MyComputer));

                _appDomain = AppDomain.CreateDomain("Excel Writer Domain", evidence, apSetup);
                // Builds the writer inside the new domain through the constructor that matches
                // this argument array. The array order must stay the same as the direct
                // construction in the else branch. _filePath must already have been set by
                // AcquireConnections.
                _writer =
                    (ExcelDataWriter)
                        _appDomain.CreateInstanceAndUnwrap(typeof (ExcelDataWriter).Assembly.FullName,
                            typeof (ExcelDataWriter).FullName, false, BindingFlags.Default, null,
                            new object[]
                            {
                                _filePath, SheetName, _columns, ExistingDataOption, FirstRowContainsColumnNames,
                                CreateTable, TableName, CreateTableAutoFilters, RowStart, ColumnStart,
                                ComponentMetaData.OutputCollection[0].ID, index,
                                ComponentMetaData.OutputCollection[0].ErrorRowDisposition
                            }, CultureInfo.InvariantCulture, null);
            }
            else
            {
                // Same arguments as above, but the writer is created in the current domain.
                _writer = new ExcelDataWriter(_filePath, SheetName, _columns, ExistingDataOption,
                                FirstRowContainsColumnNames,
                                CreateTable, TableName, CreateTableAutoFilters, RowStart, ColumnStart,
                                ComponentMetaData.OutputCollection[0].ID, index,
                                ComponentMetaData.OutputCollection[0].ErrorRowDisposition);
            }

        }
        #endregion

        #region Connections

        public override void AcquireConnections(object transaction)
        {
            _filePath = null;
            IDTSRuntimeConnection100 connection;
            IDTSConnectionManager100 connectionManager;

            // Get the runtime connection using the runtimeconnectionCollection[id]
            try
            {
                // The name must match the runtime connection created in SetupComponent. A missing
                // entry throws, which is turned into an error event and an HRESULT exception.
                connection = ComponentMetaData.RuntimeConnectionCollection["EXCELCONNECTION"];
            }
            catch (Exception)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1071611878, out cancel, new object[] { "EXCELCONNECTION" });
                throw new PipelineComponentHResultException(-1071611878);
            }

            // Use the runtime connection to get the connection manager
            connectionManager = connection.ConnectionManager;
            // A connection that is not bound to a manager is reported with its manager ID and
            // fails the call.
            if (connectionManager == null)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1071611877, out cancel, new object[] { connection.ConnectionManagerID });
                throw new PipelineComponentHResultException(-1071611877);
            }

            // Ask the connection manager for the path of the Excel file
            try
            {
                // The manager's AcquireConnection result is converted to text and used as the file
                // path. Any exception is reported with its message and rethrown as an HRESULT
                // exception.
                _filePath = Convert.ToString(connectionManager.AcquireConnection(null),
                    CultureInfo.InvariantCulture);
            }
            catch (Exception e)
            {
                bool bCancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out bCancel, new object[] { e.Message });
                throw new PipelineComponentHResultException(-1071611876);
            }
        }
        #endregion

        #region Validation

        public override DTSValidationStatus Validate()
        {

            //Check for license before working with anything else
            Licensing.CheckLicense("IsExcelDestinationEnabled");

            // A corrupt result from the base class is returned at once. Other base results can
            // still be downgraded by the checks below.
            var validStatus = base.Validate();
            if (validStatus == DTSValidationStatus.VS_ISCORRUPT)
                return validStatus;

            // Exactly one input and one output are required, because later code indexes
            // InputCollection[0] and OutputCollection[0] directly.
            if (ComponentMetaData.InputCollection.Count != 1)
                return DTSValidationStatus.VS_ISCORRUPT;

            if (ComponentMetaData.OutputCollection.Count != 1)
                return DTSValidationStatus.VS_ISCORRUPT;

            // Dispositions must be on, since SetupComponent sets this flag and the writer receives
            // the error row disposition.
            if (!ComponentMetaData.UsesDispositions)
            {
                bool cancel;
                ErrorSupport.FireError(-1073450961, out cancel);
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            // A missing sheet name gives VS_ISBROKEN rather than VS_ISCORRUPT, so the user can fix
            // it in the editor.
            if (string.IsNullOrEmpty(SheetName))
            {
                bool bCancel = false;
                ErrorSupport.FireErrorWithArgs(-1073548540, out bCancel, new object[] { "Worksheet name has not been defined." });
                return DTSValidationStatus.VS_ISBROKEN;
            }

            return validStatus;
        }

        #endregion

        #region Overrides

        protected override string InitialName
        {
            get { return "TF Excel Destination"; }
        }

        protected override string InitialDescription
        {
            get { return "Sends data to an excel spreadsheet."; }
        }

        protected override void SetupComponent()
        {
            // Turns on error row dispositions, which Validate requires.
            ComponentMetaData.UsesDispositions = true;
            ComponentMetaData.Description = "TF Excel Destination";
            ComponentMetaData.ContactInfo = "TF Excel Destination;GarbeNix, Inc; Task Factory (c) 2009 - 2016 GarbeNix, Inc; http://www.garbenix.example;support@garbenix.example";

            // Creates the connection slot that AcquireConnections later looks up by the name
            // EXCELCONNECTION.
            IDTSRuntimeConnection100 connection = ComponentMetaData.RuntimeConnectionCollection.New();
            connection.Name = "EXCELCONNECTION";
            connection.Description = "Excel Connection";

            CreateCustomProperties();

            IDTSInput100 input = ComponentMetaData.InputCollection.New();
            input.Name = "Excel Destination Input";
            // Marks the input as having side effects, so the engine keeps the component even
            // though it has no regular downstream output.
            input.HasSideEffects = true;
            input.ExternalMetadataColumnCollection.IsUsed = false;
            input.ErrorOrTruncationOperation = "Insert";
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent;

            // Adds the error output that becomes OutputCollection[0], then gives it the
            // ErrorDescription column whose lineage SetupForExecute searches for.
            AddErrorOutput("Excel Destination Error Output", 0, 0);

            IDTSOutputColumn100 outputColumn = ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();
            outputColumn.Name = "ErrorDescription";
            // Unicode string column with a length of 1024 characters.
            outputColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);
        }

        private void CreateCustomProperties()
        {
            CreateCustomProperty("Column Start",
                 "The first column to read data from", 1, string.Empty, true);

            CreateCustomProperty("Row Start",
                 "The first row to read data from", 1, string.Empty, true);

            CreateCustomProperty("Worksheet Name",
                 "The name of the worksheet to read data from",
                 string.Empty, string.Empty, true);

            CreateCustomProperty("First Row Contains Column Name",
                 "Indicated if the first row of data contains the column names", true, string.Empty, true);

            // The default is stored as the enum member together with its type name. The getter
            // above reads it back as an int.
            CreateCustomProperty("Existing Data Option",
                "Indicates which option to use to write the sheet data when existing data is in the destination sheet", Destinations.Excel.ExistingDataOption.Clear, typeof(ExistingDataOption).AssemblyQualifiedName, true);

            // This creates the property with false, while the getter's fallback is true. The
            // fallback is used only when the property cannot be read.
            CreateCustomProperty("Create Table",
                "Use this option to create a table based on the data written to the spreadsheet", false, string.Empty, true);

            CreateCustomProperty("Table Name",
                "The name of the table being created", String.Empty, string.Empty, true);

            CreateCustomProperty("Create Table Auto Filters",
                "Indicates whether to create the table with auto filters", false, string.Empty, true);
        }

        public override void OnInputPathAttached(int inputID)
        {
            // Fills the input columns from the virtual input of the attached path before the
            // per-column properties are added.
            SetupInputColumnsFromVirtualInput(ComponentMetaData.InputCollection.GetObjectByID(inputID));
            
            // One-based counter that gives consecutive columns consecutive sheet columns. For
            // example, the third input column gets the name GetExcelColumnName returns for 3.
            int excelColumnStart = 1;
            foreach (IDTSInputColumn100 column in ComponentMetaData.InputCollection[0].InputColumnCollection)
            {
                // The header defaults to the input column's own name.
                MetadataHelpers.CreateCustomPropertyInCollection(column.CustomPropertyCollection, "Excel Column Header",
                    string.Empty, column.Name, string.Empty,  true);

                MetadataHelpers.CreateCustomPropertyInCollection(column.CustomPropertyCollection, "Excel Column Mapping",
                    string.Empty, ExcelMetadataReader.GetExcelColumnName(excelColumnStart), string.Empty, true);

                MetadataHelpers.CreateCustomPropertyInCollection(column.CustomPropertyCollection, "Style",
                    String.Empty, String.Empty, String.Empty, true);

                excelColumnStart += 1;
            }
        }

        private List<ExcelColumnInfo> BuildColumnsList()
        {
            var cols = new List<ExcelColumnInfo>();

            IDTSInput100 input = ComponentMetaData.InputCollection[0];
            
            foreach (IDTSInputColumn100 inputColumn in input.InputColumnCollection)
            {
                // Lineage lookup into the runtime buffer. This is why the list can only be built
                // once execution has started.
                int bufferColumnIndex = BufferManager.FindColumnByLineageID(input.Buffer, inputColumn.LineageID);

                // Converts the stored mapping name back to a number. That number becomes both the
                // target column and the sort key, so output order follows the sheet column rather
                // than the input order.
                var excelColumn = (int)ExcelMetadataReader.ConvertColumnNameToIndex(MetadataHelpers.GetCustomPropertyValueInCollection<string>(inputColumn.CustomPropertyCollection, "Excel Column Mapping", string.Empty));
                var style = MetadataHelpers.GetCustomPropertyValueInCollection<string>(inputColumn.CustomPropertyCollection, "Style", string.Empty);
                var excelColumnHeader = MetadataHelpers.GetCustomPropertyValueInCollection<string>(inputColumn.CustomPropertyCollection, "Excel Column Header", string.Empty) ;
            
                cols.Add(new ExcelColumnInfo(inputColumn.ID, inputColumn.Name, bufferColumnIndex, inputColumn.DataType, inputColumn.LineageID,  style, excelColumnHeader, excelColumn) {SortKeyPosition = excelColumn});
            }

            return cols;
        }

        /// <summary>
        /// No extra per-column processing is done after an input column is added.
        /// </summary>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn,
                                                       DTSUsageType usageType)
        {
        }

        /// <summary>
        /// Leaves all usage types accepted for virtual input columns.
        /// </summary>
        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn,
                                                  DTSUsageType usageType)
        {
        }

        protected override void ProcessBuffer(Int32 inputId, PipelineBuffer buffer)
        {
            // An empty buffer flagged EndOfRowset is not passed to the writer. The document is finished
            // in FinalizeInput.
            if (buffer.EndOfRowset && buffer.RowCount == 0)
                return;

            // Wraps the engine buffer before handing it to the writer, which may live in another
            // AppDomain.
            var wrapper = new PipelineBufferWrapper(buffer);

            try
            {

                _writer.Write(wrapper);
            }
            catch (Exception ex)
            {
                // Any writer failure is raised as an error event with its message and then fails
                // the component through an HRESULT exception.
                bool cancel = false;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { ex.Message });
                throw new PipelineComponentHResultException(-1071607563);
            }
        }


        protected override void FinalizeInput(int inputId)
        {
            // Reports the writer's row count to a pipeline performance counter before the document
            // is finished.
            ComponentMetaData.IncrementPipelinePerfCounter(103u, (uint)_writer.NumberOfRowsWritten);

            // The document is finished and closed before the domain is unloaded, because the
            // writer lives in that domain.
            _writer.FinishDocument();
            _writer.Close();

        
            if(!_isRunningOutOfBids)
                AppDomain.Unload(_appDomain);
        }

        protected override void UpgradeComponent(int version)
        { }
        #endregion

        /// <summary>
        /// Can be called repeatedly, because the writer is nulled after disposal and the
        /// null-conditional call skips a null writer.
        /// </summary>
        public void Close()
        {
            _writer?.Dispose();
            _writer = null;
        }

        ~ExcelDestination()
        {
            // Passes false, so the finalizer path does not touch the writer, which may already
            // have been collected.
            Dispose(false);
        }

        public void Dispose()
        {
            Dispose(true);
            // Managed cleanup is complete, so the finalizer no longer needs to run.
            GC.SuppressFinalize(this);
        }

        private void Dispose(bool disposing)
        {
            // Closes the writer only when called from Dispose, not from the finalizer.
            if (disposing)
            {
                Close();
            }
        }
    }
}
