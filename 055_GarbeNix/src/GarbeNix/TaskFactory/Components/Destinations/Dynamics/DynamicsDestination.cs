/*
 * Sends each incoming row to a Dynamics CRM entity as an insert, update, delete or upsert. Results
 * go to two synchronous outputs: one carries the new record Id and action text, and the other
 * carries failed rows with an error description. SetupComponent builds the fixed metadata shape,
 * ReinitializeMetaData fills the external columns from the entity's attributes and maps input
 * columns onto them, and Validate checks that shape. At run time AcquireConnections opens the
 * connection, SetupForExecute resolves buffer column indexes and builds a template entity, and
 * ProcessBuffer clones that template for each row. For connections other than Crm4, requests are
 * queued in _actions and sent in batches, after which FinalizeMultipleBatch rewinds the buffer and
 * walks the results row by row; Crm4 rows are sent one at a time.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.ConnectionManagers.Dynamics;
using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;
using DTSRowDisposition = Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSRowDisposition;

namespace GarbeNix.TaskFactory.Components.Destinations.Dynamics
{
    /// <summary>
    /// CurrentVersion here is the value UpgradeComponent reads back through reflection, so raising
    /// it needs a matching upgrade step there for metadata saved at the older version.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never),
     Microsoft.SqlServer.Dts.Pipeline.DtsPipelineComponent(
         UITypeName =
             "GarbeNix.TaskFactory.Components.UI.Destinations.DynamicsDestination.DynamicsDestinationUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
         CurrentVersion = 3, DisplayName = "TF Dynamics CRM Destination",
         LocalizationType = typeof(DynamicsDestination), ComponentType = ComponentType.DestinationAdapter,
         IconResource =
             "GarbeNix.TaskFactory.Components.Resources.DynamicsDestination.ico"),
     ComVisible(false)
    ]
    public class DynamicsDestination : ComponentBase
    {
        #region Private fields

        /// <summary>
        /// Opened in AcquireConnections and set back to null in ReleaseConnections.
        /// SetupForExecute, ProcessBuffer and ReinitializeMetaData all call it, and
        /// ReinitializeMetaData throws when it is null.
        /// </summary>
        private DynamicsConnection _connection;
        /// <summary>
        /// Template entity built in SetupForExecute with one property per input column, in input
        /// column order. ProcessBuffer clones it for each row, so the template itself never holds
        /// row values.
        /// </summary>
        private IDynamicsEntity _dynamicsEntity;
        /// <summary>
        /// Holds the buffer column index for each input column, at the same position as the
        /// template's properties, so _mappedColumns[i] supplies the value for property i.
        /// </summary>
        private int[] _mappedColumns;

        /// <summary>
        /// Buffer indexes of the ErrorDescription, Id and Action columns, or -1 when
        /// SetupForExecute could not resolve them. Every write to these columns checks for -1
        /// first.
        /// </summary>
        private int _errorColumnID = -1;
        private int _idColumnBufferID = -1;
        private int _actionColumnBufferID = -1;

        /// <summary>
        /// Requests waiting to be sent, one per buffer row read since the last flush and in row
        /// order, placeholder failures included. FinalizeMultipleBatch relies on that one-to-one
        /// order to match results back to rows. It is emptied after each flush and at the end of
        /// ProcessBuffer, so nothing carries over between buffers.
        /// </summary>
        private ExecuteMultipleCollection _actions = new ExecuteMultipleCollection();

        #region Public enums

        /// <summary>
        /// Held as the value of the DestinationAction custom property and cast back from it, so
        /// these numbers decide which action an existing property value means.
        /// </summary>
        public enum DestinationActionTypeEnum
        {
            Insert = 0,
            Update = 1,
            Delete = 2,
            Upsert = 3
        }

        #endregion
        #endregion

        #region Public properties

        /// <summary>
        /// Entity name where data will be inserted, updated or deleted
        /// </summary>
        internal string DestinationEntity
        {
            // Throws if the property is missing or its value is null. ReinitializeMetaData and
            // Validate treat an empty string as not configured.
            get { return ComponentMetaData.CustomPropertyCollection["DestinationEntity"].Value.ToString(); }
        }

        /// <summary>
        /// The DDL action that will be executed against the destination entity
        /// </summary>
        internal DestinationActionTypeEnum DestinationAction
        {
            get
            {
                // Falls back to Insert when the property is missing or its value cannot be cast to
                // the enum, so an unreadable property behaves as an insert without any message.
                var value = DestinationActionTypeEnum.Insert;
                try
                {
                    value = (DestinationActionTypeEnum)ComponentMetaData.CustomPropertyCollection["DestinationAction"].Value;
                }
                catch (Exception)
                {
                    // ignored
                }

                return value;
            }
        }

        internal bool EnableDuplicateDetection
        {
            get
            {
                // Reads as false when the property is missing or is not a bool, even though
                // SetupComponent creates it with true.
                var value = false;
                try
                {
                    value = (bool)ComponentMetaData.CustomPropertyCollection["EnableDuplicateDetectionRules"].Value;
                }
                catch (Exception)
                {
                    // ignored
                }

                return value;
            }
        }

        /// <summary>
        /// Read again on every call. ProcessBuffer compares the queue size to it after each row,
        /// and SetupForExecute caps the stored value at 1000 before rows arrive; a non-numeric
        /// value makes Convert.ToInt32 throw.
        /// </summary>
        public int Batch => Convert.ToInt32(ComponentMetaData.CustomPropertyCollection["BatchSize"].Value);

        #endregion

        #region Protected methods

        /// <summary>
        /// Does nothing; all per-buffer work, including the final flush of queued requests, happens
        /// at the end of ProcessBuffer.
        /// </summary>
        protected override void FinalizeInput(int inputId)
        {
        }

        /// <summary>
        /// Brings metadata saved at an older version up to the CurrentVersion in the class
        /// attribute. The steps are cumulative: version 1 gets both the BatchSize property (500)
        /// and the Action output column, version 2 gets only the column, and both then have their
        /// version set to 3.
        /// </summary>
        protected override void UpgradeComponent(int version)
        {
            // Get the current version
            var currentVersion = ((DtsPipelineComponentAttribute)Attribute.GetCustomAttribute(GetType(), typeof(DtsPipelineComponentAttribute), false)).CurrentVersion;

            // Find the component version
            var loadedVersion = ComponentMetaData.Version;

            if (currentVersion == loadedVersion)
                return;

            if (loadedVersion <= 1)
            {
                var newCustomProperty = ComponentMetaData.CustomPropertyCollection.New();
                newCustomProperty.Name = "BatchSize";
                newCustomProperty.Value = 500;
            }

            if (loadedVersion <= 2)
            {
                // Finds the ID output by the name given in SetupComponent, and uses the same type
                // and length 6 as the Action column created there.
                var newOutputColumn = ComponentMetaData.OutputCollection["Dynamics NewID Output"].OutputColumnCollection.New();
                newOutputColumn.Name = "Action";
                newOutputColumn.SetDataTypeProperties(DataType.DT_WSTR, 6, 0, 0, 0);
            }

            ComponentMetaData.Version = currentVersion;
        }

        /// <summary>
        /// Accepts every usage type; no check is made per column.
        /// </summary>
        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn,
            DTSUsageType usageType)
        {
        }

        protected override string InitialName => "TF Dynamics CRM Destination";

        protected override string InitialDescription => "Send data to a dynamic CRM server";

        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType)
        {
        }

        /// <summary>
        /// Must run after AcquireConnections, because it calls _connection to create the template
        /// entity and to look up its primary key.
        /// </summary>
        protected override void SetupForExecute()
        {
            // Overriding the base to setup the class for row by row processing.
            var input = ComponentMetaData.InputCollection[0];
            var defaultOutput = ComponentMetaData.OutputCollection[0];
            var outputWithId = ComponentMetaData.OutputCollection[1];

            // Each lookup has its own try, so a missing or unattached column leaves only that
            // index at -1 and execution continues.
            try { _errorColumnID = BufferManager.FindColumnByLineageID(input.Buffer, defaultOutput.OutputColumnCollection["ErrorDescription"].LineageID); }
            catch (Exception) { }
            try { _idColumnBufferID = BufferManager.FindColumnByLineageID(input.Buffer, outputWithId.OutputColumnCollection["Id"].LineageID); }
            catch (Exception) { }
            try { _actionColumnBufferID = BufferManager.FindColumnByLineageID(input.Buffer, outputWithId.OutputColumnCollection["Action"].LineageID); }
            catch (Exception) { }

            // The template gets the entity's primary key name; ProcessBuffer copies it onto each
            // clone and the Upsert warnings quote it.
            _dynamicsEntity = _connection.CreateEntityObject(DestinationEntity);
            _dynamicsEntity.PrimaryKey = _connection.GetEntityPrimaryKey(DestinationEntity);

            //Get the mapped columns
            var columnCount = input.InputColumnCollection.Count;
            _mappedColumns = new int[columnCount];
            var externalMetaData = input.ExternalMetadataColumnCollection;
            // Properties are added in input column order, which is what lets ProcessBuffer pair
            // property i with _mappedColumns[i].
            for (var inputColumnIndex = 0; inputColumnIndex < columnCount; inputColumnIndex++)
            {
                //get input column
                var inputColumn = input.InputColumnCollection[inputColumnIndex];

                //get metaData column
                var metaColumn = externalMetaData.GetObjectByID(inputColumn.ExternalMetadataColumnID);

                _mappedColumns[inputColumnIndex] = BufferManager.FindColumnByLineageID(input.Buffer, inputColumn.LineageID);

                // Both custom properties are written onto every external column by
                // ReinitializeMetaData; an external column without them fails here.
                var attributeProperty = (int)metaColumn.CustomPropertyCollection["AttributeProperty"].Value;
                var refProp = (string)metaColumn.CustomPropertyCollection["ReferenceProperty"].Value;

                _dynamicsEntity.AddEntityProperty(metaColumn.Name, attributeProperty, refProp);
            }

            // Writes the cap back to the property, so Batch returns at most 1000 for the rest of
            // the run. For example, a BatchSize of 5000 becomes 1000, while 500 is left as it is.
            if (Batch > 1000)
            {
                ComponentMetaData.CustomPropertyCollection["BatchSize"].Value = 1000;
            }
        }

        public override void Initialize()
        {
            base.Initialize();
        }

        /// <summary>
        /// Resolves the runtime connection named DYNAMICSCONNECTION, asks its connection manager
        /// for a DynamicsConnection and connects it. Each failure fires an error event first and
        /// then throws, so the failure is reported through the component's error events.
        /// </summary>
        public override void AcquireConnections(object transaction)
        {
            _connection = null;
            IDTSRuntimeConnection100 connMgr;
            IDTSConnectionManager100 connManager = null;

            try
            {
                connMgr = ComponentMetaData.RuntimeConnectionCollection["DYNAMICSCONNECTION"];
            }
            catch (Exception)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1071611878, out cancel, "DYNAMICSCONNECTION");
                throw new PipelineComponentHResultException(-1071611878);
            }
            connManager = connMgr.ConnectionManager;

            if (connManager == null)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1071611877, out cancel, connMgr.ConnectionManagerID);
                throw new PipelineComponentHResultException(-1071611877);
            }

            try
            {
                // A connection manager that returns another type fails the cast, and that failure
                // is reported by the same catch as a failed Connect.
                _connection = (DynamicsConnection)connManager.AcquireConnection(null);
                _connection.Connect();
            }
            catch (Exception ex)
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, ex.Message);
                throw new PipelineComponentHResultException(-1071611876);
            }
        }

        /// <summary>
        /// This override and the five after it reject adding or removing inputs, outputs and output
        /// columns. That keeps the fixed shape that Validate and the index-based lookups of input 0
        /// and outputs 0 and 1 depend on.
        /// </summary>
        public override void DeleteInput(int inputID)
        {
            bool fCancel;
            ErrorSupport.FireError(-1071611888, out fCancel);
            throw new PipelineComponentHResultException(-1071611888);
        }

        public override void DeleteOutput(int outputID)
        {
            bool fCancel;

            ErrorSupport.FireError(-1071611887, out fCancel);
            throw new PipelineComponentHResultException(-1071611887);
        }

        public override void DeleteOutputColumn(int outputID, int outputColumnID)
        {
            bool fCancel;

            ErrorSupport.FireError(-1071611880, out fCancel);
            throw new PipelineComponentHResultException(-1071611880);
        }

        public override IDTSInput100 InsertInput(DTSInsertPlacement insertPlacement, int inputID)
        {
            bool fCancel;

            ErrorSupport.FireError(-1071611890, out fCancel);
            throw new PipelineComponentHResultException(-1071611890);
        }

        public override IDTSOutput100 InsertOutput(DTSInsertPlacement insertPlacement, int outputID)
        {
            bool fCancel;

            ErrorSupport.FireError(-1071611889, out fCancel);
            throw new PipelineComponentHResultException(-1071611889);
        }

        public override IDTSOutputColumn100 InsertOutputColumnAt(int outputID, int outputColumnIndex, string name,
            string description)
        {
            bool fCancel;

            ErrorSupport.FireError(-1071611879, out fCancel);
            throw new PipelineComponentHResultException(-1071611879);
        }

        /// <summary>
        /// Clears the per-run lookups set by SetupForExecute, so a later run has to resolve them
        /// again.
        /// </summary>
        public override void PostExecute()
        {
            base.PostExecute();
            _mappedColumns = null;
            _errorColumnID = -1;
            _idColumnBufferID = -1;
        }

        /// <summary>
        /// Applies the results of a flushed batch to the rows that produced them. It moves the
        /// buffer cursor back to the first row of the batch, then handles each queued action in
        /// order and advances one row after each, so the queue must hold exactly one action per
        /// row. currentRow is where the cursor is left afterwards; -1 leaves it after the last
        /// handled row. Returns the number of rows routed to the ID output.
        /// </summary>
        private uint FinalizeMultipleBatch(PipelineBuffer buffer, ExecuteMultipleCollection multipleCollection, int currentRow)
        {
            uint rowsProcessed = 0;
            var action = DestinationAction;
            // Only Insert and Upsert successes are routed to the ID output and counted; successful
            // Update and Delete rows get no DirectRow call here.
            var inSingleCreateAction = (action == DestinationActionTypeEnum.Insert || action == DestinationActionTypeEnum.Upsert);
            var defaultOutput = ComponentMetaData.OutputCollection[0];
            var outputWithId = ComponentMetaData.OutputCollection[1];
            var errorResponse = ComponentMetaData.InputCollection[0].ErrorRowDisposition;

            // Example: with Batch 500 the flush happens while the cursor is on row 499, so
            // subtracting 499 puts it on row 0, the first row of the batch. If the subtraction
            // throws, the cursor is set to RowCount minus the queue size instead; 1200 rows with
            // 200 queued gives row 1000.
            try { buffer.CurrentRow -= (multipleCollection.Count - 1); }
            catch { buffer.CurrentRow = buffer.RowCount - multipleCollection.Count; }

            foreach (var item in multipleCollection.GetActions())
            {
                if (item.Value.ErrorCode == 0)
                {
                    if (inSingleCreateAction)
                    {
                        if (_idColumnBufferID != -1)
                        {
                            if (item.Value.Id != null)
                            {
                                // Id and Action are written only when the result carries them, so
                                // a result without them leaves whatever the buffer column already
                                // held.
                                buffer[_idColumnBufferID] = item.Value.Id;
                            }
                        }
                        if (_actionColumnBufferID != -1)
                        {
                            if (!String.IsNullOrEmpty(item.Value.Action))
                            {
                                buffer[_actionColumnBufferID] = item.Value.Action;
                            }
                        }
                        buffer.DirectRow(outputWithId.ID);

                        rowsProcessed++;
                    }
                }
                else
                {
                    // Under ignore failure the row is neither routed nor counted. Under redirect
                    // the message is stored and the row is sent to the error output below.
                    switch (errorResponse)
                    {
                        case DTSRowDisposition.RD_RedirectRow:
                            if (_errorColumnID != -1)
                            {
                                buffer[_errorColumnID] = item.Value.ErrorMessage;
                            }
                            break;
                        case DTSRowDisposition.RD_FailComponent:
                            // Detect whether this is a possible upsert issue; If so,
                            //    throw over a warning about upserts
                            if (item.Value.ErrorMessage.Contains("Does Not Exist"))
                            {
                                if (action == DestinationActionTypeEnum.Upsert)
                                {
                                    ComponentMetaData.FireWarning(0, "TF Dynamics Destination",
                                        item.Value.ErrorMessage + " The Upsert works only if the value of "
                                        + _dynamicsEntity.PrimaryKey
                                        + " points to an existing record in the "
                                        + _dynamicsEntity.Name
                                        + " entity.", String.Empty, 0);
                                }
                                else
                                {
                                    ComponentMetaData.FireWarning(0, "TF Dynamics Destination", item.Value.ErrorMessage, String.Empty, 0);
                                }
                            }
                            else
                            {
                                throw new Exception(item.Value.ErrorMessage);
                            }
                            break;
                        default:
                            break;
                    }
                    if (errorResponse == DTSRowDisposition.RD_RedirectRow)
                    {
                        buffer.DirectErrorRow(defaultOutput.ID, -1, -1);
                    }
                }

                // Advances in step with the action just handled; this is the row-to-action pairing
                // that the queue order provides.
                buffer.NextRow();
            }

            // Restoring the cursor lets the caller's NextRow loop resume after the batch. For
            // example, the cursor goes back to 499, so the next NextRow reads row 500.
            if (currentRow > -1)
            {
                buffer.CurrentRow = currentRow;
            }

            return rowsProcessed;
        }

        /// <summary>
        /// For CRM versions other than Crm4, rows are queued and sent in batches of Batch. For
        /// Crm4, each row is sent and routed as soon as it is read. Any exception that escapes
        /// fails the component with the message reported.
        /// </summary>
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            try
            {
                // The purpose of the following int is not entirely obvious,
                // since the value assigned is never used except here, but it is
                // needed so that a) the rest of this function can read clearly
                // and b) so that a future programmer can see the shortcut
                // being used below which prevents repeated calls to a read-only field.

                var attributesLength = _dynamicsEntity.GetEntityPropertiesCount();

                // Store the following to save time for the comparisons; otherwise,
                // the value that they return would need to be recalculated for each
                // item in the while loop that follows
                var action = DestinationAction;
                var useDuplicateDetection = EnableDuplicateDetection;
                var errorResponse = ComponentMetaData.InputCollection[0].ErrorRowDisposition;
                var defaultOutput = ComponentMetaData.OutputCollection[0];
                var outputWithId = ComponentMetaData.OutputCollection[1];

                // On the Crm4 path only Insert and Upsert results go to the ID output; Update and
                // Delete successes are not routed there.
                var passesSuccessOutput = (action == DestinationActionTypeEnum.Insert || action == DestinationActionTypeEnum.Upsert);
                uint rowsProcessed = 0;

                while (buffer.NextRow())
                {
                    // A new clone is made for every row, and the primary key name is set on it
                    // explicitly before its values are filled.
                    var newEntity = _dynamicsEntity.Clone();
                    newEntity.PrimaryKey = _dynamicsEntity.PrimaryKey;

                    // Indexes _mappedColumns by property position, so the property count must not
                    // exceed the number of input columns resolved in SetupForExecute.
                    for (var attributeIndex = 0; attributeIndex < attributesLength; attributeIndex++)
                    {
                        var inputColumnIndex = _mappedColumns[attributeIndex];
                        // Null input becomes a null property value, text blobs arrive as strings
                        // and image blobs as Base64. Any other blob type throws outside the inner
                        // try and fails the component.
                        var value = GetColumnValueAsAcceptableType(buffer, inputColumnIndex);

                        // We set the property on the new entity. Cannot do this with the original object because
                        // it needs to be reused for each row.
                        newEntity.SetEntityPropertyValue(attributeIndex, value);
                    }

                    // newGuid stays empty for Delete on the Crm4 path. errorCode moves from -1 to
                    // 1 only when a row fails under redirect.
                    var newGuid = Guid.Empty;
                    var errorCode = -1;

                    // initialize and populate the ExecuteMultipleRequest object with the Requests
                    if (_connection.CRMVersion != DynamicsConnection.VersionEnum.Crm4)
                    {
                        try
                        {
                            switch (action)
                            {
                                case DestinationActionTypeEnum.Insert:
                                    _actions.AddAction(_connection.GetCreateEntityAction(newEntity, useDuplicateDetection, string.Empty));
                                    break;

                                case DestinationActionTypeEnum.Update:
                                    _actions.AddAction(_connection.GetUpdateEntityAction(newEntity, useDuplicateDetection));
                                    break;

                                case DestinationActionTypeEnum.Delete:
                                    _actions.AddAction(_connection.GetDeleteEntityAction(newEntity));
                                    break;

                                case DestinationActionTypeEnum.Upsert:
                                    _actions.AddAction(_connection.GetUpsertEntityAction(newEntity, useDuplicateDetection));
                                    break;

                                default:
                                    throw new Exception("Unhandled destination action type.");
                            }
                        }
                        catch (Exception ex)
                        {
                            // When building the request fails under redirect or ignore, a placeholder
                            // action is queued so the batch still has one entry per row. Under fail,
                            // the exception is rethrown.
                            switch (errorResponse)
                            {
                                case DTSRowDisposition.RD_IgnoreFailure:
                                case DTSRowDisposition.RD_RedirectRow:
                                    _actions.AddAction(new ExecuteMultipleAction(null, "id")
                                    {
                                        ErrorCode = 1,
                                        ErrorMessage = ex.Message
                                    });
                                    if (_errorColumnID != -1)
                                    {
                                        buffer[_errorColumnID] = ex.Message;
                                    }
                                    break;

                                case DTSRowDisposition.RD_FailComponent:
                                    throw;
                            }
                        }

                        // Example: with Batch 500, the 500th queued row triggers the flush while
                        // the cursor is still on it. FinalizeMultipleBatch uses that position both
                        // to rewind and to restore.
                        if (_actions.Count >= Batch)
                        {
                            // Upserts use their own execute call, which also takes the duplicate
                            // detection flag.
                            if (action == DestinationActionTypeEnum.Upsert)
                            {
                                _connection.ExecuteUpsertActions(ref _actions, useDuplicateDetection);
                            }
                            else
                            {
                                _connection.ExecuteActions(ref _actions);
                            }

                            rowsProcessed += FinalizeMultipleBatch(buffer, _actions, buffer.CurrentRow);
                            // Clearing only after the results are applied keeps the
                            // one-action-per-row pairing intact for the next batch.
                            _actions.Clear();
                        }
                    }
                    else
                    {
                        // Crm4 sends each row at once and routes it before the next row is read.
                        try
                        {
                            switch (action)
                            {
                                case DestinationActionTypeEnum.Insert:

                                    // The returned string is parsed as a Guid. A string that is
                                    // not a Guid, or null, makes the constructor throw, and the
                                    // catch below handles it like any other failure.
                                    newGuid = new Guid(_connection.CreateEntityRecord(newEntity, useDuplicateDetection, String.Empty));
                                    if (newGuid == Guid.Empty)
                                    {
                                        throw new Exception($"Could not create entity record for {newEntity.Name}. The Id for the new record was empty.");
                                    }
                                    break;

                                case DestinationActionTypeEnum.Update:
                                    newGuid = new Guid(_connection.UpdateEntityRecord(newEntity, useDuplicateDetection));
                                    break;

                                case DestinationActionTypeEnum.Delete:
                                    // This CRUD method case returns an empty string,
                                    //   so we don't know to assign 'newGuid'
                                    _connection.DeleteEntityRecord(newEntity);
                                    break;

                                case DestinationActionTypeEnum.Upsert:
                                    newGuid = new Guid(_connection.UpsertEntityRecord(newEntity, useDuplicateDetection));
                                    break;

                                default:
                                    throw new Exception("Unhandled destination action type.");
                            }

                            if (passesSuccessOutput)
                            {
                                if (_idColumnBufferID != -1)
                                {
                                    buffer[_idColumnBufferID] = newGuid;
                                }
                                buffer.DirectRow(outputWithId.ID);

                                rowsProcessed++;
                            }
                        }
                        catch (Exception ex)
                        {
                            // Under ignore failure the default branch runs, and the row is routed
                            // to neither output.
                            switch (errorResponse)
                            {
                                case DTSRowDisposition.RD_RedirectRow:
                                    if (_errorColumnID != -1)
                                    {
                                        buffer[_errorColumnID] = ex.Message;
                                    }
                                    errorCode = 1;
                                    break;

                                case DTSRowDisposition.RD_FailComponent:
                                    // Detect whether this is a possible upsert issue; If so,
                                    //    throw over a warning about upserts
                                    if (ex.Message.Contains("Does Not Exist"))
                                    {
                                        if (action == DestinationActionTypeEnum.Upsert)
                                        {
                                            ComponentMetaData.FireWarning(0, "TF Dynamics Destination",
                                                ex.Message + " The Upsert works only if the value of "
                                                + newEntity.PrimaryKey
                                                + " points to an existing record in the "
                                                + newEntity.Name
                                                + " entity.", String.Empty, 0);
                                        }
                                        else
                                        {
                                            ComponentMetaData.FireWarning(0, "TF Dynamics Destination", ex.Message, String.Empty, 0);
                                        }
                                    }
                                    else
                                    {
                                        throw;
                                    }
                                    break;

                                default:
                                    break;
                            }
                        }

                        // Only failed rows go through DirectErrorRow under redirect. errorCode stays
                        // -1 on success and is 1 after a failure.
                        if (errorResponse == DTSRowDisposition.RD_RedirectRow && errorCode != -1)
                        {
                            buffer.DirectErrorRow(defaultOutput.ID, errorCode, -1);
                        }
                    }
                } // End while buffer.NextRow() loop

                // Sends whatever is still queued when the buffer runs out, so no batch spans two
                // calls. For example, 1200 rows at Batch 500 leave 200 queued for this flush, and
                // passing 0 puts the cursor back on the first row.
                if (_connection.CRMVersion != DynamicsConnection.VersionEnum.Crm4 && _actions.Count > 0)
                {
                    if (action == DestinationActionTypeEnum.Upsert)
                    {
                        _connection.ExecuteUpsertActions(ref _actions, useDuplicateDetection);
                    }
                    else
                    {
                        _connection.ExecuteActions(ref _actions);
                    }

                    rowsProcessed += FinalizeMultipleBatch(buffer, _actions, 0);
                    _actions.Clear();
                }

                // The count holds only the rows routed to the ID output.
                ComponentMetaData.IncrementPipelinePerfCounter(103u, rowsProcessed);
            }
            catch (Exception ex)
            {
                // The next two lines appear to be equivalent to what FireError() does,
                // but the advantage here is that we can dictate exactly what is seen
                // by the end user (e.g., FireError() automatically throws over an
                // error code that we may not want to see)
                bool cancel = false;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, ex.Message);
                ErrorSupport.FireErrorWithArgs(-1071607559, out cancel, ComponentMetaData.IdentificationString);
                throw new PipelineComponentHResultException(-1071607559);
            }
        }

        /// <summary>
        /// Converts a buffer value into a form the entity accepts. Null and DBNull give null, and
        /// non-blob values are returned as they are. A BlobColumn of DT_TEXT or DT_NTEXT is read
        /// back as a string, and DT_IMAGE is read whole and Base64 encoded. Any other blob type
        /// throws.
        /// </summary>
        private object GetColumnValueAsAcceptableType(PipelineBuffer buffer, int inputColumnIndex)
        {
            object value = null;

            if (buffer.IsNull(inputColumnIndex) || buffer[inputColumnIndex].Equals(DBNull.Value))
            {
                return null;
            }
            value = buffer[inputColumnIndex];

            // The following code handles BLOB objects
            if (value is BlobColumn blob)
            {
                var info = blob.ColumnInfo;

                switch (info.DataType)
                {
                    case DataType.DT_TEXT:
                    case DataType.DT_NTEXT:
                        return buffer.GetString(inputColumnIndex);

                    case DataType.DT_IMAGE:
                        // blob.Length is cast to int and read from offset 0, so the whole value is
                        // encoded.
                        return Convert.ToBase64String(blob.GetBlobData(0, (int)blob.Length));
                }
                throw new Exception("Unhandled long data found in buffer.");
            }

            return value;
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Builds the fixed component shape: one runtime connection, four custom properties, one
        /// input, the error output at index 0 and the ID output at index 1. Other methods find
        /// these by name and position, so renaming or reordering them here breaks SetupForExecute,
        /// FinalizeMultipleBatch, UpgradeComponent and Validate.
        /// </summary>
        protected override void SetupComponent()
        {
            // Forcing this for Dynamics so that when doing a regular save, metadata is validated
            ComponentMetaData.ValidateExternalMetadata = true;
            ComponentMetaData.UsesDispositions = true;

            ComponentMetaData.ContactInfo =
                "Dynamics Destination;Example Software, Inc; Task Factory (c) 2009 - 2017 Example Software, Inc; http://www.vendor.example;support@vendor.example";

            // Add connection(s)
            var conn = ComponentMetaData.RuntimeConnectionCollection.New();
            conn.Name = "DYNAMICSCONNECTION";
            conn.Description = "Connection to the dynamics crm server";

            // Add properties
            var destinationEntity = ComponentMetaData.CustomPropertyCollection.New();
            destinationEntity.Name = "DestinationEntity";
            destinationEntity.Value = String.Empty;

            var destinationBatch = ComponentMetaData.CustomPropertyCollection.New();
            destinationBatch.Name = "BatchSize";
            destinationBatch.Value = 500;
            destinationBatch.Description = "Entity name where data will be inserted, updated or deleted";
            // CPET_NOTIFY allows BatchSize to be set through a property expression.
            destinationBatch.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY;

            var destinationAction = ComponentMetaData.CustomPropertyCollection.New();
            destinationAction.Name = "DestinationAction";
            destinationAction.Value = DestinationActionTypeEnum.Insert;
            destinationAction.TypeConverter = typeof(DestinationActionTypeEnum).AssemblyQualifiedName;
            destinationAction.Description = "The DDL action that will be executed against the destination entity";

            var detectDuplicates = ComponentMetaData.CustomPropertyCollection.New();
            detectDuplicates.Name = "EnableDuplicateDetectionRules";
            detectDuplicates.Value = true;
            detectDuplicates.Description = "Set to true if you want inserts / upserts to detect whether a duplication record is found during the action. An error will be thrown if a duplicate is found.";

            // Add input
            var input = ComponentMetaData.InputCollection.New();
            input.Name = "Dynamics Destination Input";
            // HasSideEffects keeps the data flow engine from removing the component when nothing
            // is attached downstream.
            input.HasSideEffects = true;
            input.ExternalMetadataColumnCollection.IsUsed = true;
            input.ErrorOrTruncationOperation = "Insert";
            // Fail component is the default disposition; ProcessBuffer and FinalizeMultipleBatch
            // branch on this value for every failed row.
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent;

            // Created before any other output, so it sits at OutputCollection[0], which the next
            // statement and the run-time code use as the error output.
            AddErrorOutput("Dynamics Destination Error Output", input.ID, 1);

            // Add the ErrorDescription column
            var errorDescColumn =
                ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();
            errorDescColumn.Name = "ErrorDescription";
            errorDescColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0);

            var outputWithId = ComponentMetaData.OutputCollection.New();
            outputWithId.Name = "Dynamics NewID Output";
            // Synchronous with the input, so rows reach it only through the DirectRow calls in
            // ProcessBuffer and FinalizeMultipleBatch.
            outputWithId.SynchronousInputID = input.ID;
            outputWithId.ExclusionGroup = 1;

            var idColumn = outputWithId.OutputColumnCollection.New();
            idColumn.Name = "Id";
            idColumn.SetDataTypeProperties(DataType.DT_GUID, 0, 0, 0, 0);

            var actionColumn = outputWithId.OutputColumnCollection.New();
            actionColumn.Name = "Action";
            actionColumn.SetDataTypeProperties(DataType.DT_WSTR, 6, 0, 0, 0);
        }

        /// <summary>
        /// Maps each external column to the first upstream column whose name matches, ignoring
        /// case. The match is marked read-only and linked to the external column, and unmatched
        /// external columns stay unmapped.
        /// </summary>
        protected void AutomapColumns()
        {
            var input = ComponentMetaData.InputCollection[0];
            var virInput = input.GetVirtualInput();

            foreach (IDTSExternalMetadataColumn100 column in ComponentMetaData.InputCollection[0].ExternalMetadataColumnCollection)
            {
                var matchColumn = virInput.VirtualInputColumnCollection.OfType<IDTSVirtualInputColumn100>().FirstOrDefault(col => col.Name.Equals(column.Name, StringComparison.OrdinalIgnoreCase));

                if (matchColumn != null)
                {
                    var virtInputCol = virInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(matchColumn.LineageID);

                    var inCol = SetUsageType(input.ID, virInput, virtInputCol.LineageID, DTSUsageType.UT_READONLY);
                    inCol.ExternalMetadataColumnID = column.ID;
                }
            }
        }

        /// <summary>
        /// Remaps the column mappings.
        /// </summary>
        /// <param name="columnMappings">
        /// The column mappings.
        /// </param>
        protected void RemapColumnMappings(List<ExternalColumnMapping> columnMappings)
        {
            var input = ComponentMetaData.InputCollection[0];
            var virInput = input.GetVirtualInput();

            // Restores mappings saved before the metadata was rebuilt. External columns are
            // matched by exact, case-sensitive name, the saved InputColumnID is used as a lineage
            // ID, and the first usable mapping for each column wins. Saved mappings for columns
            // that are gone after the rebuild are passed over.
            foreach (IDTSExternalMetadataColumn100 column in ComponentMetaData.InputCollection[0].ExternalMetadataColumnCollection)
            {
                foreach (var columnMapping in columnMappings)
                {
                    if (columnMapping.ExternalColumnName == column.Name)
                    {
                        // Only positive values are treated as saved lineage IDs.
                        if (columnMapping.InputColumnID > 0)
                        {
                            var virtInputCol =
                                virInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(
                                    columnMapping.InputColumnID);

                            var inCol = SetUsageType(input.ID, virInput, virtInputCol.LineageID, DTSUsageType.UT_READONLY);
                            inCol.ExternalMetadataColumnID = column.ID;

                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Takes one entry per external column, with the linked input column's lineage ID and name
        /// when one exists. ReinitializeMetaData takes this snapshot before clearing the columns,
        /// so the mappings can be restored afterwards.
        /// </summary>
        private List<ExternalColumnMapping> ExternalDataColumnsList()
        {
            var mappedColumns = new List<ExternalColumnMapping>();

            var columnParameters = ComponentMetaData.InputCollection[0].ExternalMetadataColumnCollection;

            foreach (IDTSExternalMetadataColumn100 currentColumn in columnParameters)
            {
                var externalColumnMapping = new ExternalColumnMapping();

                externalColumnMapping.ExternalColumnID = currentColumn.ID;
                externalColumnMapping.ExternalColumnName = currentColumn.Name;
                var foundColumn = GetInputcolumnByExternalID(currentColumn.ID);

                if (foundColumn != null)
                {
                    externalColumnMapping.InputColumnID = foundColumn.LineageID;
                    externalColumnMapping.InputColumnName = foundColumn.Name;
                }

                mappedColumns.Add(externalColumnMapping);
            }

            return mappedColumns;
        }

        /// <summary>
        /// Linear search that returns the first input column linked to the external column, or
        /// null.
        /// </summary>
        private IDTSInputColumn100 GetInputcolumnByExternalID(int externalColumnId)
        {
            var columnParameters = ComponentMetaData.InputCollection[0].InputColumnCollection;

            foreach (IDTSInputColumn100 inputColumn in columnParameters)
            {
                if (inputColumn.ExternalMetadataColumnID == externalColumnId)
                {
                    return inputColumn;
                }
            }
            return null;
        }

        public override void ReinitializeMetaData()
        {
            // Used this method to reacquire the metadata. This way the component knows to
            // reset its state. There are three main steps. 
            // Step 1 gets all the mapped columns and stores the input column and external column
            //        mapping information about the component in a list.
            var oldMapping = ExternalDataColumnsList();

            base.ReinitializeMetaData();
            var entityName = DestinationEntity;

            // Step 2 Reacquire the external metadata from the connection.
            if (string.IsNullOrEmpty(entityName))
            {
                bool cancel;
                ErrorSupport.FireErrorWithArgs(-1071607640, out cancel,
                    "DestinationEntity", ComponentMetaData.IdentificationString);
                throw new PipelineComponentHResultException(-1071607640);
            }
            if (_connection == null)
            {
                throw new Exception("Cannot retrieve metadata. Connection is not available");
            }

            var input = ComponentMetaData.InputCollection[0];
            // Sorting by name makes the external columns appear in alphabetical order.
            var dynamicsAttributes = _connection.GetEntityAttributes(entityName);

            Array.Sort(dynamicsAttributes, (dynamicsAttribute, dynamicsAttribute2) => dynamicsAttribute.Name.CompareTo(dynamicsAttribute2.Name));
            // Both collections are cleared before rebuilding, which is why the old mapping is
            // captured first.
            input.InputColumnCollection.RemoveAll();
            input.ExternalMetadataColumnCollection.RemoveAll();

            var action = DestinationAction;
            var primaryKey = _connection.GetEntityPrimaryKey(entityName);

            foreach (var dynamicsAttribute in dynamicsAttributes)
            {
                // Filters attributes by action. Insert drops the entity's primary key and anything
                // not creatable, Upsert keeps the key but drops non-creatable attributes, Update
                // keeps only updateable ones, and Delete keeps only the primary key. For Delete,
                // an entity with forty attributes yields a single external column.
                switch (action)
                {
                    case DestinationActionTypeEnum.Insert:
                        if (dynamicsAttribute.IsPrimaryKey)
                        {
                            if (dynamicsAttribute.Name == primaryKey)
                            {
                                continue;
                            }
                        }
                        if (!dynamicsAttribute.IsCreatable)
                        {
                            continue;
                        }
                        break;
                    case DestinationActionTypeEnum.Upsert:
                        if (!dynamicsAttribute.IsCreatable)
                        {
                            continue;
                        }
                        break;
                    case DestinationActionTypeEnum.Update:
                        if (!dynamicsAttribute.IsUpdateable)
                        {
                            continue;
                        }
                        break;
                    case DestinationActionTypeEnum.Delete:
                        if (!dynamicsAttribute.IsPrimaryKey)
                        {
                            continue;
                        }
                        if (!(dynamicsAttribute.Name == primaryKey))
                        {
                            continue;
                        }
                        break;
                    default:
                        throw new Exception("Unhandled action type.");
                }

                var column = input.ExternalMetadataColumnCollection.New();
                column.Name = dynamicsAttribute.Name;
                // The attribute's data type is cast straight to the pipeline DataType, so both
                // must use the same numbering.
                column.DataType = (DataType)dynamicsAttribute.AttributeDataType;
                column.Length = dynamicsAttribute.Length;
                column.Precision = dynamicsAttribute.Precision;
                column.Scale = dynamicsAttribute.Scale;
                column.CodePage = 0;

                // SetupForExecute reads these two properties back to add each entity property.
                var customProperty = column.CustomPropertyCollection.New();
                customProperty.Name = "AttributeProperty";
                customProperty.Value = dynamicsAttribute.DynamicsAttributeType;

                var referenceProperty = column.CustomPropertyCollection.New();
                referenceProperty.Name = "ReferenceProperty";
                referenceProperty.Value = dynamicsAttribute.Reference;
            }

            // Step 3: Performed the appropriate mapping strategy based on whether the package
            // was just opened or restored from an old version.
            if (oldMapping.Count == 0)
            {
                AutomapColumns();
                return;
            }
            RemapColumnMappings(oldMapping);
        }

        /// <summary>
        /// Closes the connection and forgets it; calling this again, or before AcquireConnections,
        /// does nothing.
        /// </summary>
        public override void ReleaseConnections()
        {
            if (_connection != null)
            {
                _connection.Close();
                _connection = null;
            }
        }

        public override void SetOutputColumnDataTypeProperties(int iOutputID, int iOutputColumnID, DataType eDataType,
            int iLength, int iPrecision, int iScale, int iCodePage)
        {
            // Just like with Inputs, we overload this method too. This one is called to cache metadata changes, such
            // as changing the data type properties of columns.
            var givenOutput = ComponentMetaData.OutputCollection.GetObjectByID(iOutputID);
            if (givenOutput == null)
            {
                throw new COMException("Unable to find Output.");
            }

            var gavenColumn = givenOutput.OutputColumnCollection.GetObjectByID(iOutputColumnID);
            if (gavenColumn == null)
            {
                throw new COMException("Unable to find Output Column.");
            }

            //store old values
            var dataType = gavenColumn.DataType;
            var length = gavenColumn.Length;
            var precision = gavenColumn.Precision;
            var scale = gavenColumn.Scale;
            var codePage = gavenColumn.CodePage;

            // try changes
            try
            {
                gavenColumn.SetDataTypeProperties(eDataType, iLength, iPrecision, iScale, iCodePage);
            }
            catch (COMException ex)
            {
                // When the change is rejected, the error is reported, the previous type settings
                // are put back so the column is not left half-changed, and the exception is
                // rethrown.
                bool cancel;
                ErrorSupport.FireError(ex.ErrorCode, out cancel);

                //reset
                gavenColumn.SetDataTypeProperties(dataType, length, precision, scale, codePage);
                throw;
            }
        }

        /// <summary>
        /// The license check runs before the try, so anything it throws escapes instead of becoming
        /// VS_ISBROKEN. The rest checks, in order, base validation, exactly one input, exactly two
        /// outputs and an error output; each of these problems returns VS_ISCORRUPT at once. A
        /// missing DestinationEntity only sets VS_ISBROKEN.
        /// </summary>
        public override DTSValidationStatus Validate()
        {
            // Check for license before validation
            Licensing.CheckLicense("IsDynamicsDestinationEnabled");

            try
            {
                var status = base.Validate();

                // exit if basic validation fails
                if (status == DTSValidationStatus.VS_ISCORRUPT)
                {
                    return status;
                }

                if (ComponentMetaData.InputCollection.Count != 1)
                {
                    bool cancel;
                    ErrorSupport.FireErrorWithArgs(-1071636454, out cancel, 1);
                    return DTSValidationStatus.VS_ISCORRUPT;
                }

                if (ComponentMetaData.OutputCollection.Count != 2)
                {
                    bool cancel;
                    ErrorSupport.FireErrorWithArgs(-1071636456, out cancel, 1);
                    return DTSValidationStatus.VS_ISCORRUPT;
                }

                int errorOutputID = -1;
                int errorRowDisposition = -1;

                var hasErrorOutput = GetErrorOutputInfo(ref errorOutputID, ref errorRowDisposition);

                if (!hasErrorOutput)
                {
                    bool fCancel;
                    ErrorSupport.FireErrorWithArgs(-939524088, out fCancel, ComponentMetaData.InputCollection[0].ID);
                    return DTSValidationStatus.VS_ISCORRUPT;
                }

                if (string.IsNullOrEmpty(DestinationEntity))
                {
                    bool fCancel;
                    ErrorSupport.FireError(-1071636414, out fCancel);
                    status = DTSValidationStatus.VS_ISBROKEN;
                }

                // New metadata is requested only when everything else is valid, a connection is
                // open, external validation is on and no external columns exist yet.
                if (status == DTSValidationStatus.VS_ISVALID && _connection != null)
                {
                    if (ComponentMetaData.ValidateExternalMetadata)
                    {
                        if (ComponentMetaData.InputCollection[0].ExternalMetadataColumnCollection.Count == 0)
                        {
                            return DTSValidationStatus.VS_NEEDSNEWMETADATA;
                        }
                    }
                }

                return status;
            }
            catch (Exception)
            {
                return DTSValidationStatus.VS_ISBROKEN;
            }
        }

        #endregion
    }
}
