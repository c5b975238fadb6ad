/*
 * Writes the rows of a data flow component's single input to a worksheet through an
 * ExcelDataWriter. AcquireConnections gets a connection string from the runtime connection.
 * SetupForExecute then uses that string, the column list, the custom property values and the error
 * output settings to build the writer, so AcquireConnections has to run first. Depending on the
 * host process name, the writer is either constructed directly or created inside a separate
 * AppDomain. ProcessBuffer hands each buffer that holds rows to the writer, and FinalizeInput
 * records the row count, finishes and closes the writer, and unloads the AppDomain if one was
 * made.
 */
namespace GarbeNix.TaskFactory.Components.Destinations.Excel
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Globalization;
    using System.ComponentModel;
    using System.Reflection;
    using System.Security.Policy;
    using System.Runtime.InteropServices;
    using Microsoft.SqlServer.Dts.Pipeline;
    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
    using Microsoft.SqlServer.Dts.Runtime.Wrapper;

    /// <summary>
    ///     Represents a destination for data to be written to an excel spread sheet.
    /// </summary>
    [DtsPipelineComponent(
        ComponentType = ComponentType.DestinationAdapter,
        DisplayName = "TF Excel Destination",
        CurrentVersion = 1,
        UITypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.Excel.ExcelDestinationUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
        LocalizationType = typeof(ExcelDestination),
        IconResource = "GarbeNix.TaskFactory.Components.Resources.ExcelDestination.ico"
        )]
    [EditorBrowsable(EditorBrowsableState.Never), ComVisible(false)]
    public class ExcelDestination : ComponentBase, IDisposable
    {
        #region Constructor

        /// <summary>
        ///     Initializes a new instance of the <see cref="ExcelDestination"/> class.
        /// </summary>
        public ExcelDestination()
        {
        }

        #endregion

        #region Class level variables

        /// <summary>
        /// Built by GetColumnInfo in SetupForExecute with one entry per input column, then passed
        /// to the writer's constructor.
        /// </summary>
        private List<ExcelColumnInfo> columnInfo;
        /// <summary>
        /// Cleared at the start of AcquireConnections and filled from the connection manager, so it
        /// stays null when acquisition throws.
        /// </summary>
        private string excelConnectionString;
        /// <summary>
        /// Created in SetupForExecute either locally or through unitTestingDomain, used by
        /// ProcessBuffer and FinalizeInput, and released by Close.
        /// </summary>
        private ExcelDataWriter excelWriter;
        /// <summary>
        /// True when the process name matches none of the names checked in SetupForExecute; then
        /// the writer is built in the current domain and FinalizeInput unloads nothing.
        /// </summary>
        private bool isTaskFactoryDesigner;
        /// <summary>
        /// Assigned only when isTaskFactoryDesigner is false, and unloaded in FinalizeInput under
        /// the same condition.
        /// </summary>
        private AppDomain unitTestingDomain;

        #endregion;

        #region Helper properties

        /// <summary>
        ///     The name of the worksheet
        /// </summary>
        private string WorksheetName
        {
            // Read from the custom properties on every access; an empty value makes Validate fail.
            get { return ComponentBase.GetCustomPropertyValueInCollection(this.ComponentMetaData.CustomPropertyCollection, "Worksheet Name", string.Empty); }
        }

        /// <summary>
        ///     True if the first row of data contains columns names
        /// </summary>
        private bool FirstRowContainsColumnName
        {
            get { return ComponentBase.GetCustomPropertyValueInCollection(this.ComponentMetaData.CustomPropertyCollection, "First Row Contains Column Name", true); }
        }

        /// <summary>
        ///     True if the exel data should be created as a table
        /// </summary>
        private bool CreateTable
        {
            // The fallback true applies only when the property is missing, because
            // CreateCustomProperties gives new components false.
            get { return ComponentBase.GetCustomPropertyValueInCollection(this.ComponentMetaData.CustomPropertyCollection, "Create Table", true); }
        }

        /// <summary>
        ///     The name of the table
        /// </summary>
        private string TableName
        {
            get { return ComponentBase.GetCustomPropertyValueInCollection(this.ComponentMetaData.CustomPropertyCollection, "Table Name", string.Empty); }
        }

        /// <summary>
        ///     True if the new table should contain auto filters.
        /// </summary>
        private bool CreateTableAutoFilter
        {
            get { return ComponentBase.GetCustomPropertyValueInCollection(this.ComponentMetaData.CustomPropertyCollection, "Create Table Auto Filters", true); }
        }

        /// <summary>
        ///     The beginning row index
        /// </summary>
        private int RowStart
        {
            // Falls back to 1 when the property is missing, and the value goes to the writer
            // unchanged.
            get { return ComponentBase.GetCustomPropertyValueInCollection(this.ComponentMetaData.CustomPropertyCollection, "Row Start", 1); }
        }

        /// <summary>
        ///     The beginning column index
        /// </summary>
        private int ColumnStart
        {
            get { return ComponentBase.GetCustomPropertyValueInCollection(this.ComponentMetaData.CustomPropertyCollection, "Column Start", 1); }
        }

        /// <summary>
        ///     An option that indicates how to handle existing data in an existing workbook sheet.
        /// </summary>
        private ExistingDataOption ExistingDataOption
        {
            // The stored value is cast to the enum, and the fallback 1 is used only when the
            // property is missing.
            get { return (ExistingDataOption)ComponentBase.GetCustomPropertyValueInCollection(this.ComponentMetaData.CustomPropertyCollection, "Existing Data Option", 1); }
        }

        #endregion

        #region SetupForExecute, AcquireConnections & Validate Overrides

        protected override void SetupForExecute()
        {
            // GetColumnInfo resolves buffer indexes through BufferManager, so the input buffer
            // must already exist here.
            this.columnInfo = this.GetColumnInfo();

            // Stays -1 when the output has no ErrorDescription column or the lookup throws,
            // because every exception is swallowed, and -1 is then passed to the writer.
            int errorDescriptionIndex = -1;
            try
            {
                errorDescriptionIndex =
                    this.BufferManager.FindColumnByLineageID(this.ComponentMetaData.InputCollection[0].Buffer, this.ComponentMetaData.OutputCollection[0].OutputColumnCollection["ErrorDescription"].LineageID);
            }
            catch { }

            //Check process name
            var processName = Process.GetCurrentProcess().ProcessName.ToUpper(CultureInfo.InvariantCulture);

            // The upper-cased name must differ from all five exact names and contain none of the
            // three fragments, so a process named DEVENV gives false and any name containing
            // SSISUNITTESTRUNNER also gives false.
            this.isTaskFactoryDesigner = processName != "DTSDEBUGHOST"
                                         && processName != "DEVENV"
                                         && processName != "WORKFLOWXCHANGEWIZARD"
                                         && processName != "WORKFLOWXCHANGEWIZARD.VSHOST"
                                         && processName != "TFTESTINGAPP.VSHOST"
                                         && !processName.Contains("GARBENIX.WORKBENCH")
                                         && !processName.Contains("GARBENIX.SSISUNIT")
                                         && !processName.Contains("SSISUNITTESTRUNNER");

            if (!this.isTaskFactoryDesigner)
            {
                // The new domain shares the current base directory, so the writer's assembly can
                // be loaded from the same place.
                var unitTestingDomainSetup = new AppDomainSetup();
                unitTestingDomainSetup.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory;
                var evidence = new Evidence();
                // The new domain is given host evidence for the MyComputer zone.
                evidence.AddHost(new Zone(System.Security.SecurityZone.MyComputer));
                this.unitTestingDomain = AppDomain.CreateDomain("Excel Writer Domain", evidence, unitTestingDomainSetup);
                // The constructor arguments are listed in the same order as the direct call below,
                // including the error output's ID, errorDescriptionIndex and the output's
                // ErrorRowDisposition.
                this.excelWriter = (ExcelDataWriter)this.unitTestingDomain.CreateInstanceAndUnwrap(typeof(ExcelDataWriter).Assembly.FullName, typeof(ExcelDataWriter).FullName, false, BindingFlags.Default, null, new object[] {
                    this.excelConnectionString, this.WorksheetName, this.columnInfo, this.ExistingDataOption, this.FirstRowContainsColumnName, this.CreateTable,
                    this.TableName, this.CreateTableAutoFilter, this.RowStart, this.ColumnStart, this.ComponentMetaData.OutputCollection[0].ID, errorDescriptionIndex, 
                    this.ComponentMetaData.OutputCollection[0].ErrorRowDisposition }, CultureInfo.InvariantCulture, null);
            }
            else
            {
                this.excelWriter = new ExcelDataWriter(this.excelConnectionString, this.WorksheetName, this.columnInfo, this.ExistingDataOption, this.FirstRowContainsColumnName, this.CreateTable,
                    this.TableName, this.CreateTableAutoFilter, this.RowStart, this.ColumnStart, this.ComponentMetaData.OutputCollection[0].ID, errorDescriptionIndex,
                    this.ComponentMetaData.OutputCollection[0].ErrorRowDisposition);
            }
        }

        public override void AcquireConnections(object transaction)
        {
            // Cleared first so a failed acquisition leaves no string from an earlier call.
            this.excelConnectionString = null;

            IDTSRuntimeConnection100 runtimeConnection;
            try
            {
                // Lookup by name fails if the EXCELCONNECTION entry added in SetupComponent is
                // missing; that is reported and turned into an HResult exception.
                runtimeConnection = this.ComponentMetaData.RuntimeConnectionCollection["EXCELCONNECTION"];
            }
            catch (Exception)
            {
                bool cancel;
                this.ErrorSupport.FireErrorWithArgs(-1071611878, out cancel, "EXCELCONNECTION");
                throw new PipelineComponentHResultException(-1071611878);
            }

            //Get the connection manager
            var connectionManager = runtimeConnection.ConnectionManager;

            // A runtime connection with no manager assigned is reported with its manager ID.
            if (connectionManager == null)
            {
                bool cancel;
                this.ErrorSupport.FireErrorWithArgs(-1071611877, out cancel, runtimeConnection.ConnectionManagerID);
                throw new PipelineComponentHResultException(-1071611877);
            }

            try
            {
                // Converts the acquired connection object to a string with the invariant culture;
                // a failure reports the exception message, and the thrown code differs from the
                // reported one.
                this.excelConnectionString = Convert.ToString(connectionManager.AcquireConnection(null), CultureInfo.InvariantCulture);
            }
            catch (Exception exc)
            {
                bool cancel;
                this.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, exc.Message);
                throw new PipelineComponentHResultException(-1071611876);
            }
        }

        /// <summary>
        ///     Validates whether the Component properties are set correctly.
        /// </summary>
        /// <returns></returns>
        public override DTSValidationStatus Validate()
        {
            // The license check runs before any metadata is inspected.
            Licensing.CheckLicense("IsExcelDestinationEnabled");

            // A corrupt base result is returned at once, while any other base status is kept and
            // returned if the checks below pass.
            var status = base.Validate();
            if (status == DTSValidationStatus.VS_ISCORRUPT)
            {
                //Component is corrupt, must be recreated
                return status;
            }

            if (this.ComponentMetaData.InputCollection.Count != 1)
            {
                //Must have one input
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            if (this.ComponentMetaData.OutputCollection.Count != 1)
            {
                //Must have one output
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            // SetupComponent sets UsesDispositions to true, so a component without it is reported
            // and treated as corrupt.
            if (!this.ComponentMetaData.UsesDispositions)
            {
                bool cancel;
                this.ErrorSupport.FireError(-1073450961, out cancel);
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            // A missing worksheet name returns VS_NEEDSNEWMETADATA rather than VS_ISCORRUPT.
            if (string.IsNullOrEmpty(this.WorksheetName))
            {
                bool cancel = false;
                this.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, "Worksheet name has not been defined.");
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            return status;
        }

        #endregion;

        #region Setup the Excel destination component

        /// <summary>
        ///     Gets the component's name.
        /// </summary>
        protected override string InitialName
        {
            get { return "TF Excel Destination"; }
        }

        /// <summary>
        ///     Gets the component's description.
        /// </summary>
        protected override string InitialDescription
        {
            get { return "Sends data to an excel spreadsheet."; }
        }

        /// <summary>
        ///     Sets the developer specified ComponentMetaData properties.
        /// </summary>
        protected override void SetupComponent()
        {
            // Validate rejects a component without dispositions, so this flag must stay set.
            this.ComponentMetaData.UsesDispositions = true;
            this.ComponentMetaData.Description = "TF Excel Destination";
            this.ComponentMetaData.ContactInfo = "TF Excel Destination;GarbeNix, Inc; Task Factory (c) 2009 - 2017 GarbeNix, Inc; http://www.vendor.example;support@vendor.example";

            // The name EXCELCONNECTION must match the lookup in AcquireConnections.
            var excelConnection = this.ComponentMetaData.RuntimeConnectionCollection.New();
            excelConnection.Name = "EXCELCONNECTION";
            excelConnection.Description = "Excel Connection";

            this.CreateCustomProperties();

            var input = this.ComponentMetaData.InputCollection.New();
            input.Name = "Excel Destination Input";
            // Marks the input as having side effects, because the component writes outside the
            // pipeline and has no downstream consumer.
            input.HasSideEffects = true;
            input.ExternalMetadataColumnCollection.IsUsed = false;
            input.ErrorOrTruncationOperation = "Insert";
            // By default, errors on the input fail the component.
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent;

            // The error output is the component's only output, which Validate requires and
            // SetupForExecute reads as OutputCollection[0].
            this.AddErrorOutput("Excel Destination Error Output", 0, 0);
            
            // The name must match the ErrorDescription lookup in SetupForExecute. The column is a
            // Unicode string of up to 1024 characters.
            var errorDescriptionColumn = this.ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();
            errorDescriptionColumn.Name = "ErrorDescription";
            errorDescriptionColumn.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, 1024, 0, 0, 0);

        }

        /// <summary>
        ///     Creates the column custom properties needed.
        /// </summary>
        private void CreateCustomProperties()
        {
            // The property names must match the helper properties exactly, because values are read
            // back by name.
            this.CreateCustomProperty<int>(
                "Column Start",
                "The first column to read data from",
                1);

            this.CreateCustomProperty<int>(
                "Row Start",
                "The first row to read data from",
                1);

            this.CreateCustomProperty<string>(
                "Worksheet Name",
                "The name of the worksheet to read data from",
                string.Empty);

            this.CreateCustomProperty<bool>(
                "First Row Contains Column Name",
                "Indicated if the first row of data contains the column names",
                true);

            this.CreateCustomProperty<ExistingDataOption>(
                "Existing Data Option",
                "Indicates which option to use to write the sheet data when existing data is in the destination sheet",
                ExistingDataOption.Clear,
                typeof(ExistingDataOption).AssemblyQualifiedName);

            this.CreateCustomProperty<bool>(
                "Create Table",
                "Use this option to create a table based on the data written to the spreadsheet",
                false);
            
            this.CreateCustomProperty<string>(
                "Table Name",
                "The name of the table being created",
                string.Empty);

            this.CreateCustomProperty<bool>(
                "Create Table Auto Filters",
                "Indicates whether to create the table with auto filters",
                false);
        }

        /// <summary>
        ///     Occurs when an input path has been attached to an input in the component.
        /// </summary>
        /// <param name="inputID">The ID of the input that was atached to.</param>
        public override void OnInputPathAttached(int inputID)
        {
            // Input columns are created from the virtual input first, so the loop below sees all
            // of them.
            this.SetupInputColumnsFromVirtualInput(this.ComponentMetaData.InputCollection.GetObjectByID(inputID));
            // Counts from 1 in collection order, so the first column's default mapping is
            // GetExcelColumnName(1), the second's is GetExcelColumnName(2), and so on.
            var columnIndex = 1;
            foreach (IDTSInputColumn100 column in this.ComponentMetaData.InputCollection[0].InputColumnCollection)
            {
                // The header defaults to the input column's name, and the style defaults to empty.
                var headerProperty = MetadataHelpers.CreateCustomPropertyInCollection(column.CustomPropertyCollection, "Excel Column Header",
                    string.Empty, column.Name, null, false);

                var columnMappingProperty = MetadataHelpers.CreateCustomPropertyInCollection(column.CustomPropertyCollection, "Excel Column Mapping",
                    string.Empty, GarbeNix.TaskFactory.Components.Sources.Excel.ExcelMetadataReader.GetExcelColumnName(columnIndex), null, false);

                var styleProperty = MetadataHelpers.CreateCustomPropertyInCollection(column.CustomPropertyCollection, "Style",
                    string.Empty, string.Empty, null, false);
                columnIndex++;
            }
        }

        #endregion;

        #region Excel Column Processing

        /// <summary>
        ///     Get the excel column information from the input collection, create an ExcelInputColumn object.
        /// </summary>
        private List<ExcelColumnInfo> GetColumnInfo()
        {
            var retVal = new List<ExcelColumnInfo>();

            var input = this.ComponentMetaData.InputCollection[0];
            foreach (IDTSInputColumn100 column in input.InputColumnCollection)
            {
                // Resolved per column against the current input buffer, so the index is valid only
                // for this execution.
                var bufferIndex = this.BufferManager.FindColumnByLineageID(input.Buffer, column.LineageID);
                // The mapping name is converted back to a number and used as both the column
                // mapping and SortKeyPosition. An empty mapping is passed to
                // ConvertColumnNameToIndex as is.
                int columnMapping = (int)GarbeNix.TaskFactory.Components.Sources.Excel.ExcelMetadataReader.ConvertColumnNameToIndex(
                    MetadataHelpers.GetCustomPropertyValueInCollection(column.CustomPropertyCollection, "Excel Column Mapping", string.Empty));
                string styleName = MetadataHelpers.GetCustomPropertyValueInCollection(column.CustomPropertyCollection, "Style", string.Empty);
                string headerName = MetadataHelpers.GetCustomPropertyValueInCollection(column.CustomPropertyCollection, "Excel Column Header", string.Empty);

                retVal.Add(new ExcelColumnInfo(column.ID, column.Name, bufferIndex, column.DataType, column.LineageID, styleName, headerName, columnMapping) { SortKeyPosition = columnMapping });

            }

            return retVal;
        }

        #endregion

        #region PostExecute, ProcessBuffer & FinalizeInput Overrides

        /// <summary>
        ///     Does any processing required after the component has done its processing.
        /// </summary>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {

        }

        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType)
        {
        }

        /// <summary>
        ///     Does processing for a buffer that has data to be proccessed.
        /// </summary>
        protected override void ProcessBuffer(int inputId, Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer buffer)
        {
            // A final buffer that carries no rows is skipped; completion is handled in
            // FinalizeInput.
            if (buffer.EndOfRowset && buffer.RowCount == 0)
            {
                return;
            }

            // The writer receives a wrapper rather than the raw buffer. Any exception it throws is
            // reported with its message and rethrown as an HResult exception, which stops
            // processing.
            var wrapper = new PipelineBufferWrapper(buffer);
            try
            {
                this.excelWriter.Write(wrapper);
            }
            catch (Exception exc)
            {
                bool cancel = false;
                this.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, exc.Message);
                throw new PipelineComponentHResultException(-1071607563);
            }
        }

        /// <summary>
        ///     Finished processing an input.
        /// </summary>
        protected override void FinalizeInput(int inputId)
        {
            // Reports the writer's row count to counter 103 before the writer is finished and
            // closed.
            this.ComponentMetaData.IncrementPipelinePerfCounter(103, (UInt32)this.excelWriter.NumberOfRowsWritten);
            // Finishes the document and then closes the writer, in that order.
            this.excelWriter.FinishDocument();
            this.excelWriter.Close();

            // Unloaded only when SetupForExecute created a separate domain.
            if (!this.isTaskFactoryDesigner)
            {
                AppDomain.Unload(this.unitTestingDomain);
            }
        }

        /// <summary>
        ///     Upgrades the component to a new version.
        /// </summary>
        /// <param name="version">The version of this component.</param>
        protected override void UpgradeComponent(int version)
        {
        }

        #endregion;

        #region Dispose members

        /// <summary>
        ///         Closes this instance.
        /// </summary>
        public void Close()
        {
            // Null-conditional, so Close can run before SetupForExecute or more than once.
            this.excelWriter?.Dispose();
            this.excelWriter = null;
        }

        /// <summary>
        ///     Finalizer for the Excel File Destination
        /// </summary>
        ~ExcelDestination()
        {
            // Passing false means the finalizer never touches the writer.
            this.Dispose(false);
        }

        /// <summary>
        ///     Closes this instance.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        private void Dispose(bool isDisposing)
        {
            if (isDisposing)
            {
                // The writer is released only on explicit disposal.
                this.Close();
            }
        }

        #endregion;
    }
}
