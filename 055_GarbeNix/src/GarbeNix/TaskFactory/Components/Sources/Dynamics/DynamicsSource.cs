/*
 * Reads records from a Dynamics server into an SSIS data flow, as a source with no inputs and one
 * output. At design time, ReinitializeMetaData asks the connection for the attributes of an entity
 * or a stored fetch query and builds sorted output and external metadata columns from them, and
 * Validate checks the settings and that metadata. At run time AcquireConnections opens the
 * connection, SetupForExecute builds either a paged fetch template or the list of attributes for
 * change tracking, and PrimeOutput requests page after page and turns each XML reply into buffer
 * rows. All settings live in custom properties on the component metadata, and a package variable
 * can supply the change-tracking token at the start of a run and receive the newest one.
 */
using System;
using System.ComponentModel;
using System.Text;
using System.Linq;
using System.Diagnostics;
using System.Collections.Generic;
using System.Globalization;
using System.Xml;
using System.Text.RegularExpressions;
using System.Security;
using System.Runtime.InteropServices;
using GarbeNix.TaskFactory.ConnectionManagers;
using GarbeNix.TaskFactory.ConnectionManagers.Dynamics;

using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using RuntimeWrapper = Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.Components.Sources.Dynamics
{
    /// <summary>
    /// Pipeline source component for the data flow designer. UpgradeComponent reads CurrentVersion
    /// from this attribute to decide which properties older packages still lack. The component is
    /// hidden from editor browsing and from COM.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never),
    DtsPipelineComponent(DisplayName = "TF Dynamics CRM Source",
        IconResource = "GarbeNix.TaskFactory.Components.Resources.DynamicsSource.ico",
        UITypeName = "GarbeNix.TaskFactory.Components.UI.Sources.Dynamics.DynamicsSourceUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
        ComponentType = ComponentType.SourceAdapter,
        CurrentVersion = 3,
        LocalizationType = typeof(GarbeNix.TaskFactory.Components.Sources.Dynamics.DynamicsSource)),
    ComVisible(false)]
    public class DynamicsSource : ComponentBase
    {
        #region Private Variables

        /// <summary>
        /// Attribute names sent with change-tracking requests. SetupForExecute fills this only when
        /// Get Changes is on and the query type is Entity; otherwise it stays null.
        /// </summary>
        private string[] changesAttributes;
        /// <summary>
        /// The open connection. AcquireConnections sets it and ReleaseConnections clears it.
        /// PrimeOutput, ReinitializeMetaData and AssignValue all call through it, so it must be
        /// acquired before they run.
        /// </summary>
        private GarbeNix.TaskFactory.ConnectionManagers.Dynamics.DynamicsConnection crmConnection;
        /// <summary>
        /// Culture built from the component's LocaleID in SetupForExecute. AssignValue uses it to
        /// parse numbers and dates, so reply text is read with the package locale.
        /// </summary>
        private System.Globalization.CultureInfo cultureInfo;
        /// <summary>
        /// Fetch template from BuildFetch, with the batch size and entity already filled in. Its
        /// {0} and {1} slots are left for the page number and the paging cookie, which PrimeOutput
        /// supplies for each request.
        /// </summary>
        private string fetchXml;
        /// <summary>
        /// Entity name seen at the last validation or metadata refresh. ReinitializeMetaData
        /// compares it with TargetEntity to decide whether the user's column selection can be kept.
        /// </summary>
        private string _entity = string.Empty;

        #endregion

        #region Constructor

        public DynamicsSource() { }

        #endregion

        #region Private Properties

        /// <summary>
        /// Number of records requested per round trip. Validate accepts only 1 to 5000, and
        /// SetupComponent sets a default of 500.
        /// </summary>
        internal int BatchSize
        {
            get { return (int)ComponentMetaData.CustomPropertyCollection["BatchSize"].Value; }
        }

        /// <summary>
        /// Name of the package variable that gives the starting change token and receives the
        /// newest one. An empty name means no token is read or written.
        /// </summary>
        internal string ChangesTokenVariable
        {
            get { return (string)ComponentMetaData.CustomPropertyCollection["Changes Token Variable"].Value; }
        }

        internal FetchModeEnum FetchMode
        {
            get { return (FetchModeEnum)ComponentMetaData.CustomPropertyCollection["FetchMode"].Value; }
        }

        /// <summary>
        /// The value is read with Convert.ToBoolean, so a value stored as the string "True" also
        /// converts instead of failing a cast.
        /// </summary>
        internal bool GetChanges
        {
            get { return Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection["Get Changes"].Value); }
        }

        /// <summary>
        /// Fetch XML that ReinitializeMetaData sends to get column metadata when the query type is
        /// not Entity.
        /// </summary>
        internal string MetadataFetchXml
        {
            get { return ComponentMetaData.CustomPropertyCollection["Metadata Fetch Xml"].Value.ToString(); }
        }

        internal DynamicsQueryType QueryType
        {
            get { return (DynamicsQueryType)ComponentMetaData.CustomPropertyCollection["Query Type"].Value; }
        }

        #endregion

        #region Internal Properties

        internal DynamicsConnection Connection
        {
            get { return this.crmConnection; }
        }

        /// <summary>
        /// The entity that data is read from: the Entity property in Entity mode, and otherwise
        /// Query Entity, the entity behind a saved query. Validate, BuildFetch, metadata loading
        /// and change tracking all rely on this one choice.
        /// </summary>
        internal string TargetEntity
        {
            get
            {
                if (QueryType == DynamicsQueryType.Entity)
                { return (string)ComponentMetaData.CustomPropertyCollection["Entity"].Value; }
                else
                { return this.QueryEntity; }
            }
        }

        internal string QueryXml
        {
            get { return ((string)(ComponentMetaData.CustomPropertyCollection["QueryXML"].Value)); }
        }

        internal string QueryEntity
        {
            get { return ((string)(ComponentMetaData.CustomPropertyCollection["Query Entity"].Value)); }
        }

        #endregion
        #region Component Overrides

        /// <summary>
        /// Finds the runtime connection named DYNAMICSCONNECTION, which SetupComponent creates,
        /// gets its connection manager and opens a DynamicsConnection from it. Each failure fires
        /// an error event before it throws, so the log shows the cause. The field is cleared first
        /// so that a failed attempt leaves no earlier connection behind.
        /// </summary>
        public override void AcquireConnections(object transaction)
        {
            this.crmConnection = null;
            //================================= 
            // find our connection if specified
            //================================= 
            RuntimeWrapper.IDTSConnectionManager100 cm = null;
            IDTSRuntimeConnection100 runtimeConnection;
            try
            {
                // The collection indexer throws when no connection has this name; the catch below
                // turns that into a CannotFindConnection error.
                runtimeConnection = ComponentMetaData.RuntimeConnectionCollection["DYNAMICSCONNECTION"];
            }
            catch (Exception)
            {
                bool dummy;
                ErrorSupport.FireErrorWithArgs(CannotFindConnection, out dummy, "DYNAMICSCONNECTION");
                throw new PipelineComponentHResultException(CannotFindConnection);
            }
            {
                cm = runtimeConnection.ConnectionManager;
                if (cm == null)
                {
                    bool dummy;
                    ErrorSupport.FireErrorWithArgs(ConnectionManagerNotFound, out dummy, runtimeConnection.ConnectionManagerID);
                    throw new PipelineComponentHResultException(ConnectionManagerNotFound);
                }
            }

            //=================================== 
            // If there was a connection specified, try to connect. 
            //=================================== 
            try
            {
                // The manager's object must be a DynamicsConnection. Another type makes the cast
                // throw, and that is reported like any other connect failure, with the exception
                // message.
                this.crmConnection = (DynamicsConnection)cm.AcquireConnection(null);
                this.crmConnection.Connect();
            }
            catch (Exception e)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(UnexpectedException, out cancel, e.Message);
                throw new PipelineComponentHResultException(CannotAcquireConnection);
            }
        }

        /// <summary>
        /// The component's shape is fixed: no inputs and the one output made in SetupComponent, as
        /// Validate requires. Adding or removing inputs or outputs therefore raises an error and
        /// throws.
        /// </summary>
        public override void DeleteInput(int inputId)
        {
            bool cancel;
            ErrorSupport.FireError(CannotDeleteInput, out cancel);
            throw new PipelineComponentHResultException(CannotDeleteInput);
        }

        public override void DeleteOutput(int outputId)
        {
            bool cancel;
            ErrorSupport.FireError(CannotDeleteOutput, out cancel);
            throw new PipelineComponentHResultException(CannotDeleteOutput);
        }

        /// <summary>
        /// Only the data-redirected code gets a description; any other code returns null.
        /// </summary>
        public override string DescribeRedirectedErrorCode(int iErrorCode)
        {
            string message = null;
            if (iErrorCode == Data_Redirected)
            {
                message = ComponentMetaData.GetErrorDescription(iErrorCode);
            }
            return message;
        }


        public override IDTSInput100 InsertInput(DTSInsertPlacement insertPlacement, int inputId)
        {
            bool cancel;
            ErrorSupport.FireError(CannotInsertInput, out cancel);
            throw new PipelineComponentHResultException(CannotInsertInput);
        }

        public override IDTSOutput100 InsertOutput(DTSInsertPlacement insertPlacement, int outputId)
        {
            bool cancel;
            ErrorSupport.FireError(CannotInsertOutput, out cancel);
            throw new PipelineComponentHResultException(CannotInsertOutput);
        }

        /// <summary>
        /// Output columns come only from ReinitializeMetaData, which links each one to an external
        /// metadata column. A column added by hand would have no server attribute to read from, so
        /// this is refused.
        /// </summary>
        public override IDTSOutputColumn100 InsertOutputColumnAt(int outputId, int outputColumnIndex, string name, string description)
        {
            bool cancel;
            ErrorSupport.FireError(CannotInsertOutputColumns, out cancel);
            throw new PipelineComponentHResultException(CannotInsertOutputColumns);
        }

        /// <summary>
        /// Runs the whole extraction. It requests the first page and adds one buffer row per record
        /// element. It then follows the morerecords flag page by page until the server reports no
        /// more, and finally ends the rowset. In change-tracking mode the newest data token is
        /// written to the token variable. Any failure fires two errors, first the full exception
        /// and then the component's identification, and throws CouldNotPrimeOutput.
        /// </summary>
        public override void PrimeOutput(int outputs, int[] outputIDs, PipelineBuffer[] buffers)
        {
            if (outputIDs == null) throw new ArgumentNullException("outputIDs");
            if (buffers == null) throw new ArgumentNullException("buffers");
            if (buffers.Length < 1) return;

            PipelineBuffer output = buffers[0];
            if (output == null) return;

            // Maps column names to their position in the output column collection. That position
            // is used as the buffer column index when values are written.
            Dictionary<string, int> map = this.BuildMetadataColumnMap();
            if (map == null) return;

            if (ComponentMetaData.OutputCollection == null || ComponentMetaData.OutputCollection.Count < 1) return;
            IDTSOutputColumnCollection100 outputColumns = ComponentMetaData.OutputCollection[0].OutputColumnCollection;
            if (outputColumns == null) return;

            try
            {
                string xml;
                // Pages are numbered from 1, and the number is sent with every request.
                int currentPage = 1;
                XmlDocument doc = new XmlDocument();
                // With no resolver, loading a reply does not fetch external DTDs or entities that
                // the reply refers to.
                doc.XmlResolver = null;

                if (this.GetChanges == true && this.QueryType == DynamicsQueryType.Entity)
                {
                    // The first change request uses the token stored in the variable. The token is
                    // null when no variable is named or the variable holds null.
                    xml = this.crmConnection.ExecuteChangeTrackingRequest(this.TargetEntity, this.changesAttributes, currentPage, this.BatchSize, GetChangesToken());
                }
                else
                {
                    // Fills the page slot with 1 and the paging-cookie slot with an empty string,
                    // because the first page has no cookie. For example, with batch size 500,
                    // entity account and one column called name, the request is <fetch
                    // mapping='logical' count='500' page='1' paging-cookie=''><entity
                    // name='account'><attribute name='name'/></entity></fetch>.
                    string query = string.Format(System.Globalization.CultureInfo.InvariantCulture, fetchXml, currentPage, string.Empty);
                    xml = crmConnection.ExecuteFetch(query);
                }

                // Now process the result(s)
                if (!string.IsNullOrEmpty(xml))
                {
                    doc.LoadXml(xml);

                    while (true)
                    {
                        if (doc.DocumentElement == null)
                            break;

                        // Iterate over the records
                        foreach (XmlNode record in doc.DocumentElement.ChildNodes)
                        {
                            // Each child of the document element is one record, and each record
                            // gives exactly one row, even when none of its fields match a column.
                            output.AddRow();
                            // set all columns to null - the values we won't add below will be null
                            for (int i = 0; i < outputColumns.Count; i++)
                            {
                                // Every column starts null, so a column whose field is missing
                                // from the record ends the row as null.
                                output.SetNull(i);
                            }

                            foreach (XmlElement field in record.ChildNodes)
                            {
                                int outputIndex;
                                // Fields whose names match no mapped column are skipped.
                                if (map.TryGetValue(field.Name, out outputIndex))
                                {
                                    IDTSOutputColumn100 column = outputColumns[outputIndex];
                                    try
                                    {
                                        // A field with text holds a plain value. An empty field
                                        // carries its data in attributes instead, and each
                                        // attribute goes to its own column.
                                        if (!string.IsNullOrEmpty(field.InnerText))
                                        {
                                            AssignValue(output, outputIndex, column, field.InnerText);
                                        }
                                        else // this is an entity ref
                                        {
                                            foreach (XmlAttribute attr in field.Attributes)
                                            {
                                                // Each attribute value is written to the column
                                                // named by lookupName.
                                                string lookupName = DynamicsConnection.FixAttributeName(field.Name + attr.Name);
                                                int lookupIndex;
                                                // An attribute with no matching column, or with an
                                                // empty value, leaves that column null.
                                                if (map.TryGetValue(lookupName, out lookupIndex))
                                                    if (!string.IsNullOrEmpty(attr.Value))
                                                    {
                                                        AssignValue(output, lookupIndex, outputColumns[lookupIndex], attr.Value);
                                                    }
                                            }
                                        }
                                    }
                                    catch (Exception ex)
                                    {
                                        // A failed conversion is logged with the column name, and
                                        // the failed column stays null. The exception ends the run
                                        // only when the column's error disposition is fail
                                        // component. ReinitializeMetaData sets that disposition on
                                        // every column, so it applies unless the user changed it.
                                        bool cancel;
                                        ErrorSupport.FireErrorWithArgs(UnexpectedException, out cancel, string.Format(CultureInfo.InvariantCulture,
                                            "Failed to process row. Last column was '{0}'. Exception was '{1}'.",
                                            column.Name, ex.Message));
                                        if (column.ErrorRowDisposition == DTSRowDisposition.RD_FailComponent)
                                            throw;
                                    }
                                }
                            }
                        }

                        // do we have more results
                        if (doc.DocumentElement.GetAttribute("morerecords") != "1")
                            break;
                        else
                        {
                            // The server sets morerecords to 1 when another page follows. Any
                            // other value, or no attribute at all, ends the loop above.
                            currentPage++;
                            if (this.GetChanges == true && this.QueryType == DynamicsQueryType.Entity)
                            {
                                // Each change page returns a data-token that must be sent to get
                                // the next page. The escaped token is also saved to the variable
                                // after every page, so the variable holds the latest token reached
                                // even if a later page fails.
                                string changesToken = SecurityElement.Escape(doc.DocumentElement.Attributes["data-token"].Value);
                                if (!string.IsNullOrEmpty(ChangesTokenVariable))
                                    SetVariable(ChangesTokenVariable, changesToken);
                                xml = this.crmConnection.ExecuteChangeTrackingRequest(this.TargetEntity, this.changesAttributes, currentPage, this.BatchSize, changesToken);
                            }
                            else
                            {
                                // The reply's paging cookie is XML-escaped before it goes into the
                                // single-quoted paging-cookie attribute of the template; unescaped
                                // characters such as < or ' would break that attribute.
                                string query = string.Format(System.Globalization.CultureInfo.InvariantCulture,
                                                             fetchXml,
                                                             currentPage,
                                                             SecurityElement.Escape(doc.DocumentElement.Attributes["paging-cookie"].Value));
                                xml = this.crmConnection.ExecuteFetch(query);
                            }
                            // The new reply replaces the document, and the loop processes it in
                            // the same way.
                            doc.LoadXml(xml);
                        }
                    }

                    if (this.GetChanges == true && this.QueryType == DynamicsQueryType.Entity)
                    {
                        // After the last page, its data-token is the point to continue from next
                        // time, so it is stored in the variable.
                        string changesToken = SecurityElement.Escape(doc.DocumentElement.Attributes["data-token"].Value);
                        if (!string.IsNullOrEmpty(ChangesTokenVariable))
                            SetVariable(ChangesTokenVariable, changesToken);
                    }
                }

                // Tells downstream components that no more rows follow. This line is also reached
                // when the first reply is empty, which gives an empty rowset.
                output.SetEndOfRowset();

            }
            catch (Exception ex)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(UnexpectedException, out cancel, ex.ToString());
                ErrorSupport.FireErrorWithArgs(CouldNotPrimeOutput, out cancel, ComponentMetaData.IdentificationString);
                throw new PipelineComponentHResultException(CouldNotPrimeOutput);
            }
        }

        /// <summary>
        /// Rebuilds the output from server metadata. It asks the connection for the attributes of
        /// the target entity, or of the metadata fetch XML, sorts them by fetch name ignoring case,
        /// and creates an external metadata column for every readable attribute. Every readable
        /// attribute also gets an output column, unless the entity is unchanged and columns already
        /// existed. In that case only the previously selected names become output columns.
        /// </summary>
        public override void ReinitializeMetaData()
        {
            base.ReinitializeMetaData();

            IDTSOutput100 output = ComponentMetaData.OutputCollection[0];
            IList<string> selectedColumns = null;

            // Validate also sets _entity, so on a refresh for the same entity the user's earlier
            // column choice survives. A new entity starts again with all columns.
            if (_entity == TargetEntity)
            {
                // Entity name has not changed so keep columns
                if (output.OutputColumnCollection.Count > 0)
                {
                    // Entity had columns selected so we want to keep them
                    selectedColumns = BuildSelectedColumnsList();
                }
            }

            _entity = TargetEntity; // keep track of the entity

            string xmlForMetadata = GetFetchXMLForMetadata();
            IDynamicsAttribute[] columns = crmConnection.GetFetchAttributes(xmlForMetadata, this.QueryType == DynamicsQueryType.Entity);
            // Sorting gives a stable, alphabetical column order that ignores case, such as
            // AccountId, accountnumber, Name, whatever order the server returns.
            Array.Sort(columns, (a, b) => string.Compare(a.FetchName, b.FetchName, StringComparison.OrdinalIgnoreCase));

            // Both collections are rebuilt from scratch, so type changes the user made to output
            // columns are replaced by the server's values.
            output.OutputColumnCollection.RemoveAll();
            output.ExternalMetadataColumnCollection.RemoveAll();

            foreach (IDynamicsAttribute column in columns)
            {
                if (column.IsReadable)
                {
                    string columnName = column.FetchName;
                    // An attribute without a fetch name can be neither requested nor matched to
                    // reply fields, so the refresh stops with an error.
                    if (String.IsNullOrEmpty(columnName))
                    {
                        bool cancel;
                        ErrorSupport.FireError(Error_MapAttributeName, out cancel);
                        throw new PipelineComponentHResultException(Error_MapAttributeName);
                    }

                    // Fetch data type for this column
                    RuntimeWrapper.DataType dataType = (RuntimeWrapper.DataType)column.AttributeDataType;
                    int length = column.Length;
                    int precision = column.Precision;
                    int scale = column.Scale;
                    int codePage = 0;

                    IDTSExternalMetadataColumn100 externalColumn = output.ExternalMetadataColumnCollection.New();
                    externalColumn.Name = columnName;
                    externalColumn.DataType = dataType;
                    externalColumn.Length = length;
                    externalColumn.Precision = precision;
                    externalColumn.Scale = scale;
                    externalColumn.CodePage = codePage;

                    bool exists = true;

                    // Without a previous selection, every readable attribute becomes an output
                    // column.
                    if (selectedColumns != null)
                        exists = selectedColumns.Contains(externalColumn.Name);

                    if (exists)
                    {
                        IDTSOutputColumn100 outputColumn = output.OutputColumnCollection.New();
                        outputColumn.Name = columnName;

                        outputColumn.SetDataTypeProperties(dataType, length, precision, scale, codePage);
                        outputColumn.ExternalMetadataColumnID = externalColumn.ID;
                        // Conversion errors and truncation fail the component by default.
                        // PrimeOutput rethrows a row error only for columns that keep this
                        // setting.
                        outputColumn.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent;
                        outputColumn.TruncationRowDisposition = DTSRowDisposition.RD_FailComponent;
                        outputColumn.ErrorOrTruncationOperation = "DynamicsSource";
                    }
                }
            }

            // Set input parameters
            output.ExclusionGroup = 0;
            // A SynchronousInputID of 0 makes the output asynchronous, which is why Validate
            // demands dispositions.
            output.SynchronousInputID = 0;
        }


        /// <summary>
        /// Closes the connection and clears the field. A second call finds null and does nothing.
        /// </summary>
        public override void ReleaseConnections()
        {
            if (this.crmConnection != null)
            {
                this.crmConnection.Close();
                this.crmConnection = null;
            }
        }

        /// <summary>
        /// Applies a data type chosen by the user to an output column. If the column rejects it,
        /// the error is fired, the column's previous type, length, precision, scale and code page
        /// are restored, and the exception is rethrown, so a failed change leaves the column as it
        /// was.
        /// </summary>
        public override void SetOutputColumnDataTypeProperties(int iOutputId, int iOutputColumnId, RuntimeWrapper.DataType eDataType, int iLength, int iPrecision, int iScale, int iCodePage)
        {
            IDTSOutput100 output = ComponentMetaData.OutputCollection.GetObjectByID(iOutputId);
            if (output == null) { throw new COMException("Unable to find Output."); }

            IDTSOutputColumn100 outputColumn = output.OutputColumnCollection.GetObjectByID(iOutputColumnId);
            if (outputColumn == null) { throw new COMException("Unable to find Output Column."); }

            RuntimeWrapper.DataType previousType = outputColumn.DataType;
            int previousLength = outputColumn.Length;
            int previousPrecision = outputColumn.Precision;
            int previousScale = outputColumn.Scale;
            int previousCodePage = outputColumn.CodePage;

            try
            {
                outputColumn.SetDataTypeProperties(eDataType, iLength, iPrecision, iScale, iCodePage);
            }
            catch (COMException comException)
            {
                bool dummy;
                ErrorSupport.FireError(comException.ErrorCode, out dummy);
                outputColumn.SetDataTypeProperties(previousType, previousLength, previousPrecision, previousScale, previousCodePage);
                throw;
            }
        }


        /// <summary>
        /// Checks in this order: the license, base validation, then the shape (no inputs, one
        /// output, dispositions). Properties and metadata are checked only when external metadata
        /// validation is on. Property failures from the entity check onward set VS_ISBROKEN but
        /// keep going, so each problem fires its own error. Having no external columns returns
        /// VS_NEEDSNEWMETADATA, which asks for ReinitializeMetaData to run.
        /// </summary>
        public override DTSValidationStatus Validate()
        {
            Licensing.CheckLicense("IsDynamicsSourceEnabled");
            DTSValidationStatus status = base.Validate();
            if (status == DTSValidationStatus.VS_ISCORRUPT)
            {
                return status;
            }

            // There should be no inputs
            if (ComponentMetaData.InputCollection.Count != 0) { return DTSValidationStatus.VS_ISCORRUPT; }

            // There should be one output
            if (ComponentMetaData.OutputCollection.Count != 1) { return DTSValidationStatus.VS_ISCORRUPT; }

            // The asynchronous output must use dispositions
            if (!ComponentMetaData.UsesDispositions)
            {
                bool cancel;
                ErrorSupport.FireError(Error_NoDispositionsOnAsyncOutput, out cancel);
                return DTSValidationStatus.VS_ISCORRUPT;
            }

            // With external metadata validation turned off, the property checks below are skipped
            // and the base result is returned.
            if (!ComponentMetaData.ValidateExternalMetadata)
                return status;

            switch (this.FetchMode)
            {
                case FetchModeEnum.EntityName:
                    if (string.IsNullOrEmpty(this.TargetEntity))
                    {
                        bool cancel;
                        ErrorSupport.FireErrorWithArgs(UnexpectedException, out cancel, "Entity not specified.");
                        return DTSValidationStatus.VS_ISBROKEN;
                    }
                    break;
                case FetchModeEnum.Query:
                    if (string.IsNullOrEmpty(this.QueryXml))
                    {
                        bool cancel;
                        ErrorSupport.FireErrorWithArgs(UnexpectedException, out cancel, "The FetchMode is set to Query but the QueryXML property is empty.");
                        return DTSValidationStatus.VS_ISBROKEN;
                    }
                    break;
            }

            // Query types other than Entity take their entity from Query Entity, so it must be
            // set.
            if (this.QueryType != DynamicsQueryType.Entity)
            {
                if (string.IsNullOrEmpty(this.QueryEntity))
                {
                    bool cancel;
                    ErrorSupport.FireErrorWithArgs(UnexpectedException, out cancel, "The Query Type is set to View but the Query Entity value is empty or null.");
                    return DTSValidationStatus.VS_ISBROKEN;
                }
            }

            if (string.IsNullOrEmpty(this.TargetEntity))
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(RequiredPropertyMissing, out cancel, "Entity");
                status = DTSValidationStatus.VS_ISBROKEN;

            }

            // Remembered here so that a following ReinitializeMetaData for the same entity keeps
            // the selected columns.
            this._entity = this.TargetEntity;

            // Values outside 1 to 5000 are reported as a missing BatchSize: 0 and 6000 both fail,
            // while 5000 passes.
            if (this.BatchSize <= 0 || this.BatchSize > 5000)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(RequiredPropertyMissing, out cancel, "BatchSize");
                status = DTSValidationStatus.VS_ISBROKEN;
            }

            if (ComponentMetaData.OutputCollection[0].ExternalMetadataColumnCollection.Count == 0)
            {
                return DTSValidationStatus.VS_NEEDSNEWMETADATA;
            }

            // Validate OutputColumn DataTypes against their respective External Metadata Column DataTypes
            IDTSOutputColumnCollection100 outputColumns = ComponentMetaData.OutputCollection[0].OutputColumnCollection;
            IDTSExternalMetadataColumnCollection100 externalMetadataColumns = ComponentMetaData.OutputCollection[0].ExternalMetadataColumnCollection;

            // An output column shorter than its external column may truncate values. Only the
            // first such column raises a warning; after that the loop stops.
            foreach (IDTSOutputColumn100 outputColumn in outputColumns)
            {
                IDTSExternalMetadataColumn100 exColumn = externalMetadataColumns.GetObjectByID(outputColumn.ExternalMetadataColumnID);
                if (outputColumn.Length < exColumn.Length)
                {
                    ComponentMetaData.FireWarning(0, "TF Dynamics Source", string.Format(CultureInfo.InvariantCulture, "Data sent to output column \"{0}\" may be truncated during execution.", outputColumn.Name), string.Empty, 0);
                    break;
                }
            }

            return status;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Reads the starting change token from the named variable. Returns null when no variable
        /// is named or its value is null, and otherwise the value as text.
        /// </summary>
        internal string GetChangesToken()
        {
            string varChangesToken = ChangesTokenVariable;
            if (string.IsNullOrEmpty(varChangesToken)) return null;
            object oChanges = this.GetVariableValue(varChangesToken);
            return oChanges?.ToString();
        }

        internal string ReplaceVariableReferences(string source, bool isChangesToken = true)
        {
            // Text without any @ cannot hold a reference, so it is returned unchanged.
            if (!source.Contains("@"))
                return source;

            var reg = new Regex(@"@(([\$a-zA-Z0-9_]+::)?[a-zA-Z0-9_]+)");
            foreach (Match match in reg.Matches(source).Cast<Match>().Reverse())
            {
                string varName = match.Groups[1].Value;

                string replacedValue = Convert.ToString(GetVariableValue(varName));
                if (GetVariable(varName).DataType == TypeCode.DateTime)
                {
                    // The value's text is parsed back with the current culture, so it must be
                    // readable there. With isChangesToken true a local time is shifted to UTC:
                    // 10:00 at UTC+2 is written as 08:00:00Z.
                    replacedValue = (isChangesToken ? Convert.ToDateTime(replacedValue, CultureInfo.CurrentCulture).ToUniversalTime().ToString("yyyy-MM-ddTHH:mm:ssZ") : Convert.ToDateTime(replacedValue, CultureInfo.CurrentCulture).ToString("yyyy-MM-ddTHH:mm:ssZ"));
                }
                // Each reference is replaced at its own position, last first, so the positions of
                // earlier matches stay valid.
                source = source.Remove(match.Index, match.Length).Insert(match.Index, replacedValue);
            }

            return source;
        }

        /// <summary>
        /// Names of the output columns to request through change tracking. Only columns backed by
        /// external metadata are included, and changetype and entityid are always left out of the
        /// attribute list.
        /// </summary>
        private string[] GetSelectedColumns()
        {
            return ComponentMetaData.OutputCollection[0].OutputColumnCollection
                            .Cast<IDTSOutputColumn100>()
                            .Where(x => (x.ExternalMetadataColumnID != 0)
                                            && (x.Name != "changetype")
                                            && (x.Name != "entityid"))
                            .Select(x => x.Name).ToArray();
        }

        /// <summary>
        /// Entity mode asks for all attributes of the entity, for example &lt;fetch
        /// mapping='logical'&gt;&lt;entity
        /// name='account'&gt;&lt;all-attributes/&gt;&lt;/entity&gt;&lt;/fetch&gt;. Other query
        /// types use the stored metadata fetch XML as it is.
        /// </summary>
        private string GetFetchXMLForMetadata()
        {
            if (this.QueryType == DynamicsQueryType.Entity)
            {
                return string.Format(CultureInfo.InvariantCulture, FETCHALL_BASE, this.TargetEntity);
            }
            else
            {
                return this.MetadataFetchXml;
            }
        }

        /// <summary>
        /// Builds the paged fetch template. It adds one attribute element per output column that
        /// has external metadata, plus the evaluated QueryXML in Query mode, and then fills
        /// FETCH_BASE with the batch size and entity. "{0}" and "{1}" are passed in as text, so
        /// they stay in the result as the slots for the page and paging cookie.
        /// </summary>
        private string BuildFetch()
        {
            StringBuilder fetch = new StringBuilder(100);
            IDTSOutputColumnCollection100 columns = ComponentMetaData.OutputCollection[0].OutputColumnCollection;
            int count = columns.Count;
            for (int i = 0; i < count; i++)
            {
                IDTSOutputColumn100 col = columns[i];
                if (col.ExternalMetadataColumnID != 0)
                {
                    fetch.AppendFormat(FETCH_ATTRIBUTE, col.Name);
                }
            }

            if (FetchMode == FetchModeEnum.Query)
            {
                string evaluatedQuery = this.ReplaceVariableReferences(QueryXml, true);
                // Braces in the query are doubled because PrimeOutput passes the template through
                // string.Format again: a literal {x} becomes {{x}} here and turns back into {x} in
                // the request that is sent.
                fetch.Append(evaluatedQuery.Replace("{", "{{").Replace("}", "}}"));
            }

            return string.Format(CultureInfo.InvariantCulture, FETCH_BASE, this.BatchSize, "{0}", "{1}", this.TargetEntity, fetch);
        }

        /// <summary>
        /// Only columns with an external metadata column are mapped, because only they stand for
        /// server attributes. Two columns with the same name would make Dictionary.Add throw.
        /// </summary>
        private Dictionary<string, int> BuildMetadataColumnMap()
        {
            Dictionary<string, int> columnMap = new Dictionary<string, int>();
            IDTSOutputColumnCollection100 columns = ComponentMetaData.OutputCollection[0].OutputColumnCollection;
            int count = columns.Count;
            for (int i = 0; i < count; i++)
            {
                IDTSOutputColumn100 col = columns[i];
                if (col.ExternalMetadataColumnID != 0)
                {
                    columnMap.Add(col.Name, i);
                }
            }
            return columnMap;
        }

        /// <summary>
        /// Collects the name of every output column, including those without external metadata, so
        /// the selection can be kept across a refresh.
        /// </summary>
        private IList<string> BuildSelectedColumnsList()
        {
            List<string> columns = new List<string>();
            foreach (IDTSOutputColumn100 column in ComponentMetaData.OutputCollection[0].OutputColumnCollection)
            {
                columns.Add(column.Name);
            }
            return columns;
        }

        /// <summary>
        /// Converts one reply string to the column's data type and writes it into the buffer.
        /// Numbers and dates are parsed with the package locale, GUIDs from their text and binary
        /// data from base64; other types are written as strings. A string too long for its column
        /// fails, unless the column is an activity party list. Then it is cut to the column length
        /// at the last complete entry, and a truncation warning is fired.
        /// </summary>
        private void AssignValue(PipelineBuffer output, int outputIndex, IDTSOutputColumn100 column, string currentValue)
        {
            switch (column.DataType)
            {
                case RuntimeWrapper.DataType.DT_I4:
                    output[outputIndex] = Convert.ToInt32(currentValue, cultureInfo);
                    break;

                case RuntimeWrapper.DataType.DT_R8:
                    output[outputIndex] = Convert.ToDouble(currentValue, cultureInfo);
                    break;

                case RuntimeWrapper.DataType.DT_BOOL:
                    // A "1" is stored as true; any other value is true only when it reads
                    // "true", ignoring case.
                    output[outputIndex] = currentValue.Equals("1") || currentValue.ToLower(CultureInfo.CurrentCulture).Equals("true");
                    break;

                case RuntimeWrapper.DataType.DT_DECIMAL:
                case RuntimeWrapper.DataType.DT_NUMERIC:
                    // NumberStyles.Any allows signs, thousands separators, currency symbols and
                    // exponents, so "1,234.50" in an en-US locale gives 1234.50.
                    output[outputIndex] = decimal.Parse(currentValue, NumberStyles.Any, cultureInfo);
                    break;

                case RuntimeWrapper.DataType.DT_DBDATE:
                case RuntimeWrapper.DataType.DT_DBTIMESTAMP:
                    output[outputIndex] = Convert.ToDateTime(currentValue, cultureInfo);
                    break;

                case RuntimeWrapper.DataType.DT_GUID:
                    output[outputIndex] = new Guid(currentValue);
                    break;

                case RuntimeWrapper.DataType.DT_BYTES:
                case RuntimeWrapper.DataType.DT_IMAGE:
                    output[outputIndex] = Convert.FromBase64String(currentValue);
                    break;

                default:
                    try
                    {
                        output[outputIndex] = currentValue;
                    }
                    catch (DoesNotFitBufferException)
                    {
                        //Test if it's and ActivityParty type.  If it is remove the semi-colon off the end of the last entry.
                        //We can do this as we build the Activity Party value as "Name1:Type1;Name2:Type2;".

                        if (this.crmConnection.IsActivityPartyType(column.Name))
                        {
                            // Example: the value Ann:1;Bob:2; with a column length of 8 is cut to
                            // Ann:1;Bo. The last ';' is at index 5, so Ann:1 is written. If the
                            // cut text has no ';', an empty string is written.
                            var sb = new System.Text.StringBuilder(currentValue.Substring(0, column.Length));
                            int lastSemiColonPosition = sb.ToString().LastIndexOf(';');

                            if (lastSemiColonPosition < 0)
                                sb.Remove(0, sb.Length);
                            else
                                sb.Remove(lastSemiColonPosition, sb.Length - lastSemiColonPosition);

                            output[outputIndex] = sb.ToString();
                            ComponentMetaData.FireWarning(0, "TF Dynamics Source", string.Format(CultureInfo.InvariantCulture, "Data sent to output column \"{0}\" was truncated.", column.Name), string.Empty, 0);
                        }
                        else
                            throw;
                    }
                    break;
            }
        }

        #endregion
        #region Base Component Implementation

        protected override string InitialDescription => "Retrieve data from a Dynamic CRM entity";

        protected override string InitialName => "TF Dynamics CRM Source";

        /// <summary>
        /// The component has no inputs, so these input hooks do nothing.
        /// </summary>
        protected override void FinalizeInput(int inputId) { }

        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType) { }

        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer) { }

        /// <summary>
        /// Prepares a new component: dispositions on, the DYNAMICSCONNECTION slot that
        /// AcquireConnections looks up, the custom properties with their defaults, and the single
        /// output with external metadata in use. Package expressions can set the properties marked
        /// CPET_NOTIFY.
        /// </summary>
        protected override void SetupComponent()
        {
            ComponentMetaData.UsesDispositions = true;
            ComponentMetaData.Description = "Retrieve data from a Dynamics CRM entity";
            ComponentMetaData.ContactInfo = "Dynamics Source;Example Vendor, Inc; Task Factory (c) 2009 - 2017 Example Vendor, Inc; http://www.vendor.example;support@vendor.example";

            IDTSRuntimeConnection100 crmConnection = ComponentMetaData.RuntimeConnectionCollection.New();
            crmConnection.Name = "DYNAMICSCONNECTION";
            crmConnection.Description = "Connection to the Dynamics CRM Server";

            IDTSCustomProperty100 prop = ComponentMetaData.CustomPropertyCollection.New();
            prop.Name = "FilterQuery";
            prop.Value = string.Empty;

            prop = ComponentMetaData.CustomPropertyCollection.New();
            prop.Name = "BatchSize";
            prop.Value = 500;
            prop.Description = "The maximum number of records to retrieve per round trip to the dynamics server";

            prop = ComponentMetaData.CustomPropertyCollection.New();
            prop.Name = "FetchMode";
            prop.Value = FetchModeEnum.EntityName;
            prop.TypeConverter = typeof(FetchModeEnum).AssemblyQualifiedName;
            prop.Description = "How will data be retrieved from the entity. Name or Xml Query?";

            prop = ComponentMetaData.CustomPropertyCollection.New();
            prop.Name = "Entity";
            prop.Value = string.Empty;
            prop.Description = "Name of the entity to retrieve data from";
            prop.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY;

            prop = ComponentMetaData.CustomPropertyCollection.New();
            prop.Name = "QueryXML";
            prop.Value = string.Empty;
            prop.Description = "The XML Query";
            prop.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY;

            prop = ComponentMetaData.CustomPropertyCollection.New();
            prop.Name = "Get Changes";
            prop.Value = false;
            prop.Description = "Get the changes for an entity";
            prop.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY;

            prop = ComponentMetaData.CustomPropertyCollection.New();
            prop.Name = "Changes Token Variable";
            prop.Value = string.Empty;
            prop.Description = "The variable that will contain the tracking changes token.";
            prop.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY;

            prop = ComponentMetaData.CustomPropertyCollection.New();
            prop.Name = "Query Type";
            prop.Value = DynamicsQueryType.Entity;
            prop.Description = "The type of query being used to retrieve data.";
            prop.TypeConverter = typeof(DynamicsQueryType).AssemblyQualifiedName;
            prop.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY;

            MetadataHelpers.CreateCustomPropertyInCollection<string>(ComponentMetaData.CustomPropertyCollection,
                "Metadata Fetch Xml",
                "The xml used to fetch the metadata.",
                string.Empty,
                string.Empty,
                true);

            MetadataHelpers.CreateCustomPropertyInCollection<string>(ComponentMetaData.CustomPropertyCollection,
                "Query Entity",
                "The underlying entity used by the saved query.",
                string.Empty,
                string.Empty,
                true);

            // Only the output's name is set here; its columns come later from
            // ReinitializeMetaData.
            ComponentMetaData.OutputCollection.New();
            ComponentMetaData.OutputCollection[0].Name = "Dynamics Source Output";
            ComponentMetaData.OutputCollection[0].ExternalMetadataColumnCollection.IsUsed = true;

            ComponentMetaData.ValidateExternalMetadata = true;
        }

        /// <summary>
        /// Runs before PrimeOutput and prepares one of the two request forms. It uses the same
        /// condition PrimeOutput uses to choose between change tracking and paged fetch, so the
        /// field PrimeOutput then reads has been set. The locale is captured for every mode.
        /// </summary>
        protected override void SetupForExecute()
        {
            if (this.GetChanges == true && QueryType == DynamicsQueryType.Entity)
            {
                this.changesAttributes = GetSelectedColumns();
            }
            else
            {
                this.fetchXml = BuildFetch();
            }

            this.cultureInfo = CultureInfo.GetCultureInfo(ComponentMetaData.LocaleID);
        }

        /// <summary>
        /// Brings older packages up to the attribute's CurrentVersion by adding the properties each
        /// version introduced. The checks add up, so a version 0 package gets all five properties.
        /// The package version is then stamped as current, and a package already at that version
        /// returns at once.
        /// </summary>
        protected override void UpgradeComponent(int version)
        {
            int currentVersion = ((DtsPipelineComponentAttribute)Attribute.GetCustomAttribute(GetType(), typeof(DtsPipelineComponentAttribute), false)).CurrentVersion;
            int packageVersion = ComponentMetaData.Version;

            if (currentVersion == packageVersion)
                return;

            if (packageVersion < 1)
            {
                MetadataHelpers.CreateCustomPropertyInCollection<bool>(ComponentMetaData.CustomPropertyCollection,
              "Get Changes", "Get the changes for an entity", false, string.Empty, true);

                MetadataHelpers.CreateCustomPropertyInCollection<string>(ComponentMetaData.CustomPropertyCollection,
                  "Changes Token Variable", "The variable that will contain the tracking changes token.", string.Empty, string.Empty, true);
            }

            if (packageVersion < 2)
            {
                var qTypeProp = MetadataHelpers.CreateCustomPropertyInCollection<DynamicsQueryType>(ComponentMetaData.CustomPropertyCollection,
                    "Query Type", "The type of query being used to retrieve data.", DynamicsQueryType.Entity, typeof(DynamicsQueryType).AssemblyQualifiedName, true);
                qTypeProp.Value = DynamicsQueryType.Entity; // fix the value to be set in the designer as entity

                MetadataHelpers.CreateCustomPropertyInCollection<string>(ComponentMetaData.CustomPropertyCollection,
                "Metadata Fetch Xml", "The xml used to fetch the metadata.", string.Empty, string.Empty, true);
            }

            if (packageVersion < 3)
            {
                MetadataHelpers.CreateCustomPropertyInCollection<string>(ComponentMetaData.CustomPropertyCollection,
                    "Query Entity", "The underlying entity used by the saved query.", string.Empty, string.Empty, true);
            }

            ComponentMetaData.Version = currentVersion;
        }


        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType) { }

        #endregion
        #region Constants

        /// <summary>
        /// {0} is the attribute name; the template is used once per output column.
        /// </summary>
        private const string FETCH_ATTRIBUTE = @"<attribute name='{0}'/>";
        /// <summary>
        /// Slots: {0} batch size, {1} page, {2} paging cookie, {3} entity, {4} attribute elements
        /// plus the optional query XML. BuildFetch fills {0}, {3} and {4} and leaves {1} and {2}
        /// behind as {0} and {1} for PrimeOutput.
        /// </summary>
        private const string FETCH_BASE = @"<fetch mapping='logical' count='{0}' page='{1}' paging-cookie='{2}'><entity name='{3}'>{4}</entity></fetch>";
        private const string FETCHALL_BASE = @"<fetch mapping='logical'><entity name='{0}'><all-attributes/></entity></fetch>";

        /// <summary>
        /// Error codes passed to ErrorSupport and carried by PipelineComponentHResultException.
        /// </summary>
        private const int CannotFindConnection = -1071611878;
        private const int ConnectionManagerNotFound = -1071611877;
        private const int CannotAcquireConnection = -1071611876;
        private const int UnexpectedException = -1073548540;
        private const int CannotDeleteInput = -1071611888;
        private const int CannotDeleteOutput = -1071611887;
        private const int CannotInsertInput = -1071611890;
        private const int CannotInsertOutput = -1071611889;
        private const int CannotInsertOutputColumns = -1071611879;
        private const int Data_Redirected = -1071628257;
        private const int CouldNotPrimeOutput = -1071607563;
        private const int Error_MapAttributeName = -1071615978;
        private const int Error_NoDispositionsOnAsyncOutput = -1073450961;
        private const int RequiredPropertyMissing = -1071636447;

        #endregion
        #region Nested Enums

        /// <summary>
        /// EntityName requests only the selected columns. Query also places QueryXML, with its
        /// variable references resolved, inside the entity element.
        /// </summary>
        public enum FetchModeEnum { EntityName = 0, Query = 1 }

        #endregion

    }
}
