using System;
using System.Globalization;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Collections.ObjectModel;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using SSISUtility;
using VariableWrapper = Microsoft.SqlServer.Dts.Runtime.Variable;
using System.Threading.Tasks;
using System.Threading;
using System.Collections.Concurrent;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    /// <summary>
    /// A data flow component that performs Slowly Changing Dimension processing.
    /// This class is associated with a runtime instance of "ZENMEFEN.TaskFactory.DimensionMerge.DimensionMergeSCD".
    /// </summary>
    public partial class DimensionMergeSCD : PipelineComponent
    {
        /// <summary>
        /// Overrides <see cref="PipelineComponent.GetDependentInputs"/>. 
        /// </summary>
        public override Collection<int> GetDependentInputs(int blockedInputID)
        {
            Collection<int> currentDependencies = new Collection<int>();
            // The pipeline may block one input while the others that are still open go on; this
            // lets the sorted inputs move forward together instead of one filling memory. Each
            // input type lists the other two as its dependencies.
            var inputType = _config.GetInputType(blockedInputID);

            // Is the blocked input the Existing Dimension Input?
            if (inputType == DimensionMergeSCDConfiguration.Input_Type.Existing_Dimension)
            {
                AddDependencyIfAttached(currentDependencies, _config.Input_SourceSystem,
                    DimensionMergeSCDConfiguration.Input_Type.Source_System);
                AddDependencyIfAttached(currentDependencies, _config.Input_SpecialMembers,
                    DimensionMergeSCDConfiguration.Input_Type.Special_Members);
            }

            // Is the blocked input the Source System Input?
            if (inputType == DimensionMergeSCDConfiguration.Input_Type.Source_System)
            {
                AddDependencyIfAttached(currentDependencies, _config.Input_ExistingDimension,
                    DimensionMergeSCDConfiguration.Input_Type.Existing_Dimension);
                AddDependencyIfAttached(currentDependencies, _config.Input_SpecialMembers,
                    DimensionMergeSCDConfiguration.Input_Type.Special_Members);
            }

            // Is the blocked input the Special Members Input?
            if (inputType == DimensionMergeSCDConfiguration.Input_Type.Special_Members)
            {
                AddDependencyIfAttached(currentDependencies, _config.Input_SourceSystem,
                    DimensionMergeSCDConfiguration.Input_Type.Source_System);
                AddDependencyIfAttached(currentDependencies, _config.Input_ExistingDimension,
                    DimensionMergeSCDConfiguration.Input_Type.Existing_Dimension);
            }

            return currentDependencies;
        }

        /// <summary>
        /// Adds the <paramref name="input"/> to the <paramref name="currentDependencies"/> array if the
        /// input is attached and not complete.
        /// </summary>
        /// <param name="currentDependencies">The current dependencies.</param>
        /// <param name="input">The input.</param>
        /// <param name="inputType">Type of the input.</param>
        private void AddDependencyIfAttached(Collection<int> currentDependencies, IDTSInput100 input,
            DimensionMergeSCDConfiguration.Input_Type inputType)
        {
            // An input that is not attached is never a dependency, so the pipeline never blocks on
            // it.
            if (input.IsAttached)
            {
                // Once an input's queue is complete it is dropped as a dependency, so the other
                // inputs can keep running.
                if (!_inputQueue.IsQueueComplete(inputType))
                {
                    currentDependencies.Add(input.ID);
                }
            }
        }

        /// <summary>
        /// The logic that is executed when the buffer contains the complete rowset for an input.
        /// </summary>
        /// <param name="buffer">The buffer being passed to <see cref="ProcessInput"/>.</param>
        /// <param name="inputType">Type of the input (see <see cref="DimensionMergeSCDConfiguration.Input_Type"/>).</param>
        private void ProcessSortedInput(PipelineBuffer buffer, DimensionMergeSCDConfiguration.Input_Type inputType)
        {
            #region Status Messages
            if (_config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.Status))
            {
                SSISUtility.Messaging.PostProgress(this.ComponentMetaData, 0,
                    "Existing Dimension Queue: {0} records.",
                    _inputQueue.QueueCount(DimensionMergeSCDConfiguration.Input_Type.Existing_Dimension));
                SSISUtility.Messaging.PostProgress(this.ComponentMetaData, 0,
                    "Source System Queue: {0} records.",
                    _inputQueue.QueueCount(DimensionMergeSCDConfiguration.Input_Type.Source_System));
            }
            #endregion

            // With one thread, matching runs inline after each buffer, so only keys that are ready
            // at this point are dequeued and the rest wait for a later buffer.
            if (_numRuntimeThreads == 1)
            {
                ProcessIncomingBuffer(inputType, buffer);
                ProcessMatches();
            }
            else
            {
                // The match tasks are started once, on the first buffer from any input, and then
                // drain the queue while later buffers keep arriving.
                if (!_threadsStarted)
                {
                    _matchTasks = new Task[_numRuntimeThreads - 1];
                    for (int i = 0; i < _numRuntimeThreads - 1; i++)
                    {
                        // Each task loops until the whole queue is complete, so the thread calling
                        // ProcessSortedInput is not one of them; together with it that makes
                        // _numRuntimeThreads threads.
                        _matchTasks[i] = Task.Factory.StartNew(() => ProcessMatchesInLoop());
                    }
                    _threadsStarted = true;
                }

                ProcessIncomingBuffer(inputType, buffer);
            }

            // Things are completed when all input queues are complete.
            if (_inputQueue.AllQueuesComplete)
            {
                if (_numRuntimeThreads > 1)
                {
                    // This essentially blocks the current thread until the match tasks are complete.
                    Task.WaitAll(_matchTasks);
                }

                // Outputs are closed only when the queue reports Complete; if all inputs have
                // ended but the status is something else, no end of rowset is sent from this call.
                if (_inputQueue.Status == QueueStatus.Complete)
                {
                    // The guard keeps the audit row to a single one even if this block is reached
                    // more than once.
                    if (!_auditRowCreated)
                    {
                        CreateAuditingRow();
                        _auditRowCreated = true;
                    }

                    // SetEndOfRowset is called only after the audit row is written, so the
                    // auditing output cannot be closed before its one row is added.
                    MarkOutputComplete(_config.Output_Unchanged, _outputBufferUnchanged);
                    MarkOutputComplete(_config.Output_New, _outputBufferNew);
                    MarkOutputComplete(_config.Output_Deleted, _outputBufferDeleted);
                    MarkOutputComplete(_config.Output_UpdatedSCD1, _outputBufferScd1Updated);
                    MarkOutputComplete(_config.Output_ExpiredSCD2, _outputBufferScd2Expired);
                    MarkOutputComplete(_config.Output_NewSCD2, _outputBufferScd2New);
                    MarkOutputComplete(_config.Output_InvalidInput, _outputBufferInvalidInput);
                    MarkOutputComplete(_config.Output_Auditing, _outputBufferAuditing);
                    MarkOutputComplete(_config.Output_Statistics, _outputBufferStatistics);
                }
            }
        }

        /// <summary>
        /// Sends the buffer's row on to the invalid input for notification that it's a duplicate.
        /// </summary>
        /// <param name="buffer">The buffer containing the duplicate data.</param>
        /// <param name="key">The key.</param>
        /// <param name="inputType">Type of the input.</param>
        private void RouteDuplicateKeyToInvalidInput(PipelineBuffer buffer, KeyStruct key,
            DimensionMergeSCDConfiguration.Input_Type inputType)
        {
            try
            {
                if (_config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.Status))
                {
                    SSISUtility.Messaging.PostWarning(this.ComponentMetaData,
                        String.Format(CultureInfo.CurrentCulture, "Duplicate Business Key '{0}' read from {1} input.", key,
                            inputType));
                }

                // The row is copied out of the buffer because the buffer moves to its next row
                // after this call returns.
                object[] rowData = new object[buffer.ColumnCount];
                for (int i = 0; i < rowData.Length; i++)
                {
                    rowData[i] = buffer[i];
                }

                // If it's the existing dimension buffer being read, then send it to the runtime
                // cache so it can be updated and eventually sent out as an invalid input row.
                if (inputType == DimensionMergeSCDConfiguration.Input_Type.Existing_Dimension)
                {
                    ProcessCache_SendExistingToInvalidInput(key, rowData,
                        String.Format(CultureInfo.CurrentCulture, "Duplicate Business Key In {0}: {1}",
                            inputType, key));
                }
                else
                {
                    ProcessCache_SendOtherInputToInvalidInput(key, inputType, rowData,
                        String.Format(CultureInfo.CurrentCulture, "Duplicate Business Key In {0}: {1}",
                            inputType, key));
                }
            }
            catch (Exception ex)
            {
                // Errors raised while routing a duplicate are passed on with the last argument set
                // to true, where the match loop passes false.
                ProcessException(ex, string.Format(CultureInfo.CurrentCulture,
                    "Internal error ({0}) in ProcessInput sending error rows to output.",
                    ex.Message), true);
            }
        }

        /// <summary>
        /// Updates the statistics about rows received from inputs (only rows coming in to queue are used for this count).
        /// </summary>
        /// <param name="inputType">Type of the input.</param>
        private void UpdateInputRowStatistics(DimensionMergeSCDConfiguration.Input_Type inputType)
        {
            if (inputType == DimensionMergeSCDConfiguration.Input_Type.Existing_Dimension)
            {
                _statistics.InputExistingDimensionRowsReceivedAdd(1);
            }
            else if (inputType == DimensionMergeSCDConfiguration.Input_Type.Special_Members)
            {
                _statistics.InputSpecialMembersRowsReceivedAdd(1);
            }
            else if (inputType == DimensionMergeSCDConfiguration.Input_Type.Source_System)
            {
                _statistics.InputSourceSystemRowsReceivedAdd(1);
            }
        }

        /// <summary>
        /// Pulls the next set of data out of the input queue and process's it. This method
        /// is also responsible for routing any rows to the appropriate output.
        /// </summary>
        private void ProcessMatches(DimensionMergeSCDConfiguration.InputColumnDefinitionList nonNullExistingColumns = null)
        {
            // The worker threads pass in a list they built once, so it is not rebuilt on every
            // call.
            if (nonNullExistingColumns == null)
                nonNullExistingColumns = GetNonNullExistingColumns();

            // The loop stops as soon as the status is anything other than DataAvailable, so with
            // one thread, unmatched keys stay queued until the next buffer calls this again.
            while (_inputQueue.Status == QueueStatus.Available)
            {
                KeyStruct key = KeyStruct.NullKeyStruct;
                object[] existingRowData = null;
                object[] specialMembersRowData = null;
                object[] sourceSystemRowData = null;

                var queueValueSet = _inputQueue.Dequeue();
                // A null result from Dequeue can mean another thread took the entry first, so the
                // loop simply checks the status again.
                if (queueValueSet != null)
                {
                    // History rows are taken from the main queue entry only; entries in
                    // OtherMatches add no history.
                    var existingRowHistoryData = queueValueSet.Value.HistoryEntries.Select(item => item.RowData).ToList();

                    // Process the partially filled queue.
                    var queueValue = GetQueueValue(queueValueSet);
                    key = queueValue.Item1;
                    DimensionMergeSCDConfiguration.Input_Type value = queueValue.Item3;
                    switch (value)
                    {
                        case DimensionMergeSCDConfiguration.Input_Type.Existing_Dimension:
                            existingRowData = queueValue.Item2;
                            break;
                        case DimensionMergeSCDConfiguration.Input_Type.Special_Members:
                            specialMembersRowData = queueValue.Item2;
                            break;
                        case DimensionMergeSCDConfiguration.Input_Type.Source_System:
                            sourceSystemRowData = queueValue.Item2;
                            break;

                        default:
                            throw new ArgumentOutOfRangeException();
                    }
                    // OtherMatches holds the entries for the same key from the other inputs. A
                    // later entry of the same input type overwrites the row data of an earlier
                    // one.
                    foreach (var otherValue in queueValueSet.OtherMatches)
                    {
                        queueValue = GetQueueValue(otherValue);
                        value = queueValue.Item3;
                        switch (value)
                        {
                            case DimensionMergeSCDConfiguration.Input_Type.Existing_Dimension:
                                existingRowData = queueValue.Item2;
                                break;
                            case DimensionMergeSCDConfiguration.Input_Type.Special_Members:
                                specialMembersRowData = queueValue.Item2;
                                break;
                            case DimensionMergeSCDConfiguration.Input_Type.Source_System:
                                sourceSystemRowData = queueValue.Item2;
                                break;

                            default:
                                throw new ArgumentOutOfRangeException();
                        }
                    }

                    // A row array stays null for any input that has no row for this key;
                    // ProcessKey has to handle any mix of present and absent inputs.
                    ProcessKey(key, 25, existingRowData, nonNullExistingColumns, existingRowHistoryData, specialMembersRowData, sourceSystemRowData);
                }
            }
        }

        /// <summary>
        /// Used by method <see cref="ProcessSortedInput"/> for the non-buffer specific logic.
        /// </summary>
        private void ProcessMatchesInLoop()
        {
            var nonNullExistingColumns = GetNonNullExistingColumns();
            // Exceptions are reported without stopping the loop, so one bad key does not end the
            // task. The SpinWait stops the thread from calling ProcessMatches over and over while
            // the queue is only Waiting.
            while (_inputQueue.Status != QueueStatus.Complete)
            {
                try
                {
                    ProcessMatches(nonNullExistingColumns);
                }
                catch (Exception ex)
                {
                    ProcessException(ex,
                        string.Format(CultureInfo.CurrentCulture,
                            "Error occurred processing matches: {0} Stack: {1}",
                            ex.Message, ex.StackTrace), false);
                }

                // Spin until status is no longer waiting to prevent extra processing logic.
                SpinWait.SpinUntil(() => !(_inputQueue.Status == QueueStatus.Waiting));
            }
        }

        private static void MarkOutputComplete(IDTSOutput100 output, PipelineBuffer buffer)
        {
            if (output != null)
            {
                if (output.IsAttached)
                {
                    // Outputs that are missing or not attached are skipped, so their buffers are
                    // never touched.
                    buffer.SetEndOfRowset();
                }
            }
        }

        /// <summary>
        /// Gets the value of the queue.
        /// </summary>
        /// <param name="queueValue">The queue value.</param>
        /// <returns>
        /// A tuple containing
        /// <list>
        ///     <item>The <see cref="KeyStruct"/> key;</item>
        ///     <item>The mapped input row when the queue item requested is an input;</item>
        ///     <item>A <see cref="DimensionMergeSCDConfiguration.Input_Type"/> representing the queue when the queue item requested is an input</item>
        /// </list>
        /// </returns>
        /// <exception cref="ArgumentNullException"><paramref name="queueValue"/> is null.</exception>
        private static System.Tuple<KeyStruct, object[], DimensionMergeSCDConfiguration.Input_Type>
            GetQueueValue(QueueResult<DimensionMergeSCDConfiguration.Input_Type, RowDetail> queueValue)
        {
            if (queueValue == null)
                throw new ArgumentNullException("queueValue");

            // The row data is null when the entry has no cache entry, for example when a key has
            // only history rows.
            return new System.Tuple<KeyStruct, object[], DimensionMergeSCDConfiguration.Input_Type>
                       (queueValue.Value.Key,
                        queueValue.Value.CacheEntry == null ? null : queueValue.Value.CacheEntry.RowData,
                        queueValue.QueueKey);
        }

        /// <summary>
        /// Processes the current incoming buffer, putting each row's value into the queue for the processing thread to pick up.
        /// </summary>
        /// <param name="inputType">Type of the input.</param>
        /// <param name="buffer">The buffer.</param>
        private void ProcessIncomingBuffer(DimensionMergeSCDConfiguration.Input_Type inputType, PipelineBuffer buffer)
        {
            while (buffer.NextRow())
            {
                // History is checked before the key is built, and statistics count every row read,
                // including history and duplicate rows.
                var rowIsHistory = DetermineIfRowIsHistory(buffer, inputType);

                UpdateInputRowStatistics(inputType);

                var key = new KeyStruct(_runtimeSortKeyInputColumnDefinitions.ToByteArray(buffer, inputType),
                    _runtimeSortKeyInputColumnDefinitions.TypeHandlerMap);
                
                // See if we already have an object in queue waiting to be processed (matches our current key), and if not (or duplicate) create one.
                var queueObject = _inputQueue.PeekLast(inputType);
                // Rows of one input arrive sorted by business key, so comparing with the last
                // queued entry is enough to group rows for a key. A key that comes back after a
                // different key gets a new entry, so unsorted input is not grouped.
                if (queueObject == null || queueObject.Key != key)
                {
                    queueObject = new RowDetail(key);
                    _inputQueue.Enqueue(inputType, queueObject);
                }

                // History rows for a key are all kept. Only the first non-history row becomes the
                // cache entry, and any later one for the same key is a duplicate.
                if (rowIsHistory)
                {
                    queueObject.HistoryEntries.Add(new RuntimeInputCache.RuntimeInputCacheEntry(buffer));
                }
                else if (queueObject.CacheEntry == null)
                {
                    queueObject.CacheEntry = new RuntimeInputCache.RuntimeInputCacheEntry(buffer);
                }
                else
                {
                    // Duplicate row is present.
                    RouteDuplicateKeyToInvalidInput(buffer, key, inputType);
                }
            }

            // The queue is marked complete only when the pipeline flags the final buffer, which is
            // what AllQueuesComplete and the match loop wait for.
            if (buffer.EndOfRowset)
            {
                _inputQueue.MarkQueueComplete(inputType);
            }
        }

        /// <summary>
        /// Determines whether the specified row from the buffer is historic (typically this is not checked).
        /// </summary>
        /// <param name="buffer">The buffer.</param>
        /// <param name="inputType">Type of the input.</param>
        /// <returns>
        /// <c>true</c> if the row is a historical row of the existing dimension; otherwise <c>false</c>.
        /// </returns>
        private bool DetermineIfRowIsHistory(PipelineBuffer buffer, DimensionMergeSCDConfiguration.Input_Type inputType)
        {
            // Only the existing dimension rows are ever historical.
            if (inputType != DimensionMergeSCDConfiguration.Input_Type.Existing_Dimension)
                return false;

            try
            {
                // If both effective and expiry date columns are mapped, they decide history and
                // the current flag column is ignored.
                if (_runtimeInputColumnScd2EffectiveDate != null && _runtimeInputColumnScd2ExpiryDate != null)
                    return CalculateCurrentForEffectiveAndExpiry(buffer);

                if (_runtimeInputColumnScd2Current != null)
                {
                    #region boolean

                    // A boolean current flag of false means history. If reading it fails, control
                    // falls through to the integer and string checks and finally returns false.
                    if (SSISUtility.DataTypeList.BooleanValued.Contains(_runtimeInputColumnScd2Current.DataType))
                    {
                        try
                        {
                            return !buffer.GetBoolean(_runtimeInputColumnScd2Current.ExistingDimensionBufferIndex);
                        }
                        catch (Exception ex)
                        {
                            if (Debugger.IsAttached)
                            {
                                Debugger.Break();
                            }
                            SSISUtility.Messaging.PostError(this.ComponentMetaData,
                                "Internal error (" + ex.Message + ") in ProcessInput checking history - SCD2 current (boolean).");
                        }
                    }

                    #endregion
                    
                    #region Integer valued

                    if (SSISUtility.DataTypeList.IntegralValued.Contains(_runtimeInputColumnScd2Current.DataType))
                    {
                        try
                        {
                            // Integer flags of any width are widened to decimal before the
                            // comparison, so one configured value works for signed and unsigned
                            // types. Example: a DT_UI1 value of 1 compared with a configured 1
                            // gives current, and any other value gives history.
                            return GetDecimalBufferValue(buffer, _runtimeInputColumnScd2Current.ExistingDimensionBufferIndex, _runtimeInputColumnScd2Current.DataType) !=
                                   _config.SCD2CurrentMemberTrueValueForIntegers;
                        }
                        catch (Exception ex)
                        {
                            if (Debugger.IsAttached)
                            {
                                Debugger.Break();
                            }
                            SSISUtility.Messaging.PostError(this.ComponentMetaData,
                                "Internal error (" + ex.Message + ") in ProcessInput checking history - SCD2 current (integer).");
                            // After a read error the row is treated as current, not as history.
                            return false;
                        }
                    }

                    #endregion

                    #region String valued

                    if (SSISUtility.DataTypeList.StringValued.Contains(_runtimeInputColumnScd2Current.DataType))
                    {
                        try
                        {
                            // The string comparison is ordinal and case-sensitive. A null value
                            // reads as different from the configured value, which makes the row
                            // history.
                            return buffer.GetString(_runtimeInputColumnScd2Current.ExistingDimensionBufferIndex) !=
                                   _config.SCD2CurrentMemberTrueValueForStrings;
                        }
                        catch (Exception ex)
                        {
                            if (Debugger.IsAttached)
                            {
                                Debugger.Break();
                            }
                            SSISUtility.Messaging.PostError(this.ComponentMetaData,
                                "Internal error (" + ex.Message + ") in ProcessInput checking history - SCD2 current (string).");
                        }
                    }

                    #endregion
                }
            }
            catch (Exception ex)
            {
                if (Debugger.IsAttached)
                {
                    Debugger.Break();
                }
                SSISUtility.Messaging.PostError(this.ComponentMetaData,
                    "Internal error (" + ex.Message + ") in ProcessInput checking history.");
            }

            // Rows with no SCD2 column mapped, or with a flag type that is not handled, are
            // treated as current.
            return false;
        }

        /// <summary>
        /// Gets the value of the buffer specified as a decimal (typically used for integer SCD2 Current columns).
        /// </summary>
        /// <param name="buffer">The buffer.</param>
        /// <param name="bufferIndex">The buffer index.</param>
        /// <param name="dataType">The data type represented in the buffer.</param>
        /// <returns>A <see cref="decimal"/> value for the bufferIndex column.</returns>
        private decimal GetDecimalBufferValue(PipelineBuffer buffer, int bufferIndex, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType dataType)
        {
            switch (dataType)
            {
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I1:
                    return buffer.GetSByte(bufferIndex);
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I2:
                    return buffer.GetInt16(bufferIndex);
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4:
                    return buffer.GetInt32(bufferIndex);
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I8:
                    return buffer.GetInt64(bufferIndex);
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI1:
                    return buffer.GetByte(bufferIndex);
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI2:
                    return buffer.GetUInt16(bufferIndex);
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI4:
                    return buffer.GetUInt32(bufferIndex);
                case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI8:
                    return buffer.GetUInt64(bufferIndex);
                default:
                    // Only the eight integer types are handled here; any other type reaches this
                    // throw, and the caller catches it and treats the row as current.
                    throw new ArgumentOutOfRangeException("Unhandled data type specified for SCD2 Current column: " +
                                                          _runtimeInputColumnScd2Current.DataType);
            }
        }

        /// <summary>
        /// Calculates if the row is current for the effective and expiry.
        /// </summary>
        /// <param name="buffer">The buffer.</param>
        /// <returns>A <see cref="bool"/> value determining if the current row is current.</returns>
        private bool CalculateCurrentForEffectiveAndExpiry(PipelineBuffer buffer)
        {
            DateTime? effectiveDate = null;
            DateTime? expiryDate = null;
            try
            {
                effectiveDate = GetDateFromRow(buffer,
                    _runtimeInputColumnScd2EffectiveDate.ExistingDimensionBufferIndex,
                    _runtimeInputColumnScd2EffectiveDate.DataType);
                expiryDate = GetDateFromRow(buffer, _runtimeInputColumnScd2ExpiryDate.ExistingDimensionBufferIndex,
                    _runtimeInputColumnScd2ExpiryDate.DataType);
            }
            catch (Exception ex)
            {
                // If reading either date fails, whatever was read before the failure is kept and
                // the other date stays null; IsCurrent then decides on that partial pair.
                if (Debugger.IsAttached)
                {
                    Debugger.Break();
                }
                SSISUtility.Messaging.PostError(this.ComponentMetaData,
                    "Internal error (" + ex.Message + ") in ProcessInput checking history - SCD2 effective and expiry.");
            }

            // IsCurrent answers "current", so the result is negated to give "is history".
            return !_config.SCD2DateHandling.IsCurrent(effectiveDate, expiryDate);
        }

        /// <summary>
        /// Gets a nullable local DateTime from the row by handling the datatypes of the column in the buffer appropriately.
        /// </summary>
        /// <param name="buffer">The buffer to pull data from.</param>
        /// <param name="bufferIndex">Index of the buffer.</param>
        /// <param name="dataType">The data type represented in the buffer.</param>
        /// <returns>A <see cref="DateTime"/> that is in local time (note this may be a conversion from a date time offset to a date time).</returns>
        private static DateTime? GetDateFromRow(PipelineBuffer buffer, int bufferIndex,
            Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType dataType)
        {
            // A null date column comes back as a null DateTime? so the date handling can tell an
            // open-ended expiry from a real date.
            if (buffer.IsNull(bufferIndex))
                return null;

            // DT_DBDATE is read with GetDate. Every other type is read with GetDateTime, so a date
            // type not listed here must be one that GetDateTime accepts.
            if (dataType == Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBDATE)
                return buffer.GetDate(bufferIndex);

            return buffer.GetDateTime(bufferIndex);
        }

        /// <summary>
        /// Determines whether all inputs have been completely cached.
        /// </summary>
        private bool ProcessCache_InputsCompletelyCached()
        {
            // The special members cache is optional and counts as complete when it is null; the
            // existing dimension and source system caches must be present.
            return _existingDimensionInputCache.IsBufferCacheComplete
                && (_specialMembersInputCache == null || _specialMembersInputCache.IsBufferCacheComplete)
                && _sourceSystemInputCache.IsBufferCacheComplete;
        }
    }
}
