/*
 * Builds the one auditing output row and pushes row counters into package variables at the end of
 * execution, for a pipeline component class split over several files. CreateAuditingRow fills an
 * object array sized to the auditing buffer with input audit values, system variables, counters
 * and timing figures, and only then adds the row, under a lock on the buffer. Its two helpers
 * resolve each audit column by name, then its buffer slot by lineage ID, and read variables
 * through the variable dispenser. PostExecute writes counts to user variables, turns the
 * exceptions collected in _threadExceptions into an error, and posts a summary. Each of these
 * three stages has its own try/catch, so one failing stage does not skip the others.
 */
using SQL = ZENMEFEN.TaskFactory.DimensionMerge.DimensionMergeSCDConfiguration;
using System.Data.SqlClient;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Runtime;
using IDTSVariables100 = Microsoft.SqlServer.Dts.Runtime.Wrapper.IDTSVariables100;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.Linq;
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    public partial class DimensionMergeSCD : PipelineComponent
    {
        /// <summary>
        /// Private readonly lock objects, one per concern, so each can be locked on its own and the
        /// object used as the monitor cannot be swapped out between entering and leaving a lock.
        /// </summary>
        private readonly object _lockOptimizedSorting = new object();
        private readonly object _lockUnchangedOutput = new object();
        private readonly object _lockNewOutput = new object();
        private readonly object _lockDeletedOutput = new object();
        private readonly object _lockScd1Output = new object();
        private readonly object _lockScd2Output = new object();
        private readonly object _lockScd2NewOutput = new object();
        private readonly object _lockInvalidOutput = new object();

        /// <summary>
        /// The Slowly Changing Dimension Task Factory component replaces the built-in Microsoft SCD component
        /// </summary>
        public DimensionMergeSCD()
        {
        }

        /// <summary>
        /// Does nothing unless the auditing output exists and is attached downstream. Otherwise it
        /// adds exactly one row per call; slots left null in the array are not written, so those
        /// buffer columns keep the values AddRow gives them.
        /// </summary>
        private void CreateAuditingRow()
        {
            //Only if they want auditing
            if (_config.Output_Auditing == null || false == _config.Output_Auditing.IsAttached)
                return;

            // Any failure inside is posted as an error, recorded in _threadExceptions so
            // PostExecute can report it later, and rethrown wrapped with the original as inner
            // exception.
            try
            {
                //Define record from input copy: Declare a new array with an element for each target buffer column
                object[] newAuditingRow = new object[_outputBufferAuditing.ColumnCount];

                //Copy columns from most recent row
                foreach (SQL.InputColumnDefinition colDef in _config.InputColumnDefinitions.GetItems(SQL.SCDColumnTypeGroup.Auditing))
                {
                    //For this specific input (all rows contain same value)
                    SQL.OutputColumnDefinition outCol = _config.OutputColumnDefinitionList_Auditing.GetItemByExistingDimensionLineageID(colDef.ExistingDimensionLineageID);
                    // Input columns with no matching auditing output column, or whose column is
                    // not in the buffer, are skipped, leaving their slot null.
                    if (null != outCol && outCol.IsInBuffer)
                        newAuditingRow[outCol.BufferIndex] = colDef.AuditValue;
                }

                //Set component-specific columns
                CreateAuditingRow_SetColFromVar(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputPackageName(), "System::PackageName");

                // Stays the empty Guid when the variable cannot be read as exactly one entry.
                Guid executionInstanceGUID = default(Guid);
                IDTSVariables100 vars = null;
                VariableDispenser.LockOneForRead("System::ExecutionInstanceGUID", ref vars);
                if (null != vars && vars.Count == 1)
                {
                    // The variable's value is cast to string and parsed as a GUID; a non-string or
                    // malformed value throws and lands in the outer catch.
                    executionInstanceGUID = new Guid((string)vars[0].Value);
                    vars.Unlock();
                }
                CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputExecutionInstance(), executionInstanceGUID);

                CreateAuditingRow_SetColFromVar(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputMachineName(), "System::MachineName");

                CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputStartTime(), _auditStartTime);

                CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputCountInputED(), _statistics.InputExistingDimensionRowsReceived);
                CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputCountInputSM(), _statistics.InputSpecialMembersRowsReceived);
                CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputCountInputSS(), _statistics.InputSourceSystemRowsReceived);

                CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputCountOutputUnchanged(), _counterOutputUnchanged);
                CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputCountOutputNew(), _counterOutputNew);
                CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputCountOutputDeleted(), _counterOutputDeleted);
                CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputCountOutputSCD2Expired(), _counterOutputScd2Expired);
                CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputCountOutputSCD2New(), _counterOutputScd2New);
                CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputCountOutputSCD1Updated(), _counterOutputScd1Update);
                CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputCountOutputInvalidInput(), _counterOutputInvalid);

                CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputTimeFirstRowInED(), _existingDimensionInputCache.AuditFirstRowTime);
                CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputTimeLastRowInED(), _existingDimensionInputCache.AuditLastRowTime);

                CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputTimeFirstRowInSM(), _specialMembersInputCache.AuditFirstRowTime);
                CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputTimeLastRowInSM(), _specialMembersInputCache.AuditLastRowTime);

                CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputTimeFirstRowInSS(), _sourceSystemInputCache.AuditFirstRowTime);
                CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputTimeLastRowInSS(), _sourceSystemInputCache.AuditLastRowTime);

                // Despite its name, this ends up as the earliest first-row time over the three
                // inputs, with null inputs skipped. Example: existing dimension null, special
                // members 10:00:05, source system 10:00:02 gives 10:00:05 after the first test and
                // 10:00:02 after the second.
                DateTime? inputTimeLastRow = _existingDimensionInputCache.AuditFirstRowTime;

                if (inputTimeLastRow == null || (_specialMembersInputCache.AuditFirstRowTime != null && inputTimeLastRow > _specialMembersInputCache.AuditFirstRowTime))
                    inputTimeLastRow = _specialMembersInputCache.AuditFirstRowTime;

                if (inputTimeLastRow == null || (_sourceSystemInputCache.AuditFirstRowTime != null && inputTimeLastRow > _sourceSystemInputCache.AuditFirstRowTime))
                    inputTimeLastRow = _sourceSystemInputCache.AuditFirstRowTime;

                // Needs both a first match and some input row time. Example: first match at
                // 10:00:03.5 and earliest input at 10:00:02 gives 1500 ms, with the int cast
                // dropping any fraction.
                if (_auditTimeOfFirstMatch != null && inputTimeLastRow != null)
                {
                    SQL.OutputSpecialColumn specialColumnDefinition = SQL.OutputSpecialColumn.AuditOutputMillisecondsUntilFirstMatch();
                    TimeSpan? timeOfFirstCall = _auditTimeOfFirstMatch - inputTimeLastRow;
                    CreateAuditingRow_SetColFromValue(ref newAuditingRow, specialColumnDefinition, (int)timeOfFirstCall.Value.TotalMilliseconds);
                    CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputRowCacheSizeOnFirstMatch(), _auditCacheSizeOfFirstMatch);
                }

                // Cache-size figures are written only when at least one input recorded a first row
                // time.
                if (inputTimeLastRow != null)
                {
                    CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputRowCacheSizeMax(), _auditCacheMaxSize);

                    // The guard avoids dividing by zero. Integer division truncates: a total of
                    // 1000 over 3 samples gives 333.
                    if (_auditCacheAverageSizeCount > 0)
                        CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputRowCacheSizeAverage(), (_auditCacheAverageSizeTotal / (ulong)_auditCacheAverageSizeCount));
                }

                // Upstream backpressure is written as whole milliseconds from the stopwatch, while
                // downstream below is fractional TotalMilliseconds, so the two columns receive
                // different value types.
                CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputRowMillisecondsUpstreamBackpressure(), _delayBufferArrival.ElapsedMilliseconds);
                // The total output rows summed next is the divisor for the sort-hit percentage.
                // The multiply happens before the divide in integer arithmetic, so 37 hits over
                // 200 rows gives 3700 / 200 = 18. The block is skipped when no rows were output.
                CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputRowMillisecondsDownstreamBackpressure(), _delayPipelineBackPressure.Elapsed.TotalMilliseconds);

                //Total output rows
                ulong outputRows = _counterOutputUnchanged + _counterOutputNew + _counterOutputDeleted +
                        _counterOutputScd1Update + _counterOutputScd2Expired + _counterOutputScd2New + _counterOutputInvalid;

                //Unless zero
                if (0 < outputRows)
                    CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputRowSortOptimizationHitPercent(), (_auditCacheSortOptimizationHits * 100 / outputRows));

                // Passed straight through, so null first or last output times leave their slots
                // unset.
                CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputRowTimeFirstRowOut(), _auditTimeOfFirstOutput);
                CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputRowTimeLastRowOut(), _auditTimeOfLastOutput);

                // The maximum output rate is written only when positive; zero leaves the column
                // unset.
                if (0 < _auditOutputRateMax)
                    CreateAuditingRow_SetColFromValue(ref newAuditingRow, SQL.OutputSpecialColumn.AuditOutputRowMaxOutputRowRate(), _auditOutputRateMax);

                //Synchronize access
                lock (_outputBufferAuditing)
                {
                    //Add the row
                    _outputBufferAuditing.AddRow();

                    //Copy the row in, and set any values we populated before the addrow call
                    for (int targetColumn = 0; targetColumn < newAuditingRow.Length; targetColumn++)
                        if (null != newAuditingRow[targetColumn])
                            _outputBufferAuditing[targetColumn] = newAuditingRow[targetColumn];
                }
            }
            catch (Exception ex)
            {
                // Breaks into an attached debugger before reporting; without one, execution simply
                // continues to the reporting below.
                if (Debugger.IsAttached)
                    Debugger.Break();

                // The message names this method and carries the inner message, so the posted error
                // and the thrown exception read the same.
                string errorDescription = "Internal error (" + ex.Message + ") in CreateAuditingRow.";
                SSISUtility.Messaging.PostError(ComponentMetaData, errorDescription);
                _threadExceptions.Add(ex);
                throw new Exception(errorDescription, ex);
            }
        }

        /// <summary>
        /// Looks the column up by its special-column name on the auditing output. When the output
        /// has no such column, the value is dropped silently. A null value leaves the slot null,
        /// which the copy loop in CreateAuditingRow then skips.
        /// </summary>
        private void CreateAuditingRow_SetColFromValue(ref object[] newAuditingRow, SQL.OutputSpecialColumn specialColumnDefinition, object value)
        {
            IDTSOutputColumn100 column = SSISUtility.SSISUtility.FindColumnByName(_config.Output_Auditing, specialColumnDefinition.Name);

            if (null != column)
            {
                int colIndex;
                try
                {
                    // Maps the column's lineage ID to its position in the auditing buffer. A
                    // failure here is rethrown unchanged after an optional debugger break, so the
                    // caller's catch handles it.
                    colIndex = BufferManager.FindColumnByLineageID(_config.Output_Auditing.Buffer, column.LineageID);
                }
                catch
                {
                    if (Debugger.IsAttached)
                        Debugger.Break();
                    throw;
                }

                //Assign it to the row
                newAuditingRow[colIndex] = value;
            }
        }

        /// <summary>
        /// Reads one package variable and stores its value in the given audit column. If the
        /// dispenser does not return exactly one variable, null is passed on and the column stays
        /// unset.
        /// </summary>
        private void CreateAuditingRow_SetColFromVar(ref object[] newAuditingRow, SQL.OutputSpecialColumn specialColumnDefinition, string variableName)
        {
            object value = null;
            IDTSVariables100 vars100 = null;
            VariableDispenser.LockOneForRead(variableName, ref vars100);
            if (null != vars100 && vars100.Count == 1)
            {
                value = vars100[0].Value;
                vars100.Unlock();
            }

            CreateAuditingRow_SetColFromValue(ref newAuditingRow, specialColumnDefinition, value);
        }

        /// <summary>
        /// Runs after all rows are processed. Errors in the counter, thread-error and summary
        /// stages are only posted as messages, so this method itself does not rethrow them.
        /// </summary>
        public override void PostExecute()
        {
            if (_config.WantDebugInformationEvents(SQL.DebugMessageType.API))
                _config.PostDebugInformation("PostExecute called", SQL.DebugMessageType.API);

            base.PostExecute();

            try
            {
                // In memory-optimized mode, input counts come from the shared input queue per
                // input type; otherwise they come from each input's cache.
                if (_config.MemoryOptimized)
                {
                    PostExecute_SetCounterVariable(_config.CounterInputExistingDimension, _inputQueue.CountRows(SQL.Input_Type.Existing_Dimension));
                    PostExecute_SetCounterVariable(_config.CounterInputSourceSystem, _inputQueue.CountRows(SQL.Input_Type.Source_System));
                    PostExecute_SetCounterVariable(_config.CounterInputSpecialMembers, _inputQueue.CountRows(SQL.Input_Type.Special_Members));
                }
                else
                {
                    //Update user variables with counts
                    PostExecute_SetCounterVariable(_config.CounterInputExistingDimension, _existingDimensionInputCache.CountRows);
                    PostExecute_SetCounterVariable(_config.CounterInputSourceSystem, _sourceSystemInputCache.CountRows);
                    PostExecute_SetCounterVariable(_config.CounterInputSpecialMembers, _specialMembersInputCache.CountRows);
                }
                // Output counters are written in both modes; a counter whose variable name is
                // empty is skipped by the helper.
                PostExecute_SetCounterVariable(_config.CounterOutputUnchanged, _counterOutputUnchanged);
                PostExecute_SetCounterVariable(_config.CounterOutputNew, _counterOutputNew);
                PostExecute_SetCounterVariable(_config.CounterOutputDeleted, _counterOutputDeleted);
                PostExecute_SetCounterVariable(_config.CounterOutputSCD1Update, _counterOutputScd1Update);
                PostExecute_SetCounterVariable(_config.CounterOutputSCD2Expired, _counterOutputScd2Expired);
                PostExecute_SetCounterVariable(_config.CounterOutputSCD2New, _counterOutputScd2New);
                PostExecute_SetCounterVariable(_config.CounterOutputInvalidInput, _counterOutputInvalid);
            }
            catch (Exception ex)
            {
                SSISUtility.Messaging.PostError(ComponentMetaData, "Error in PostExecute updating counters: " + ex.Message);
            }

            try
            {
                // The throw is caught just below, so the exception count and the first message
                // appear only as a posted error and PostExecute carries on to the summary.
                if (0 < _threadExceptions.Count)
                {
                    SSISUtility.Messaging.PostError(ComponentMetaData, "Processing errors were detected - please review previous messages.");
                    throw new Exception(_threadExceptions.Count + " exceptions thrown!  First: " + _threadExceptions[0].Message);
                }
            }
            catch (Exception ex)
            {
                SSISUtility.Messaging.PostError(ComponentMetaData, "Error in PostExecute reporting threading errors: " + ex.Message);
            }

            try
            {
                //Report row counts
                SSISUtility.Messaging.PostInformation(ComponentMetaData, "Input rows processed: " + _existingDimensionInputCache.CountRows + " Existing Dimension, " + _specialMembersInputCache.CountRows + " Special Members, " + _sourceSystemInputCache.CountRows + " Source System");
                // Posts the seven output counters in one informational message, in the same order
                // as the counter variables above.
                SSISUtility.Messaging.PostInformation(ComponentMetaData, "Rows output: " + _counterOutputUnchanged + " Unchanged, " + _counterOutputNew + " New, "
                        + _counterOutputDeleted + " Deleted, " + _counterOutputScd1Update + " SCD1, " + _counterOutputScd2Expired + " SCD2 Expired, " + _counterOutputScd2New + " SCD2 New, "
                        + _counterOutputInvalid + " Invalid Input");
            }
            catch (Exception ex)
            {
                SSISUtility.Messaging.PostError(ComponentMetaData, "Error in PostExecute reporting input/output activity: " + ex.Message);
            }

            if (_config.WantDebugInformationEvents(SQL.DebugMessageType.API))
                _config.PostDebugInformation("PostExecute completed", SQL.DebugMessageType.API);
        }

        /// <summary>
        /// Writes a counter into the named variable, converted to that variable's integer type. An
        /// empty or null name does nothing. Casts run in the default unchecked context, so large
        /// values wrap: 70000 into an Int16 variable becomes 4464. Non-integer variable types are
        /// left unchanged.
        /// </summary>
        private void PostExecute_SetCounterVariable(string variableName, ulong counterValue)
        {
            if (!String.IsNullOrEmpty(variableName))
            {
                IDTSVariables100 dts100 = null;
                VariableDispenser.LockOneForWrite(variableName, ref dts100);
                // Wraps the locked collection in the runtime Variables type so DataType can be
                // read and a typed Value assigned.
                Variables vars = DtsConvert.GetWrapper(dts100);
                if (null != vars && vars.Count == 1)
                {
                    if (vars[0].DataType == TypeCode.Int16)
                        vars[0].Value = (Int16)counterValue;
                    else if (vars[0].DataType == TypeCode.UInt16)
                        vars[0].Value = (UInt16)counterValue;
                    else if (vars[0].DataType == TypeCode.Int32)
                        vars[0].Value = (Int32)counterValue;
                    else if (vars[0].DataType == TypeCode.UInt32)
                        vars[0].Value = (UInt32)counterValue;
                    else if (vars[0].DataType == TypeCode.Int64)
                        vars[0].Value = (Int64)counterValue;
                    else if (vars[0].DataType == TypeCode.UInt64)
                        vars[0].Value = counterValue;
                }
                dts100.Unlock();
            }
        }

        #region Memory-Optimized input classes
        /// <summary>
        /// Groups a key with its current cache entry and a list of history entries, which starts
        /// empty and is ready to be appended to.
        /// </summary>
        private class RowDetail
        {
            public RowDetail(KeyStruct key)
            {
                Key = key;
                HistoryEntries = new List<RuntimeInputCache.RuntimeInputCacheEntry>();
            }

            public KeyStruct Key { get; private set; }
            public RuntimeInputCache.RuntimeInputCacheEntry CacheEntry { get; set; }
            public IList<RuntimeInputCache.RuntimeInputCacheEntry> HistoryEntries { get; private set; }
        }

        /// <summary>
        /// Orders RowDetail items only by their KeyStruct, by delegating to its CompareTo, for
        /// sorting or searching lists of details by key.
        /// </summary>
        private class KeyStructComparer : IComparer<RowDetail>
        {
            public int Compare(RowDetail x, RowDetail y)
            {
                return x.Key.CompareTo(y.Key);
            }
        }
        #endregion
    }
}
