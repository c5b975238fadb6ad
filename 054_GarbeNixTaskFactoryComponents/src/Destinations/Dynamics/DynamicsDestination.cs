/*
 * Writes each input row to one Dynamics CRM entity as an insert, update, delete or upsert, as
 * chosen by the DestinationAction property. At design time, SetupComponent builds one input, an
 * error output and a synchronous main output. ReinitializeMetaData rebuilds the external columns
 * from the entity's attributes and reattaches the input mappings. At run time, AcquireConnections
 * opens the connection, SetupForExecute resolves buffer column indexes and builds a template
 * entity, and ProcessBuffer clones that template for each row. For connections other than CRM4,
 * requests are queued in _actions and sent in batches, and ProcessActionResults walks back over
 * the buffer to route each row by its result; CRM4 rows are sent and routed one at a time.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Linq;

using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace GarbeNix.TaskFactory.Components.Destinations.Dynamics
{
    /// <summary>
    /// UpgradeComponent reads CurrentVersion back from this attribute through reflection, and it
    /// stamps upgraded metadata with this number after running its version steps.
    /// </summary>
    [DtsPipelineComponent(
        DisplayName = "TF Dynamics CRM Destination",
		IconResource = "GarbeNix.TaskFactory.Components.Resources.DynamicsDestination.ico",
        ComponentType = ComponentType.DestinationAdapter,
		UITypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.DynamicsDestination.DynamicsDestinationUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
		LocalizationType = typeof(DynamicsDestination),
        CurrentVersion = 3)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [ComVisible(false)]
    public class DynamicsDestination : ComponentBase
    {
        #region | ENUMS |

        /// <summary>
        /// The DestinationAction getter casts the stored property value to this type, so each
        /// member's number is the value the property holds.
        /// </summary>
        public enum DestinationActionTypeEnum
        {
            Insert = 0,
            Update = 1,
            Delete = 2,
            Upsert = 3
        }

        #endregion

        #region | FIELDS |

        /// <summary>
        /// Buffer index of the error output's ErrorDescription column, or -1 when SetupForExecute
        /// could not find it. Every write to this column is guarded by that -1 check.
        /// </summary>
        private int _errorDescriptionColumnIndex = -1;
        /// <summary>
        /// Buffer index of the main output's Id column; -1 turns off writing returned ids.
        /// </summary>
        private int _idColumnIndex = -1;
        /// <summary>
        /// Buffer index of the main output's Action column; -1 turns off writing the returned
        /// action text.
        /// </summary>
        private int _actionColumnIndex = -1;

        /// <summary>
        /// Set by AcquireConnections and cleared by ReleaseConnections; ReinitializeMetaData,
        /// SetupForExecute and ProcessBuffer all use it.
        /// </summary>
        private ConnectionManagers.Dynamics.DynamicsConnection _connection;
        /// <summary>
        /// Template entity built in SetupForExecute with one property per input column;
        /// ProcessBuffer clones it for each row.
        /// </summary>
        private ConnectionManagers.Dynamics.IDynamicsEntity _entity;
        /// <summary>
        /// Maps entity property position i to the buffer column index of input column i. Both are
        /// filled in the same loop, so the positions line up.
        /// </summary>
        private int[] _propertyIndexes;

        /// <summary>
        /// Pending requests for the current batch, one per buffer row in row order.
        /// ProcessActionResults relies on that one-to-one order to match results back to rows, and
        /// the collection is emptied after each flush.
        /// </summary>
        private ConnectionManagers.Dynamics.ExecuteMultipleCollection _actions = new ConnectionManagers.Dynamics.ExecuteMultipleCollection();

        #endregion
        
        #region | PROPERTIES |

        /// <summary>
        /// Falls back to Insert when the property is missing or its value cannot be cast, so an
        /// unreadable setting behaves as Insert.
        /// </summary>
        internal DestinationActionTypeEnum DestinationAction
        {
            get
            {
                DestinationActionTypeEnum action = DestinationActionTypeEnum.Insert;
                try
                {
                    action = (DestinationActionTypeEnum)ComponentMetaData.CustomPropertyCollection["DestinationAction"].Value;
                }
                catch (Exception ex) { }
                return action;
            }
        }

        /// <summary>
        /// Falls back to false on any read or cast failure, even though SetupComponent creates the
        /// property with the value true.
        /// </summary>
        internal bool EnableDuplicateDetectionRules
        {
            get
            {
                bool detect = false;
                try
                {
                    detect = (bool)ComponentMetaData.CustomPropertyCollection["EnableDuplicateDetectionRules"].Value;
                }
                catch (Exception ex) { }
                return detect;
            }
        }

        /// <summary>
        /// Throws if the property is missing or its value is null; callers test only for an empty
        /// string.
        /// </summary>
        internal string DestinationEntity
        {
            get { return ComponentMetaData.CustomPropertyCollection["DestinationEntity"].Value.ToString(); }
        }

        /// <summary>
        /// Read again on every row in ProcessBuffer. Convert.ToInt32 accepts both numeric values
        /// and numeric strings, and SetupForExecute caps the value at 1000.
        /// </summary>
        public int Batch { get { return Convert.ToInt32(ComponentMetaData.CustomPropertyCollection["BatchSize"].Value); } }

        #endregion

        /// <summary>
        /// Does nothing; pending batched requests are flushed at the end of each ProcessBuffer call
        /// instead.
        /// </summary>
        protected override void FinalizeInput(int inputId)
        {
        }

        #region | METHODS |

        /// <summary>
        /// Brings metadata saved by older versions up to the attribute's CurrentVersion. The steps
        /// are cumulative: version 1 metadata receives both the BatchSize property (500) and the
        /// Action output column, while version 2 metadata receives only the Action column. The
        /// stored version is then raised, so the steps do not run again.
        /// </summary>
        protected override void UpgradeComponent(int version)
        {

            // Reads CurrentVersion from this type's own DtsPipelineComponent attribute; attrs[0]
            // exists because the class carries that attribute.
            var attrs = Attribute.GetCustomAttributes(GetType(), typeof(DtsPipelineComponentAttribute), false);
            var curr = (DtsPipelineComponentAttribute)attrs[0];
            var currVersion = curr.CurrentVersion;
            var ourVersion = ComponentMetaData.Version;
            
            if (currVersion != ourVersion)
            {
                if (ourVersion <= 1)
                { 
                    //* add new property BatchSize *//
                    IDTSCustomProperty100 prop = ComponentMetaData.CustomPropertyCollection.New();
                    prop.Name = "BatchSize";
                    prop.Value = 500;
                }

                if (ourVersion <= 2)
                { 
                    //add the action output column
                    var output = ComponentMetaData.OutputCollection["Dynamics NewID Output"];
                    // Matches the Action column that SetupComponent creates for new components: a
                    // wide string of length 6.
                    var id = output.OutputColumnCollection.New();		
                    id.Name = "Action";
                    id.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, 6, 0, 0, 0);    
                }

                ComponentMetaData.Version = currVersion;
            }
        }

        /// <summary>
        /// Accepts every usage type without checks.
        /// </summary>
        protected override void ValidateUsageType(IDTSVirtualInputColumn100 virtualInputColumn, DTSUsageType usageType) { }
        protected override string InitialName { get { return "TF Dynamics CRM Destination"; } }
        protected override string InitialDescription { get { return "Send data to a dynamic CRM server"; } }

        /// <summary>
        /// Makes no per-column adjustment after a column's usage type is set.
        /// </summary>
        protected override void PostProcessInputColumn(IDTSInputColumn100 currentInputColumn, DTSUsageType usageType) { }

        /// <summary>
        /// Runs before ProcessBuffer and needs the _connection opened by AcquireConnections. It
        /// first finds where each needed column sits in the input buffer, then builds the template
        /// entity and the map from entity properties to buffer columns.
        /// </summary>
        protected override void SetupForExecute()
        {
            IDTSInput100 input = ComponentMetaData.InputCollection[0];
            IDTSOutput100 stdOutput = ComponentMetaData.OutputCollection[0];
            IDTSOutput100 mainOutput = ComponentMetaData.OutputCollection[1];

            // Output columns are looked up in input.Buffer, the buffer these rows are read and
            // written through. A failed lookup leaves the index at -1, and the matching write is
            // skipped later.
            try { _errorDescriptionColumnIndex = BufferManager.FindColumnByLineageID(input.Buffer,stdOutput.OutputColumnCollection["ErrorDescription"].LineageID); }
            catch (Exception ex) { }

            try { _idColumnIndex = BufferManager.FindColumnByLineageID(input.Buffer,mainOutput.OutputColumnCollection["Id"].LineageID); }
            catch (Exception ex) { }          

            try { _actionColumnIndex = BufferManager.FindColumnByLineageID(input.Buffer, mainOutput.OutputColumnCollection["Action"].LineageID); }
            catch (Exception ex) { }    

            // The entity object and its primary key name both come from the connection, for the
            // configured DestinationEntity.
            _entity = _connection.CreateEntityObject(DestinationEntity);
            _entity.PrimaryKey = _connection.GetEntityPrimaryKey(DestinationEntity);

            int count = input.InputColumnCollection.Count;
            _propertyIndexes = new int[count];
            
            var externalCollection = input.ExternalMetadataColumnCollection;

            // Input column i becomes entity property i. The linked external column supplies the
            // attribute name, plus the AttributeProperty and ReferenceProperty values that
            // ReinitializeMetaData wrote.
            for (int i = 0; i < count; i++)
            {
                var inputCol = input.InputColumnCollection[i];
               
                var extCol = externalCollection.GetObjectByID(inputCol.ExternalMetadataColumnID);
                
                _propertyIndexes[i] = BufferManager.FindColumnByLineageID(input.Buffer, inputCol.LineageID);
                
                int attrType = (int)extCol.CustomPropertyCollection["AttributeProperty"].Value;
                string refType = (string)extCol.CustomPropertyCollection["ReferenceProperty"].Value;
                
                _entity.AddEntityProperty(extCol.Name, attrType, refType);
            }
                        
            // Caps the batch size by rewriting the property, so 1500 becomes 1000 before any row
            // is read; zero or negative values are left as they are.
            if (Batch > 1000)
            {
                ComponentMetaData.CustomPropertyCollection["BatchSize"].Value = 1000;				
            }            
        }

        #endregion

        #region DESIGN TIME METHODS
        
        #region OVERRIDE METHODS
        
        /// <summary>
        /// Only defers to the base initialization.
        /// </summary>
        public override void Initialize()
        {
            base.Initialize();
        }

        /// <summary>
        /// Resolves the runtime connection named DYNAMICSCONNECTION, casts what its manager returns
        /// to DynamicsConnection and connects at once. Each failure fires a component error and
        /// throws. _connection is cleared first, so a failure before the cast leaves it null.
        /// </summary>
        public override void AcquireConnections(Object transaction)
        {
            _connection = null;

            IDTSRuntimeConnection100 runtimeConnection;
            IDTSConnectionManager100 connectionManager;

            try
            {
                runtimeConnection = ComponentMetaData.RuntimeConnectionCollection["DYNAMICSCONNECTION"];
            }
            catch (Exception ex)
            {
                bool cancel;
                this.ErrorSupport.FireErrorWithArgs(-1071611878, out cancel, new object[] { "DYNAMICSCONNECTION" });
                throw new PipelineComponentHResultException(-1071611878);
            }

            connectionManager = runtimeConnection.ConnectionManager;

            if (connectionManager == null)
            {
                bool cancel;
                this.ErrorSupport.FireErrorWithArgs(-1071611877, out cancel, new object[] { runtimeConnection.ConnectionManagerID });
                throw new PipelineComponentHResultException(-1071611877);
            }

            try
            {
                // A manager that returns another type makes the cast throw, and that is reported
                // the same way as a failed Connect.
                _connection = (ConnectionManagers.Dynamics.DynamicsConnection)connectionManager.AcquireConnection(null);
                _connection.Connect();
            }
            catch (Exception ex)
            {
                bool cancel;
                this.ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { ex.Message });
                throw new PipelineComponentHResultException(-1071611876);
            }
        }

        /// <summary>
        /// This and the other Insert and Delete overrides below keep the layout fixed at one input
        /// and two outputs. Validate checks that layout, and the index lookups OutputCollection[0]
        /// and [1] depend on it.
        /// </summary>
        public override void DeleteInput(int inputID)
        {
            bool cancel;
            ErrorSupport.FireError(-1071611888, out cancel); // Cannot delete an input from this component.
            throw new PipelineComponentHResultException(-1071611888);
        }

        public override void DeleteOutput(int outputID)
        {
            bool cancel;
            ErrorSupport.FireError(-1071611887, out cancel); // Cannot delete an output from this component.
            throw new PipelineComponentHResultException(-1071611887);
        }

        /// <summary>
        /// Output columns stay fixed as well, because SetupForExecute looks up ErrorDescription, Id
        /// and Action by name.
        /// </summary>
        public override void DeleteOutputColumn(int outputID, int outputColumnID)
        {
            bool cancel;
            ErrorSupport.FireError(-1071611880, out cancel); // Cannot delete an output column from this component.
            throw new PipelineComponentHResultException(-1071611880);
        }

        public override IDTSInput100 InsertInput(DTSInsertPlacement insertPlacement, int inputID)
        {
            bool cancel;
            ErrorSupport.FireError(-1071611890, out cancel); // Cannot insert an input on to this component.
            throw new PipelineComponentHResultException(-1071611890);
        }

        public override IDTSOutput100 InsertOutput(DTSInsertPlacement insertPlacement, int outputID)
        {
            bool cancel;
            ErrorSupport.FireError(-1071611889, out cancel); // Cannot insert an output on to this component.
            throw new PipelineComponentHResultException(-1071611889);
        }

        public override IDTSOutputColumn100 InsertOutputColumnAt(int outputID, int outputColumnIndex,
            string name,
            string description)
        {
            bool cancel;
            ErrorSupport.FireError(-1071611879, out cancel); // Cannot insert an output column on to this component.
            throw new PipelineComponentHResultException(-1071611879);
        }

        /// <summary>
        /// Drops the per-run state that SetupForExecute built; the next run rebuilds it.
        /// </summary>
        public override void PostExecute()
        {
            base.PostExecute();
            _propertyIndexes = null;
            _errorDescriptionColumnIndex = -1;
            _idColumnIndex = -1;
        }

        /// <summary>
        /// Called right after a batch of requests has been executed, with the buffer's current row
        /// on the batch's last row. It rewinds to the batch's first row and then walks the results
        /// in order, one row per result. Successful Insert and Upsert rows get Id and Action
        /// written and go to the main output, and failed rows are routed by the input's error
        /// disposition. Returns the number of rows sent to the main output.
        /// </summary>
        private uint ProcessActionResults(PipelineBuffer buffer, 
            ConnectionManagers.Dynamics.ExecuteMultipleCollection actions, int currentRow)
        {
            uint result = 0;

            DestinationActionTypeEnum destAction = DestinationAction;
            // True only for Insert and Upsert; successful Update and Delete rows are not directed
            // to any output here.
            bool failIfNotFound = (destAction == DestinationActionTypeEnum.Insert || destAction == DestinationActionTypeEnum.Upsert);

            // Index 0 is the error output and index 1 the main output, in the order SetupComponent
            // creates them.
            var output = ComponentMetaData.OutputCollection[0];
            var mainOutput = ComponentMetaData.OutputCollection[1];

            DTSRowDisposition errorDisposition = ComponentMetaData.InputCollection[0].ErrorRowDisposition; 
               
            try
            {
                // Moves back to the first row of the batch: with 500 queued results and the
                // current row at 999, the walk starts at row 500.
                buffer.CurrentRow = buffer.CurrentRow - (actions.Count - 1);
            }
            catch 
            {
                // If the rewind is rejected, the batch is taken to be the buffer's last rows; for
                // example, 1200 rows with 200 results give a start of 1000.
                buffer.CurrentRow = buffer.RowCount - actions.Count;
            }

            // Assumes GetActions yields results in the order they were queued, so the nth result
            // matches the nth row from the start position.
            foreach (var item in actions.GetActions())
            {
                if (item.Value.ErrorCode == 0)
                {
                    if (failIfNotFound)
                    {
                        if (_idColumnIndex != -1)
                        {
                            // A result without an id, or without action text, leaves that output
                            // column untouched.
                            if (item.Value.Id != null)
                            {
                                buffer[_idColumnIndex] = item.Value.Id;
                            }
                        }

                        if (_actionColumnIndex != -1)
                        {
                            if (!String.IsNullOrEmpty(item.Value.Action))
                            {
                                buffer[_actionColumnIndex] = item.Value.Action;
                            }
                        }                        

                        buffer.DirectRow(mainOutput.ID);
                        result++;
                    }
                }
                else
                {
                    // Under RD_IgnoreFailure neither case matches, so the failed row is passed
                    // over without being directed.
                    switch (errorDisposition)
                    {
                        case DTSRowDisposition.RD_RedirectRow:
                            if (_errorDescriptionColumnIndex != -1)
                            {
                                buffer[_errorDescriptionColumnIndex] = item.Value.ErrorMessage;
                            }

                            break;

                        case DTSRowDisposition.RD_FailComponent:
                            // A message containing "Does Not Exist" only raises a warning, even
                            // under RD_FailComponent; any other error throws and aborts the
                            // buffer. Upsert warnings also name the primary key and the entity.
                            if (item.Value.ErrorMessage.Contains("Does Not Exist"))
                            {
                                if (destAction == DestinationActionTypeEnum.Upsert)
                                {
                                    ComponentMetaData.FireWarning(0, "TF Dynamics Destination", item.Value.ErrorMessage + " The Upsert works only if the value of " +
                                        _entity.PrimaryKey + " points to an existing record in the " + _entity.Name + " entity.", string.Empty, 0);
                                }
                                else
                                {
                                    ComponentMetaData.FireWarning(0, "TF Dynamics Destination", item.Value.ErrorMessage, string.Empty, 0);
                                }
                            }
                            else
                            {
                                throw new Exception(item.Value.ErrorMessage);
                            }

                            break;
                    }

                    if (errorDisposition == DTSRowDisposition.RD_RedirectRow)
                    {
                        // The error and column codes are -1 here; the message reaches the user
                        // through the ErrorDescription column instead.
                        buffer.DirectErrorRow(output.ID, -1, -1);

                    }
                }

                // Advances exactly one row per result, which keeps rows and results aligned.
                buffer.NextRow();
            }

            // Restores the caller's position so ProcessBuffer's NextRow loop continues after the
            // batch. The final flush passes 0, which also passes this check and puts the buffer
            // back on row 0.
            if (currentRow > -1)
            {
                buffer.CurrentRow = currentRow;
            }
            

            return result;
        }

        /// <summary>
        /// Turns each buffer row into a request for the configured action, reading the action,
        /// duplicate setting and error disposition once per buffer. Any exception that escapes,
        /// including a rethrow under RD_FailComponent, is caught at the end, reported as two errors
        /// and raised as a pipeline HResult failure.
        /// </summary>
        protected override void ProcessBuffer(int inputId, PipelineBuffer buffer)
        {
            try
            {              
                int propertyCount = _entity.GetEntityPropertiesCount();
                DestinationActionTypeEnum destAction = DestinationAction;
                bool enableDuplicateRules = EnableDuplicateDetectionRules;
                DTSRowDisposition errorDisposition = ComponentMetaData.InputCollection[0].ErrorRowDisposition;
                
                IDTSOutput100 output =  ComponentMetaData.OutputCollection[0];
                IDTSOutput100 mainOutput = ComponentMetaData.OutputCollection[1];                
                
                bool failIfNotFound = (destAction == DestinationActionTypeEnum.Insert || destAction == DestinationActionTypeEnum.Upsert);
                
                uint processCount = 0;

                while (buffer.NextRow())
                {
                    // Each row gets its own clone of the template, with the primary key name
                    // copied onto it explicitly.
                    ConnectionManagers.Dynamics.IDynamicsEntity row = _entity.Clone();
                    row.PrimaryKey = _entity.PrimaryKey;

                    #region SET ENTITY PROPERTY VALUES

                    // Property i reads buffer column _propertyIndexes[i]. GetValueFromBuffer turns
                    // null and DBNull into null and converts long data.
                    for (int i = 0; i < propertyCount; i++)
                    {
                        var iColIndex = _propertyIndexes[i];

                        object bufferValue = GetValueFromBuffer(buffer, iColIndex);
                        row.SetEntityPropertyValue(i, bufferValue);
                    }

                    #endregion

                    // id stays empty for Delete, and errorCode stays -1 unless a CRM4 row fails
                    // under RD_RedirectRow.
                    Guid id = Guid.Empty;

                    int errorCode = -1;

                    #region EXECUTE MULTIPLE

                    // Versions other than CRM4 queue requests and send them in batches; CRM4 sends
                    // each row as soon as it is read.
                    if (_connection.CRMVersion != ConnectionManagers.Dynamics.DynamicsConnection.VersionEnum.CRM4)
                    {
                        try
                        {
                            switch (destAction)
                            {
                                case DestinationActionTypeEnum.Insert:
                                    _actions.AddAction(_connection.GetCreateEntityAction(row, enableDuplicateRules,string.Empty));
                                    break;

                                case DestinationActionTypeEnum.Update:
                                    _actions.AddAction(_connection.GetUpdateEntityAction(row, enableDuplicateRules));
                                    break;

                                case DestinationActionTypeEnum.Delete:
                                    _actions.AddAction(_connection.GetDeleteEntityAction(row));
                                    break;

                                case DestinationActionTypeEnum.Upsert:
                                    _actions.AddAction(_connection.GetUpsertEntityAction(row, enableDuplicateRules));
                                    break;

                                default:
                                    throw new Exception("Unhandled destination action type.");
                            }
                        }
                        catch (Exception e)
                        {
                            // If building the request fails, a placeholder with ErrorCode 1 and
                            // the message is queued instead. The queue then still holds one entry
                            // per row, and ProcessActionResults later routes this row as an error.
                            switch (errorDisposition)
                            {
                                case DTSRowDisposition.RD_IgnoreFailure:
                                case DTSRowDisposition.RD_RedirectRow:
                                    _actions.AddAction(new ConnectionManagers.Dynamics.ExecuteMultipleAction(null, "id") { ErrorCode = 1, ErrorMessage = e.Message });

                                    // Update the error output ref with the error message.                            
                                    if (_errorDescriptionColumnIndex != -1)
                                    {
                                        buffer[_errorDescriptionColumnIndex] = e.Message;
                                    }

                                    break;

                                case DTSRowDisposition.RD_FailComponent:
                                    throw;
                            }
                        }

                        // Flushes once the queue reaches Batch: with a BatchSize of 500 the flush
                        // happens on the 500th row, and a Batch of 0 or less flushes after every
                        // row. Upsert uses its own execute call, which also takes the
                        // duplicate-rules flag.
                        if (_actions.Count >= Batch)
                        {
                            if (destAction == DestinationActionTypeEnum.Upsert)
                            {
                                // _actions is passed by ref, so the call may replace the field;
                                // results are then read from whatever _actions holds.
                                _connection.ExecuteUpsertActions(ref _actions, enableDuplicateRules);
                            }
                            else
                            { 
                                _connection.ExecuteActions(ref _actions);
                            }

                            // buffer.CurrentRow is still the last queued row here;
                            // ProcessActionResults rewinds from it and then restores it.
                            processCount += ProcessActionResults(buffer, _actions,buffer.CurrentRow);
                            _actions.Clear();
                        }
                    }

                    #endregion
                    #region LEGACY ENTITY METHODS
                    else
                    {
                        try
                        {
                            switch (destAction)
                            {
                                case DestinationActionTypeEnum.Insert:
                                    // new Guid throws on a null or malformed id string, and that
                                    // exception lands in the catch below like any other failure.
                                    id = new Guid(_connection.CreateEntityRecord(row, enableDuplicateRules, string.Empty));
                                    if (id == Guid.Empty)
                                    {
                                        throw new Exception(@"Could not create entity record for " + row.Name
                                            + @". The Id for the new record was empty.");
                                    }
                                    break;

                                case DestinationActionTypeEnum.Update:
                                    id = new Guid(_connection.UpdateEntityRecord(row, enableDuplicateRules));
                                    break;

                                case DestinationActionTypeEnum.Delete:
                                    _connection.DeleteEntityRecord(row);
                                    break;

                                case DestinationActionTypeEnum.Upsert:
                                    id = new Guid(_connection.UpsertEntityRecord(row, enableDuplicateRules));
                                    break;

                                default:
                                    throw new Exception("Unhandled destination action type.");
                            }

                            // Only successful Insert and Upsert rows reach the main output,
                            // carrying the returned id.
                            if (failIfNotFound)
                            {
                                if (_idColumnIndex != -1)
                                {
                                    buffer[_idColumnIndex] = id;
                                }

                                buffer.DirectRow(mainOutput.ID);
                                processCount++;
                            }
                        }
                        catch (Exception e)
                        {
                            // Under RD_IgnoreFailure no case matches, so errorCode stays -1 and
                            // the row is not directed.
                            switch (errorDisposition)
                            {
                                case DTSRowDisposition.RD_RedirectRow:
                                    // Update the error output ref with the error message.                            
                                    if (_errorDescriptionColumnIndex != -1)
                                    {
                                        buffer[_errorDescriptionColumnIndex] = e.Message;
                                    }

                                    // The code 1 is passed to DirectErrorRow below. Successful
                                    // CRM4 rows keep -1 and do not reach that call.
                                    errorCode = 1;

                                    break;

                                case DTSRowDisposition.RD_FailComponent:

                                    // Fail when the record is not Found.
                                    if (e.Message.Contains("Does Not Exist"))
                                    {
                                        if (destAction == DestinationActionTypeEnum.Upsert)
                                        {
                                            ComponentMetaData.FireWarning(0, "TF Dynamics Destination", e.Message + " The Upsert works only if the value of " +
                                                row.PrimaryKey + " points to an existing record in the " + row.Name + " entity.", string.Empty, 0);
                                        }
                                        else
                                        {
                                            ComponentMetaData.FireWarning(0, "TF Dynamics Destination", e.Message, string.Empty, 0);
                                        }
                                    }
                                    else
                                    {
                                        throw;
                                    }

                                    break;
                            }
                        }

                        if (errorDisposition == DTSRowDisposition.RD_RedirectRow && errorCode != -1)
                        {
                            buffer.DirectErrorRow(output.ID, errorCode, -1);
                        }
                    }
                    #endregion
                }
                
                #region EXECUTE FINAL EXECUTE MULTIPLE

                // Sends whatever is left after the loop, so no request stays queued from one
                // buffer to the next.
                if (_connection.CRMVersion != ConnectionManagers.Dynamics.DynamicsConnection.VersionEnum.CRM4)
                {
                    if (_actions.Count > 0)
                    {
                        if (destAction == DestinationActionTypeEnum.Upsert)
                        {
                            _connection.ExecuteUpsertActions(ref _actions, enableDuplicateRules);
                        }
                        else
                        { 
                            _connection.ExecuteActions(ref _actions);
                        }
                        
                        // Passing 0 leaves the buffer positioned on its first row after the walk.
                        processCount += ProcessActionResults(buffer, _actions,0);
                        _actions.Clear();
                    }
                }

                #endregion
                
                // Counts only the rows directed to the main output; error rows and undirected rows
                // are not included.
                this.ComponentMetaData.IncrementPipelinePerfCounter(103, processCount);
            }
            catch (Exception ex)
            {
                bool cancel = false;
                ErrorSupport.FireErrorWithArgs(-1073548540, out cancel, new object[] { ex.Message });
                ErrorSupport.FireErrorWithArgs(-1071607559, out cancel, new object[] { this.ComponentMetaData.IdentificationString });
                throw new PipelineComponentHResultException(-1071607559);
            }
        }

        /// <summary>
        /// Converts one buffer cell into a value for the entity. Null or DBNull gives null, and
        /// ordinary columns are returned unchanged. DT_IMAGE blobs become a Base64 string of all
        /// their bytes, DT_TEXT and DT_NTEXT become a string via GetString, and any other blob type
        /// throws, which ProcessBuffer's outer catch reports.
        /// </summary>
        private object GetValueFromBuffer(PipelineBuffer buffer, int index)
        {
            object tValue = null;

            if (buffer.IsNull(index) || buffer[index].Equals(DBNull.Value))
            {
                return null;
            }

            tValue = buffer[index];

            BlobColumn blobCol = tValue as BlobColumn;

            if (blobCol == null)
            {
                return tValue;
            }

            switch (blobCol.ColumnInfo.DataType)
            {
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_IMAGE:
                    // The blob length is cast to int, and the whole blob is read in one call
                    // starting at offset 0.
                    string val = Convert.ToBase64String(blobCol.GetBlobData(0, (int)blobCol.Length));
                    return val;

                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT:
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_TEXT:
                    return buffer.GetString(index);

                default:
                    throw new Exception("Unhandled long data found in buffer.");
            }
        }

        /// <summary>
        /// Builds the initial layout. The creation order puts the error output at
        /// OutputCollection[0] and the main output at [1], which later code reads by index.
        /// </summary>
        protected override void SetupComponent()
        {
            ComponentMetaData.ValidateExternalMetadata = true;
            ComponentMetaData.UsesDispositions = true;
            ComponentMetaData.ContactInfo = @"Dynamics Destination;Contoso, Inc; Task Factory (c) 2009 - 2016 Contoso, Inc; http://www.vendor.example;support@vendor.example";

            // This name must match the one that AcquireConnections looks up.
            IDTSRuntimeConnection100 connection = ComponentMetaData.RuntimeConnectionCollection.New();
            connection.Name = "DYNAMICSCONNECTION";
            connection.Description = "Connection to the dynamics crm server";

            IDTSCustomProperty100 destEntity = ComponentMetaData.CustomPropertyCollection.New();
            destEntity.Name = "DestinationEntity";
            destEntity.Value = string.Empty;

            IDTSCustomProperty100 batch = ComponentMetaData.CustomPropertyCollection.New();
            batch.Name = "BatchSize";
            batch.Value = 500;
            batch.Description = "Entity name where data will be inserted, updated or deleted";
            batch.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY;

            IDTSCustomProperty100 destAction = ComponentMetaData.CustomPropertyCollection.New();
            destAction.Name = "DestinationAction";
            destAction.Value = DestinationActionTypeEnum.Insert;
            destAction.TypeConverter = typeof(DestinationActionTypeEnum).AssemblyQualifiedName;
            destAction.Description = "The DDL action that will be executed against the destination entity";

            IDTSCustomProperty100 enableDuplicateDetection = ComponentMetaData.CustomPropertyCollection.New();
            enableDuplicateDetection.Name = "EnableDuplicateDetectionRules";
            enableDuplicateDetection.Value = true;
            enableDuplicateDetection.Description = @"Set to true if you want inserts / upserts to detect whether a duplication record is found during the action. An error will be thrown if a duplicate is found.";

            // The default disposition is RD_FailComponent, so errors stop the component unless the
            // user chooses redirect or ignore.
            IDTSInput100 input = ComponentMetaData.InputCollection.New();
            input.Name = "Dynamics Destination Input";
            input.HasSideEffects = true;
            input.ExternalMetadataColumnCollection.IsUsed = true;
            input.ErrorOrTruncationOperation = "Insert";
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent;

            // Created before the main output so that it ends up at index 0. Its ErrorDescription
            // column holds up to 1024 characters of message text.
            AddErrorOutput("Dynamics Destination Error Output", input.ID, 1);

            IDTSOutputColumn100 errorDesc = ComponentMetaData.OutputCollection[0].OutputColumnCollection.New();
            errorDesc.Name = "ErrorDescription";
            errorDesc.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, 1024, 0, 0, 0);

            // Synchronous to the input and in exclusion group 1, so a row reaches this output only
            // when DirectRow sends it there.
            IDTSOutput100 output = ComponentMetaData.OutputCollection.New();
            output.Name = "Dynamics NewID Output";
            output.SynchronousInputID = input.ID;
            output.ExclusionGroup = 1;

            IDTSOutputColumn100 id = output.OutputColumnCollection.New();
            id.Name = "Id";
            id.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_GUID, 0, 0, 0, 0);

            IDTSOutputColumn100 actionOutput = output.OutputColumnCollection.New();
            actionOutput.Name = "Action";
            actionOutput.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, 6, 0, 0, 0);
        }

        /// <summary>
        /// Used when no mapping existed before a rebuild. Links each external column, as a
        /// read-only input column, to the first upstream column with the same name, ignoring case.
        /// External columns without a match stay unmapped.
        /// </summary>
        protected void AutomapColumns()
        {
            IDTSInput100 input = ComponentMetaData.InputCollection[0];
            IDTSVirtualInput100 vInput = input.GetVirtualInput();

            foreach (IDTSExternalMetadataColumn100 column in ComponentMetaData.InputCollection[0].ExternalMetadataColumnCollection)
            {
                IDTSVirtualInputColumn100 vCol = vInput.VirtualInputColumnCollection
                    .OfType<IDTSVirtualInputColumn100>()
                    .FirstOrDefault(x => x.Name.Equals(column.Name, StringComparison.OrdinalIgnoreCase));

                if (vCol != null)
                {
                    IDTSVirtualInputColumn100 vColumn = vInput.VirtualInputColumnCollection
                        .GetVirtualInputColumnByLineageID(vCol.LineageID);

                    IDTSInputColumn100 inputCol = SetUsageType(input.ID, vInput, vColumn.LineageID, DTSUsageType.UT_READONLY);
                    inputCol.ExternalMetadataColumnID = column.ID;
                }
            }
        }

        /// <summary>
        /// Restores a saved mapping after a rebuild by matching external column names rather than
        /// IDs, since the external columns are recreated. Entries whose InputColumnID is not
        /// positive are skipped, and external columns missing from the saved list stay unmapped
        /// rather than being matched by name.
        /// </summary>
        protected void RemapColumnMappings(List<ExternalColumnMapping> columnMappings)
        {
            IDTSInput100 input = ComponentMetaData.InputCollection[0];
            IDTSVirtualInput100 vInput = input.GetVirtualInput();

            foreach (IDTSExternalMetadataColumn100 column in ComponentMetaData.InputCollection[0].ExternalMetadataColumnCollection)
            {
                foreach (ExternalColumnMapping map in columnMappings)
                {
                    if (map.ExternalColumnName == column.Name && map.InputColumnID > 0)
                    {
                        IDTSVirtualInputColumn100 vCol = vInput.VirtualInputColumnCollection
                            .GetVirtualInputColumnByLineageID(map.InputColumnID);

                        IDTSInputColumn100 inputCol = SetUsageType(input.ID, vInput, vCol.LineageID, DTSUsageType.UT_READONLY);
                        inputCol.ExternalMetadataColumnID = column.ID;
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Snapshots every external column together with its linked input column; a column with no
        /// link is still listed, with no input column set.
        /// </summary>
        private List<ExternalColumnMapping> GetCurrentMappings()
        {
            List<ExternalColumnMapping> mapping = new List<ExternalColumnMapping>();

            foreach (IDTSExternalMetadataColumn100 column in ComponentMetaData.InputCollection[0].ExternalMetadataColumnCollection)
            {
                ExternalColumnMapping map = new ExternalColumnMapping();
                map.ExternalColumnID = column.ID;
                map.ExternalColumnName = column.Name;

                IDTSInputColumn100 iColumn = FindInputColumnByExternalID(column.ID);

                if (iColumn != null)
                {
                    map.InputColumnID = iColumn.LineageID;
                    map.InputColumnName = iColumn.Name;
                }

                mapping.Add(map);
            }

            return mapping;
        }

        /// <summary>
        /// Linear scan that returns the first input column linked to the given external column, or
        /// null.
        /// </summary>
        private IDTSInputColumn100 FindInputColumnByExternalID(int columnId)
        {
            foreach (IDTSInputColumn100 iCol in ComponentMetaData.InputCollection[0].InputColumnCollection)
            {
                if (iCol.ExternalMetadataColumnID == columnId)
                {
                    return iCol;
                }
            }

            return null;
        }

        /// <summary>
        /// Rebuilds the external columns from the entity's attributes for the current action, then
        /// reattaches the input columns. The mapping is captured before base.ReinitializeMetaData
        /// and before the collections are cleared, because RemoveAll below drops the links.
        /// </summary>
        public override void ReinitializeMetaData()
        {
            List<ExternalColumnMapping> columnMapping = GetCurrentMappings();

            base.ReinitializeMetaData();

            string destEntity = DestinationEntity;

            // Needs both an entity name and a connection; the connection is held only between
            // AcquireConnections and ReleaseConnections.
            if (String.IsNullOrEmpty(destEntity))
            {
                bool cancel;
                this.ErrorSupport.FireErrorWithArgs(-1071607640, out cancel, new object[] { "DestinationEntity", this.ComponentMetaData.IdentificationString });
                throw new PipelineComponentHResultException(-1071607640);
            }
                        
            if (_connection == null)
            {
                throw new Exception("Cannot retrieve metadata. Connection is not available");
            }

            IDTSInput100 dInput = ComponentMetaData.InputCollection[0];
            ConnectionManagers.Dynamics.IDynamicsAttribute[] destAttrs = _connection.GetEntityAttributes(destEntity);

            // Sorts by name with string.CompareTo, which is culture-aware, so the external columns
            // come out in alphabetical order.
            Array.Sort<ConnectionManagers.Dynamics.IDynamicsAttribute>(destAttrs,
                delegate(ConnectionManagers.Dynamics.IDynamicsAttribute x,
                    ConnectionManagers.Dynamics.IDynamicsAttribute y)
                {
                    return x.Name.CompareTo(y.Name);
                });

            dInput.InputColumnCollection.RemoveAll();
            dInput.ExternalMetadataColumnCollection.RemoveAll();

            var destAction = DestinationAction;
            var primaryKey = _connection.GetEntityPrimaryKey(destEntity);

            int columnCount = destAttrs.Length;
            for (int i = 0; i < columnCount; i++)
            {
                var attr = destAttrs[i];

                // Filters attributes by action. Insert drops the entity's own primary key and any
                // non-creatable attribute, and Upsert keeps every creatable attribute, including
                // the key. Update keeps updateable attributes, and Delete keeps only the primary
                // key. The Insert test reads as (key and named as the primary key) or not
                // creatable.
                switch (destAction)
                {
                    case DestinationActionTypeEnum.Insert:
                        if (attr.IsPrimaryKey && attr.Name == primaryKey || !attr.IsCreatable)
                        {
                            continue;
                        }
                        break;

                    case DestinationActionTypeEnum.Upsert:
                        if (!attr.IsCreatable)
                        {
                            continue;
                        }
                        break;

                    case DestinationActionTypeEnum.Update:
                        if (!attr.IsUpdateable)
                        {
                            continue;
                        }
                        break;

                    case DestinationActionTypeEnum.Delete:
                        if (!(attr.IsPrimaryKey && attr.Name == primaryKey))
                        {
                            continue;
                        }
                        break;

                    default:
                        throw new Exception("Unhandled action type.");
                }


                IDTSExternalMetadataColumn100 col = dInput.ExternalMetadataColumnCollection.New();
                col.Name = attr.Name;
                // The attribute's data type number is cast directly to the SSIS DataType enum.
                col.DataType = (Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType)attr.AttributeDataType;
                col.Length = attr.Length;
                col.Precision = attr.Precision;
                col.Scale = attr.Scale;
                col.CodePage = 0;

                // SetupForExecute reads these two properties to declare each entity property.
                IDTSCustomProperty100 attrProp = col.CustomPropertyCollection.New();
                attrProp.Name = "AttributeProperty";
                attrProp.Value = attr.DynamicsAttributeType;

                IDTSCustomProperty100 refProp = col.CustomPropertyCollection.New();
                refProp.Name = "ReferenceProperty";
                refProp.Value = attr.Reference;
            }

            // One snapshot entry exists per earlier external column, so an empty snapshot means
            // there were none and names are matched automatically; otherwise the saved links are
            // restored.
            if (columnMapping.Count == 0)
            {
                AutomapColumns();
            }
            else
            {
                RemapColumnMappings(columnMapping);
            }
        }

        /// <summary>
        /// Closes and clears the connection; a second call finds null and does nothing.
        /// </summary>
        public override void ReleaseConnections()
        {
            if (_connection != null)
            {
                _connection.Close();
                _connection = null;
            }
        }

        /// <summary>
        /// Lets the designer change an output column's data type; an unknown output ID or column ID
        /// raises a COMException.
        /// </summary>
        public override void SetOutputColumnDataTypeProperties(int iOutputID, int iOutputColumnID,
            Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType eDataType, int iLength,
            int iPrecision, int iScale, int iCodePage)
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

            //When setting data type properties, some temporary invalid states may occur
            //which may raise exceptions because the metadata is considered to be out of synch.
            //To avoid this we'll save all the properties, set them all so that they are
            //consistent and then revert if there were any problems.
            DataType originalDataType = outputColumn.DataType;
            int originalLength = outputColumn.Length;
            int originalPrecision = outputColumn.Precision;
            int originalScale = outputColumn.Scale;
            int originalCodePage = outputColumn.CodePage;

            try
            {
                outputColumn.SetDataTypeProperties(eDataType, iLength, iPrecision, iScale, iCodePage);
            }
            catch (COMException e)
            {
                bool cancel;
                this.ErrorSupport.FireError(e.ErrorCode, out cancel);
                outputColumn.SetDataTypeProperties(originalDataType, originalLength, originalPrecision, originalScale, originalCodePage);
                throw;
            }
        }

        public override DTSValidationStatus Validate()
        {
            #region CHECK LICENSE
            // Runs outside the try block, so its exceptions are not turned into VS_ISBROKEN.
            Licensing.CheckLicense("IsDynamicsDestinationEnabled");
            #endregion

            try
            {
                #region VALIDATE BASE COMPONENT
                // A corrupt result from the base returns at once; any other base result is kept
                // and may be returned at the end.
                DTSValidationStatus status = base.Validate();
                if (status == DTSValidationStatus.VS_ISCORRUPT)
                {
                    return status;
                }
                #endregion

                #region VALIDATE INPUT/OUTPUTS
                if (ComponentMetaData.InputCollection.Count != 1)
                {
                    bool cancel;
                    ErrorSupport.FireErrorWithArgs(-1071636454, out cancel, new object[] { 1 });
                    return DTSValidationStatus.VS_ISCORRUPT;
                }

                if (ComponentMetaData.OutputCollection.Count != 2)
                {
                    bool cancel;
                    ErrorSupport.FireErrorWithArgs(-1071636456, out cancel, new object[] { 1 });
                    return DTSValidationStatus.VS_ISCORRUPT;
                }

                int errorInput = -1;
                int errorOutput = -1;

                // The error output must be linked to the input; without that link the component is
                // reported corrupt.
                if (!GetErrorOutputInfo(ref errorInput, ref errorOutput))
                {
                    bool cancel;
                    ErrorSupport.FireErrorWithArgs(-939524088, out cancel,
                        new object[] { ComponentMetaData.InputCollection[0].ID });
                    return DTSValidationStatus.VS_ISCORRUPT;
                }
                #endregion

                #region CHECK ENTITY
                // An empty entity name marks the component broken, but validation continues to the
                // end.
                if (String.IsNullOrEmpty(DestinationEntity))
                {
                    bool cancel;
                    ErrorSupport.FireError(-1071636414, out cancel);
                    status = DTSValidationStatus.VS_ISBROKEN;
                }
                #endregion

                #region CHECK EXTERNAL METADATA COLUMN COLLECTION
                // Asks for new metadata only when the status is still valid, a connection is held,
                // external validation is on and no external columns exist yet.
                if (status == DTSValidationStatus.VS_ISVALID && _connection != null && ComponentMetaData.ValidateExternalMetadata)
                {
                    if (ComponentMetaData.InputCollection[0].ExternalMetadataColumnCollection.Count == 0)
                    {
                        return DTSValidationStatus.VS_NEEDSNEWMETADATA;
                    }
                }
                #endregion

                return status;
            }
            catch (Exception)
            {
                // Any unexpected exception during validation reports the component as broken
                // instead of propagating.
                return DTSValidationStatus.VS_ISBROKEN;
            }
        }

        #endregion

        #endregion

    }
}
