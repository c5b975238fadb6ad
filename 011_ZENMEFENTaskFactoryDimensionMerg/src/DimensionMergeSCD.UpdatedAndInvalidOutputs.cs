/*
 * Builds rows from cached arrays and sends them to three outputs: new SCD2 versions, SCD1 updates
 * and invalid input. Each send method does nothing unless its output exists and is attached. It
 * takes that output's lock and stages values in an object array indexed by buffer column. It then
 * fills the output's special columns, appends one buffer row and copies in every non-null staged
 * value. A failure at any stage is posted to the component, recorded in _threadExceptions and
 * rethrown wrapped. Two helpers are shared across the methods: UpdateAuditKeyColumns stamps audit
 * columns, and ProcessCache_SendInputToInvalidInputHelper writes the source input name and error
 * text.
 */
using System;
using System.Diagnostics;
using System.Threading;

using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    /// <summary>
    /// This is a Task Factory component that reads two data flows: one containing the contents of the existing dimension; the other containing all the new and updated business data (+ SCD columns, if any).
    /// </summary>
    public partial class DimensionMergeSCD : Microsoft.SqlServer.Dts.Pipeline.PipelineComponent
    {
        /// <summary>
        /// Emits a new SCD2 version of an existing dimension row. It starts from a copy of the
        /// existing row's mapped columns, then overwrites the surrogate key, effective and expiry
        /// dates, current-record flag, row change reason and audit columns. Because of that order,
        /// these later steps win over values copied in the map step. The SCD2 New counter at the
        /// end rises even when nothing is sent.
        /// </summary>
        void ProcessCache_SendUpdatedExistingToSCD2New(KeyStruct key, object[] existingRow, string rowChangeReason)
        {
            // When the output is missing or unattached, the whole build is skipped and control
            // drops straight to the counter update at the end of the method.
            if (_config.Output_NewSCD2 != null && _config.Output_NewSCD2.IsAttached == true)
            {
                try
                {
                    // Staging and AddRow both happen under this output's own lock, so threads
                    // sending keys here cannot interleave column writes into one buffer row. The
                    // other outputs use separate locks and are not blocked by this one.
                    lock (_lockScd2NewOutput)
                    {
                        #region Map

                        // The row is staged in a plain array sized to the buffer's column count.
                        // Nothing touches the pipeline buffer until every earlier step has
                        // succeeded, so a failure before the Output step adds no partial row.
                        object[] outputRow = new object[_outputBufferScd2New.ColumnCount];
                        // Tracks the column being processed so error messages can name it; it
                        // stays -1 if a failure happens before any column is reached.
                        int outputRowColumnIndex = -1;

                        try
                        {
                            foreach (
                                DimensionMergeSCDConfiguration.OutputColumnDefinition outputColumn
                                in _config.OutputColumnDefinitionList_SCD2New.GetItems(DimensionMergeSCDConfiguration.OutputColumnDefinition.OutputColumnDefinitionSourceType.FromInput)
                                )
                            {
                                // Set before the lookup, so a failure while reading this column
                                // reports its index.
                                outputRowColumnIndex = outputColumn.BufferIndex;
                                // Output columns are matched back to input definitions by
                                // existing-dimension lineage ID, and values are read at the
                                // existing-dimension buffer index. For this to work, existingRow
                                // must be laid out like the existing dimension input.
                                DimensionMergeSCDConfiguration.InputColumnDefinition inputColumn = _config.InputColumnDefinitions.GetItemByExistingDimension(outputColumn.MappedToExistingDimensionLineageID);

                                if (outputColumn.IsInBuffer == true)
                                {
                                    outputRow[outputColumn.BufferIndex] = existingRow[inputColumn.ExistingDimensionBufferIndex];
                                }
                            }
                        }
                        catch (System.Exception ex)
                        {
                            // When a debugger is attached the thread pauses here before the error
                            // is reported; without one this check has no effect.
                            if (Debugger.IsAttached == true)
                            {
                                Debugger.Break();
                            }
                            // Each stage builds its own message naming the method, the stage and
                            // the key, posts it, records the original exception and rethrows it
                            // wrapped. The outer catch at the bottom then catches this wrapper as
                            // well, so one failure is posted and recorded twice.
                            string err = "Internal error (" + ex.Message + ") ProcessCache_SendUpdatedExistingToSCD2New staging the row, index " + outputRowColumnIndex + ", key: " + key.ToString() + ".";
                            SSISUtility.Messaging.PostError(base.ComponentMetaData, err);
                            _threadExceptions.Add(ex);
                            throw new System.Exception(err, ex);
                        }
                        #endregion

                        #region Next SK

                        try
                        {
                            // A new key is assigned only when a key factory exists, an input
                            // column is typed SurrogateKey, and that column is in this output's
                            // buffer. In every other case the key copied from the existing row
                            // stays in the staged row.
                            if (_skFactory != null)
                            {
                                DimensionMergeSCDConfiguration.InputColumnDefinition sk = _config.InputColumnDefinitions.GetItem(DimensionMergeSCDConfiguration.SCDColumnType.SurrogateKey);
                                if (sk != null)
                                {
                                    DimensionMergeSCDConfiguration.OutputColumnDefinition outputColumn = _config.OutputColumnDefinitionList_SCD2New.GetItemByExistingDimensionLineageID(sk.ExistingDimensionLineageID);
                                    if (outputColumn != null && outputColumn.IsInBuffer == true)
                                    {
                                        // GetNextKey is called here, before the dates, reason,
                                        // audit and output steps, so it runs even for a row that
                                        // later fails.
                                        outputRow[outputColumn.BufferIndex] = _skFactory.GetNextKey();
                                    }
                                }
                            }
                        }
                        catch (System.Exception ex)
                        {
                            if (Debugger.IsAttached == true)
                            {
                                Debugger.Break();
                            }
                            string err = "Internal error (" + ex.Message + ") ProcessCache_SendUpdatedExistingToSCD2New assigning SK, key: " + key.ToString() + ".";
                            SSISUtility.Messaging.PostError(base.ComponentMetaData, err);
                            _threadExceptions.Add(ex);
                            throw new System.Exception(err, ex);
                        }
                        #endregion

                        #region SCD2 dates

                        try
                        {
                            // The three SCD2 columns are looked up by type; each may be absent and
                            // is handled only when found.
                            DimensionMergeSCDConfiguration.InputColumnDefinition scd2start = _config.InputColumnDefinitions.GetItem(DimensionMergeSCDConfiguration.SCDColumnType.SCD2EffectiveDate);
                            DimensionMergeSCDConfiguration.InputColumnDefinition scd2end = _config.InputColumnDefinitions.GetItem(DimensionMergeSCDConfiguration.SCDColumnType.SCD2ExpiryDate);
                            DimensionMergeSCDConfiguration.InputColumnDefinition scd2current = _config.InputColumnDefinitions.GetItem(DimensionMergeSCDConfiguration.SCDColumnType.SCD2CurrentRecord);

                            // The expiry date is written only inside this branch. A configuration
                            // with an expiry column but no effective-date column therefore keeps
                            // the expiry copied from the existing row.
                            if (scd2start != null)
                            {
                                DateTime scd2startValue = _config.SCD2DateHandling.GetEffective();
                                // The expiry is nullable. If it comes back null, its slot becomes
                                // null and the output loop skips it, so that buffer column is left
                                // unset rather than holding the existing row's expiry.
                                DateTime? scd2endValue = _config.SCD2DateHandling.GetExpiry(true);

                                DimensionMergeSCDConfiguration.OutputColumnDefinition outputColumnScd2Start = _config.OutputColumnDefinitionList_SCD2New.GetItemByExistingDimensionLineageID(scd2start.ExistingDimensionLineageID);
                                DimensionMergeSCDConfiguration.OutputColumnDefinition outputColumnScd2End = _config.OutputColumnDefinitionList_SCD2New.GetItemByExistingDimensionLineageID(scd2end.ExistingDimensionLineageID);

                                if (outputColumnScd2Start != null && outputColumnScd2Start.IsInBuffer == true)
                                {
                                    outputRow[outputColumnScd2Start.BufferIndex] = scd2startValue;
                                }
                                if (outputColumnScd2End != null && outputColumnScd2End.IsInBuffer == true)
                                {
                                    outputRow[outputColumnScd2End.BufferIndex] = scd2endValue;
                                }
                            }
                            if (scd2current != null)
                            {
                                DimensionMergeSCDConfiguration.OutputColumnDefinition outputColumnScd2Current = _config.OutputColumnDefinitionList_SCD2New.GetItemByExistingDimensionLineageID(scd2current.ExistingDimensionLineageID);
                                if (outputColumnScd2Current != null && outputColumnScd2Current.IsInBuffer == true)
                                {
                                    // The flag's form follows the input column's data type.
                                    // Boolean types get true, string types get the configured true
                                    // string, and integral types get the configured true integer.
                                    // Any other type matches no branch, so the value copied from
                                    // the existing row stays.
                                    if (SSISUtility.DataTypeList.BooleanValued.Contains(scd2current.DataType))
                                    {
                                        outputRow[outputColumnScd2Current.BufferIndex] = true;
                                    }
                                    else if (SSISUtility.DataTypeList.StringValued.Contains(scd2current.DataType))
                                    {
                                        outputRow[outputColumnScd2Current.BufferIndex] = _config.SCD2CurrentMemberTrueValueForStrings;
                                    }
                                    else if (SSISUtility.DataTypeList.IntegralValued.Contains(scd2current.DataType))
                                    {
                                        outputRow[outputColumnScd2Current.BufferIndex] = _config.SCD2CurrentMemberTrueValueForIntegers;
                                    }
                                }
                            }
                        }
                        catch (System.Exception ex)
                        {
                            if (Debugger.IsAttached == true)
                            {
                                Debugger.Break();
                            }
                            string err = "Internal error (" + ex.Message + ") ProcessCache_SendUpdatedExistingToSCD2New filling SCD2 dates, key: " + key.ToString() + ".";
                            SSISUtility.Messaging.PostError(base.ComponentMetaData, err);
                            _threadExceptions.Add(ex);
                            throw new System.Exception(err, ex);
                        }
                        #endregion

                        #region Row change reason

                        try
                        {
                            // A reason is written only when it is non-empty and this output has a
                            // row change reason column, which a non-negative buffer index signals.
                            if (rowChangeReason != null && rowChangeReason.Length > 0 && _rowChangeReasonOutputScd2NewBufferIndex >= 0)
                            {
                                // Pads and then cuts to the defined length, then trims. With a
                                // length of 10, "Changed" comes back as "Changed" once the padding
                                // is trimmed, while "Type 2 change" is cut to "Type 2 cha".
                                outputRow[_rowChangeReasonOutputScd2NewBufferIndex] = rowChangeReason.PadRight(_rowChangeReasonDefinedLength).Substring(0, _rowChangeReasonDefinedLength).Trim();
                            }
                        }
                        catch (System.Exception ex)
                        {
                            if (Debugger.IsAttached == true)
                            {
                                Debugger.Break();
                            }
                            string err = "Internal error (" + ex.Message + ") ProcessCache_SendUpdatedExistingToSCD2New setting Row Change Reason, key: " + key.ToString() + ".";
                            SSISUtility.Messaging.PostError(base.ComponentMetaData, err);
                            _threadExceptions.Add(ex);
                            throw new System.Exception(err, ex);
                        }
                        #endregion

                        #region Auditing

                        try
                        {
                            // For a new SCD2 version, the row-added and SCD2-change audit columns
                            // get the current audit value. The SCD1-update column keeps the value
                            // copied from the existing row, or gets the unspecified value if that
                            // copy was null.
                            UpdateAuditKeyColumns(ref outputRow, _config.OutputColumnDefinitionList_SCD2New, true, false, true);
                        }
                        catch (System.Exception ex)
                        {
                            if (Debugger.IsAttached == true)
                            {
                                Debugger.Break();
                            }
                            string err = "Internal error (" + ex.Message + ") ProcessCache_SendUpdatedExistingToSCD2New setting Audit key, key: " + key.ToString() + ".";
                            SSISUtility.Messaging.PostError(base.ComponentMetaData, err);
                            _threadExceptions.Add(ex);
                            throw new System.Exception(err, ex);
                        }
                        #endregion

                        #region Output

                        try
                        {
                            #region Debug Output

                            // The debug text is built only when Output debug events are wanted, so
                            // the concatenation is skipped otherwise.
                            if (_config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.Output) == true)
                            {
                                _config.PostDebugInformation("Thread '" + Thread.CurrentThread.Name + "' (in ProcessKey): Sending '" + key + "' to SCD2 New", DimensionMergeSCDConfiguration.DebugMessageType.Output);
                            }

                            #endregion

                            _delayPipelineBackPressure.Start();
                            _delayPipelineBackPressure.Stop();

                            // AddRow appends a buffer row and makes it the current row, so the
                            // indexer writes below land in it.
                            _outputBufferScd2New.AddRow();

                            for (int i = 0; i < outputRow.Length; i++)
                            {
                                outputRowColumnIndex = i;
                                // Null slots are not written, so columns no step filled are left
                                // as AddRow created them.
                                if (outputRow[i] != null)
                                {
                                    _outputBufferScd2New[i] = outputRow[i];
                                }
                            }
                        }
                        catch (System.Exception ex)
                        {
                            if (Debugger.IsAttached == true)
                            {
                                Debugger.Break();
                            }
                            string err = "Internal error (" + ex.Message + ") ProcessCache_SendUpdatedExistingToSCD2New outputting row, index " + outputRowColumnIndex + ", key: " + key.ToString() + ".";
                            SSISUtility.Messaging.PostError(base.ComponentMetaData, err);
                            _threadExceptions.Add(ex);
                            throw new System.Exception(err, ex);
                        }
                        // Statistics count only rows that reached the buffer, unlike the counter
                        // at the end of the method.
                        _statistics.OutputNewSCD2RowsSentAdd(1);

                        #endregion
                    }
                }
                catch (System.Exception ex)
                {
                    // Catches failures from the lock and from every stage, including the wrappers
                    // thrown by the inner catches, and wraps them once more with a message naming
                    // only the key.
                    if (Debugger.IsAttached == true)
                    {
                        Debugger.Break();
                    }
                    string err = "Internal error (" + ex.Message + ") ProcessCache_SendUpdatedExistingToSCD2New key: " + key.ToString() + ".";
                    SSISUtility.Messaging.PostError(base.ComponentMetaData, err);
                    _threadExceptions.Add(ex);
                    throw new System.Exception(err, ex);
                }
            }
            // Runs whether or not the output is attached; only a thrown exception skips it. It
            // takes the same lock as the send so counts from different threads do not collide.
            lock (_lockScd2NewOutput)
            {
                _counterOutputScd2New++;
            }
        }

        /// <summary>
        /// Sends a row to the SCD1 Updated output using the same staged pattern, but without a new
        /// key, SCD2 dates or current flag. Mapped columns come straight from sourceRow, then the
        /// reason and audit columns are set.
        /// </summary>
        void ProcessCache_SendToSCD1Updated(KeyStruct key, object[] sourceRow, string rowChangeReason)
        {
            if (_config.Output_UpdatedSCD1 != null && _config.Output_UpdatedSCD1.IsAttached == true)
            {
                try
                {
                    lock (_lockScd1Output)
                    {
                        #region Map

                        // As in the SCD2 path, staging first means a mapping failure leaves no row
                        // in the SCD1 buffer.
                        object[] outputRow = new object[_outputBufferScd1Updated.ColumnCount];
                        int outputRowColumnIndex = -1;

                        try
                        {
                            foreach (
                                DimensionMergeSCDConfiguration.OutputColumnDefinition outputColumn
                                in _config.OutputColumnDefinitionList_SCD1Updated.GetItems(DimensionMergeSCDConfiguration.OutputColumnDefinition.OutputColumnDefinitionSourceType.FromInput)
                                )
                            {
                                outputRowColumnIndex = outputColumn.BufferIndex;
                                if (outputColumn.IsInBuffer == true)
                                {
                                    // The definition lookup happens only for columns in the
                                    // buffer. sourceRow is read at existing-dimension buffer
                                    // indices, so callers must pass a row in that layout.
                                    DimensionMergeSCDConfiguration.InputColumnDefinition inputColumn = _config.InputColumnDefinitions.GetItemByExistingDimension(outputColumn.MappedToExistingDimensionLineageID);
                                    outputRow[outputColumn.BufferIndex] = sourceRow[inputColumn.ExistingDimensionBufferIndex];
                                }
                            }
                        }
                        catch (System.Exception ex)
                        {
                            if (Debugger.IsAttached == true)
                            {
                                Debugger.Break();
                            }
                            string err = "Internal error (" + ex.Message + ") ProcessCache_SendToSCD1Updated staging the row, index " + outputRowColumnIndex + ", key: " + key.ToString() + ".";
                            SSISUtility.Messaging.PostError(base.ComponentMetaData, err);
                            _threadExceptions.Add(ex);
                            throw new System.Exception(err, ex);
                        }
                        #endregion

                        #region Row change reason

                        try
                        {
                            // Uses the SCD1 Updated output's own reason column index, but the
                            // defined length is shared with the SCD2 path, so the same pad and cut
                            // apply.
                            if (rowChangeReason != null && rowChangeReason.Length > 0 && _rowChangeReasonOutputScd1UpdatedBufferIndex >= 0)
                            {
                                outputRow[_rowChangeReasonOutputScd1UpdatedBufferIndex] = rowChangeReason.PadRight(_rowChangeReasonDefinedLength).Substring(0, _rowChangeReasonDefinedLength).Trim();
                            }
                        }
                        catch (System.Exception ex)
                        {
                            if (Debugger.IsAttached == true)
                            {
                                Debugger.Break();
                            }
                            string err = "Internal error (" + ex.Message + ") ProcessCache_SendToSCD1Updated setting Row Change Reason, key: " + key.ToString() + ".";
                            SSISUtility.Messaging.PostError(base.ComponentMetaData, err);
                            _threadExceptions.Add(ex);
                            throw new System.Exception(err, ex);
                        }
                        #endregion

                        #region Auditing

                        try
                        {
                            // Only the SCD1-update audit column gets the current audit value.
                            // Row-added and SCD2-change keep their values copied from sourceRow,
                            // falling back to the unspecified value when null, and last-changed is
                            // always refreshed.
                            UpdateAuditKeyColumns(ref outputRow, _config.OutputColumnDefinitionList_SCD1Updated, false, true, false);
                        }
                        catch (System.Exception ex)
                        {
                            if (Debugger.IsAttached == true)
                            {
                                Debugger.Break();
                            }
                            string err = "Internal error (" + ex.Message + ") ProcessCache_SendToSCD1Updated setting Audit key, key: " + key.ToString() + ".";
                            SSISUtility.Messaging.PostError(base.ComponentMetaData, err);
                            _threadExceptions.Add(ex);
                            throw new System.Exception(err, ex);
                        }
                        #endregion

                        #region Output

                        try
                        {
                            #region Debug Output

                            if (_config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.Output) == true)
                            {
                                _config.PostDebugInformation("Thread '" + Thread.CurrentThread.Name + "' (in ProcessKey): Sending '" + key + "' to SCD1Updated", DimensionMergeSCDConfiguration.DebugMessageType.Output);
                            }

                            #endregion

                            _delayPipelineBackPressure.Start();
                            _delayPipelineBackPressure.Stop();

                            _outputBufferScd1Updated.AddRow();

                            for (int i = 0; i < outputRow.Length; i++)
                            {
                                outputRowColumnIndex = i;
                                if (outputRow[i] != null)
                                {
                                    _outputBufferScd1Updated[i] = outputRow[i];
                                }
                            }
                        }
                        catch (System.Exception ex)
                        {
                            if (Debugger.IsAttached == true)
                            {
                                Debugger.Break();
                            }
                            string err = "Internal error (" + ex.Message + ") ProcessCache_SendToSCD1Updated outputting the row, index " + outputRowColumnIndex + ", key: " + key.ToString() + ".";
                            SSISUtility.Messaging.PostError(base.ComponentMetaData, err);
                            _threadExceptions.Add(ex);
                            throw new System.Exception(err, ex);
                        }
                        // Raised only after the row is in the buffer.
                        _statistics.OutputUpdatedSCD1RowsSentAdd(1);

                        #endregion
                    }
                }
                catch (System.Exception ex)
                {
                    if (Debugger.IsAttached == true)
                    {
                        Debugger.Break();
                    }
                    string err = "Internal error (" + ex.Message + ") ProcessCache_SendToSCD1Updated key: " + key.ToString() + ".";
                    SSISUtility.Messaging.PostError(base.ComponentMetaData, err);
                    _threadExceptions.Add(ex);
                    throw new System.Exception(err, ex);
                }
            }
            lock (_lockScd1Output)
            {
                // Counted under the SCD1 lock even when the output is unattached, unlike the
                // statistics call above.
                _counterOutputScd1Update++;
            }
        }

        /// <summary>
        /// Routes an existing dimension row to the Invalid Input output, together with its input
        /// name and error text. Columns whose input definition is marked NotUsed stay empty. No
        /// statistics call is made on this path; only the invalid counter rises.
        /// </summary>
        void ProcessCache_SendExistingToInvalidInput(KeyStruct key, object[] buffer, string errorDesc)
        {
            if (_config.Output_InvalidInput != null && _config.Output_InvalidInput.IsAttached == true)
            {
                try
                {
                    lock (_lockInvalidOutput)
                    {
                        #region Map

                        object[] outputRow = new object[_outputBufferInvalidInput.ColumnCount];
                        int outputRowColumnIndex = -1;

                        try
                        {
                            foreach (
                                DimensionMergeSCDConfiguration.OutputColumnDefinition outputColumn
                                in _config.OutputColumnDefinitionList_InvalidInput.GetItems(DimensionMergeSCDConfiguration.OutputColumnDefinition.OutputColumnDefinitionSourceType.FromInput)
                                )
                            {
                                outputRowColumnIndex = outputColumn.BufferIndex;
                                if (outputColumn.IsInBuffer == true)
                                {
                                    DimensionMergeSCDConfiguration.InputColumnDefinition inputColumn = _config.InputColumnDefinitions.GetItemByExistingDimension(outputColumn.MappedToExistingDimensionLineageID);
                                    // Skipping NotUsed columns means the invalid row carries only
                                    // the columns the merge is configured to use.
                                    if (inputColumn.SCDColumnType != DimensionMergeSCDConfiguration.SCDColumnType.NotUsed)
                                    {
                                        outputRow[outputColumn.BufferIndex] = buffer[inputColumn.ExistingDimensionBufferIndex];
                                    }
                                }
                            }
                        }
                        catch (System.Exception ex)
                        {
                            if (Debugger.IsAttached == true)
                            {
                                Debugger.Break();
                            }
                            string err = "Internal error (" + ex.Message + ") ProcessCache_SendExistingToInvalidInput staging the row, column " + outputRowColumnIndex + ", key: " + key.ToString() + ".";
                            SSISUtility.Messaging.PostError(base.ComponentMetaData, err);
                            _threadExceptions.Add(ex);
                            throw new System.Exception(err, ex);
                        }
                        #endregion

                        #region Error Description

                        try
                        {
                            // The source input is written as the enum name of Existing_Dimension.
                            ProcessCache_SendInputToInvalidInputHelper(outputRow, SSISUtility.EnumEx.GetName(DimensionMergeSCDConfiguration.Input_Type.Existing_Dimension), errorDesc);
                        }
                        catch (System.Exception ex)
                        {
                            if (Debugger.IsAttached == true)
                            {
                                Debugger.Break();
                            }
                            string err = "Internal error (" + ex.Message + ") ProcessCache_SendExistingToInvalidInput adding error description_pt1, key: " + key.ToString() + ".";
                            SSISUtility.Messaging.PostError(base.ComponentMetaData, err);
                            _threadExceptions.Add(ex);
                            throw new System.Exception(err, ex);
                        }
                        #endregion

                        #region Output

                        try
                        {
                            #region Debug Output

                            if (_config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.Output) == true)
                            {
                                _config.PostDebugInformation("Thread '" + Thread.CurrentThread.Name + "' (in ProcessKey): Sending '" + key + "' to Invalid Input", DimensionMergeSCDConfiguration.DebugMessageType.Output);
                            }

                            #endregion

                            _delayPipelineBackPressure.Start();
                            _delayPipelineBackPressure.Stop();

                            _outputBufferInvalidInput.AddRow();

                            for (int i = 0; i < outputRow.Length; i++)
                            {
                                outputRowColumnIndex = i;
                                if (outputRow[i] != null)
                                {
                                    // Unlike the SCD outputs, each value passes through
                                    // GetBufferValue before it is assigned to the buffer column.
                                    _outputBufferInvalidInput[i] = GetBufferValue(outputRow[i]);
                                }
                            }
                        }
                        catch (System.Exception ex)
                        {
                            if (Debugger.IsAttached == true)
                            {
                                Debugger.Break();
                            }
                            string err = "Internal error (" + ex.Message + ") ProcessCache_SendExistingToInvalidInput outputting the row, column " + outputRowColumnIndex + ", key: " + key.ToString() + ".";
                            SSISUtility.Messaging.PostError(base.ComponentMetaData, err);
                            _threadExceptions.Add(ex);
                            throw new System.Exception(err, ex);
                        }
                        #endregion
                    }
                }
                catch (System.Exception ex)
                {
                    if (Debugger.IsAttached == true)
                    {
                        Debugger.Break();
                    }
                    string err = "Internal error (" + ex.Message + ") ProcessCache_SendExistingToInvalidInput key: " + key.ToString() + ".";
                    SSISUtility.Messaging.PostError(base.ComponentMetaData, err);
                    _threadExceptions.Add(ex);
                    throw new System.Exception(err, ex);
                }
            }
            // This counter is shared with the other-input path, so it totals invalid rows from
            // every input.
            lock (_lockInvalidOutput)
            {
                _counterOutputInvalid++;
            }
        }

        /// <summary>
        /// Works like the existing-dimension invalid path, but for the input named by inputType.
        /// Each column's presence and buffer index are taken for that input, so buffer must be in
        /// that input's layout.
        /// </summary>
        void ProcessCache_SendOtherInputToInvalidInput(KeyStruct key, DimensionMergeSCDConfiguration.Input_Type inputType, object[] buffer, string errorDesc)
        {
            if (_config.Output_InvalidInput != null && _config.Output_InvalidInput.IsAttached == true)
            {
                try
                {
                    lock (_lockInvalidOutput)
                    {
                        #region Map

                        int outputRowColumnIndex = -1;
                        object[] outputRow = new object[_outputBufferInvalidInput.ColumnCount];
                        try
                        {
                            foreach (
                                DimensionMergeSCDConfiguration.OutputColumnDefinition outputColumn
                                in _config.OutputColumnDefinitionList_InvalidInput.GetItems(DimensionMergeSCDConfiguration.OutputColumnDefinition.OutputColumnDefinitionSourceType.FromInput)
                                )
                            {
                                if (outputColumn.IsInBuffer == true)
                                {
                                    // Here the index is recorded only for columns in the buffer,
                                    // so an error before the first such column reports -1.
                                    outputRowColumnIndex = outputColumn.BufferIndex;
                                    DimensionMergeSCDConfiguration.InputColumnDefinition inputColumn = _config.InputColumnDefinitions.GetItemByExistingDimension(outputColumn.MappedToExistingDimensionLineageID);
                                    // A column is filled only if its definition has a slot in this
                                    // input's buffer and its SCD type is in the Used group.
                                    // Columns with no slot in this input stay null and are not
                                    // written.
                                    if (inputColumn.IsInBuffer(inputType) == true)
                                    {
                                        if (inputColumn.SCDColumnType.IsMemberOf(DimensionMergeSCDConfiguration.SCDColumnTypeGroup.Used) == true)
                                        {
                                            outputRow[outputColumn.BufferIndex] = buffer[inputColumn.GetBufferIndex(inputType)];
                                        }
                                    }
                                }
                            }
                        }
                        catch (System.Exception ex)
                        {
                            if (Debugger.IsAttached == true)
                            {
                                Debugger.Break();
                            }
                            string err = "Internal error (" + ex.Message + ") ProcessCache_SendOtherInputToInvalidInput staging the row, column " + outputRowColumnIndex + ", key: " + key.ToString() + ".";
                            SSISUtility.Messaging.PostError(base.ComponentMetaData, err);
                            _threadExceptions.Add(ex);
                            throw new System.Exception(err, ex);
                        }
                        #endregion

                        #region Error Description

                        try
                        {
                            // Writing the enum name of inputType records which input the invalid
                            // row came from.
                            ProcessCache_SendInputToInvalidInputHelper(outputRow, SSISUtility.EnumEx.GetName(inputType), errorDesc);
                        }
                        catch (System.Exception ex)
                        {
                            if (Debugger.IsAttached == true)
                            {
                                Debugger.Break();
                            }
                            string err = "Internal error (" + ex.Message + ") ProcessCache_SendOtherInputToInvalidInput setting error description_pt1, key: " + key.ToString() + ".";
                            SSISUtility.Messaging.PostError(base.ComponentMetaData, err);
                            _threadExceptions.Add(ex);
                            throw new System.Exception(err, ex);
                        }
                        #endregion

                        #region Output

                        try
                        {
                            #region Debug Output

                            if (_config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.Output) == true)
                            {
                                _config.PostDebugInformation("Thread '" + Thread.CurrentThread.Name + "' (in ProcessKey): Sending '" + key + "' to Invalid Input", DimensionMergeSCDConfiguration.DebugMessageType.Output);
                            }

                            #endregion

                            _delayPipelineBackPressure.Start();
                            _delayPipelineBackPressure.Stop();

                            _outputBufferInvalidInput.AddRow();

                            for (int i = 0; i < outputRow.Length; i++)
                            {
                                outputRowColumnIndex = i;
                                if (outputRow[i] != null)
                                {
                                    _outputBufferInvalidInput[i] = GetBufferValue(outputRow[i]);
                                }
                            }
                        }
                        catch (System.Exception ex)
                        {
                            if (Debugger.IsAttached == true)
                            {
                                Debugger.Break();
                            }
                            string err = "Internal error (" + ex.Message + ") ProcessCache_SendOtherInputToInvalidInput outputting the row, column " + outputRowColumnIndex + ", key: " + key.ToString() + ".";
                            SSISUtility.Messaging.PostError(base.ComponentMetaData, err);
                            _threadExceptions.Add(ex);
                            throw new System.Exception(err, ex);
                        }
                        #endregion
                    }
                }
                catch (System.Exception ex)
                {
                    if (Debugger.IsAttached == true)
                    {
                        Debugger.Break();
                    }
                    string err = "Internal error (" + ex.Message + ") ProcessCache_SendOtherInputToInvalidInput key: " + key.ToString() + ".";
                    SSISUtility.Messaging.PostError(base.ComponentMetaData, err);
                    _threadExceptions.Add(ex);
                    throw new System.Exception(err, ex);
                }
            }
            lock (_lockInvalidOutput)
            {
                _counterOutputInvalid++;
            }
        }

        /// <summary>
        /// Writes the input name and error description into the Invalid Input output's two special
        /// columns, when they exist. Each column is found by its configured name, and its lineage
        /// ID is turned into a buffer index on every call. A missing column is skipped without
        /// error.
        /// </summary>
        void ProcessCache_SendInputToInvalidInputHelper(object[] newInvalidRow, string inputName, string errorDesc)
        {
            DimensionMergeSCDConfiguration.OutputSpecialColumn outputColumnInvalidInput = DimensionMergeSCDConfiguration.OutputSpecialColumn.InvalidInput();
            IDTSOutputColumn100 outputColumn = SSISUtility.FindColumnByName(_config.Output_InvalidInput, outputColumnInvalidInput.Name);
            if (outputColumn != null)
            {
                int bufferIndex = 0;
                try
                {
                    bufferIndex = base.BufferManager.FindColumnByLineageID(_config.Output_InvalidInput.Buffer, outputColumn.LineageID);
                }
                catch
                {
                    if (Debugger.IsAttached == true)
                    {
                        Debugger.Break();
                    }
                    // Rethrows the original exception; the caller's catch wraps it with the key
                    // and stage.
                    throw;
                }
                // Fits the name to the column length. With a length of 20, a longer name keeps its
                // first 20 characters, and a shorter one is written as is once the padding is
                // trimmed.
                newInvalidRow[bufferIndex] = inputName.PadRight(outputColumnInvalidInput.Length).Substring(0, outputColumnInvalidInput.Length).Trim();
            }

            DimensionMergeSCDConfiguration.OutputSpecialColumn outputColumnInvalidInputErrorDesc = DimensionMergeSCDConfiguration.OutputSpecialColumn.InvalidInputErrorDesc();
            IDTSOutputColumn100 outputColumnErrDesc = SSISUtility.FindColumnByName(_config.Output_InvalidInput, outputColumnInvalidInputErrorDesc.Name);
            if (outputColumnErrDesc != null)
            {
                int bufferIndex = 0;
                try
                {
                    bufferIndex = base.BufferManager.FindColumnByLineageID(_config.Output_InvalidInput.Buffer, outputColumnErrDesc.LineageID);
                }
                catch
                {
                    if (Debugger.IsAttached == true)
                    {
                        Debugger.Break();
                    }
                    throw;
                }
                // The error text is fitted the same way, to the length of the error description
                // column.
                newInvalidRow[bufferIndex] = errorDesc.PadRight(outputColumnInvalidInputErrorDesc.Length).Substring(0, outputColumnInvalidInputErrorDesc.Length).Trim();
            }
        }

        /// <summary>
        /// Fills the audit columns of a staged row for whichever output list is passed.
        /// Last-changed always gets AuditValue. Row-added, SCD1-update and SCD2-change get
        /// AuditValue when their flag is true; otherwise they keep a non-null staged value or get
        /// AuditValueUnspecified.
        /// </summary>
        void UpdateAuditKeyColumns(ref object[] outputRow, DimensionMergeSCDConfiguration.OutputColumnDefinitionList outputColumnDefinitionList, bool fillAddedKey, bool fillSCD1ChangedKey, bool fillSCD2ChangedKey)
        {
            try
            {
                // For the SCD1 call with flags false, true, false: a non-null copied row-added
                // value is kept, SCD1-update gets AuditValue, and a null SCD2-change slot becomes
                // AuditValueUnspecified.
                foreach (DimensionMergeSCDConfiguration.InputColumnDefinition inputColumn in _config.InputColumnDefinitions.GetItems(DimensionMergeSCDConfiguration.SCDColumnTypeGroup.Auditing))
                {
                    DimensionMergeSCDConfiguration.OutputColumnDefinition outputColumn = outputColumnDefinitionList.GetItemByExistingDimensionLineageID(inputColumn.ExistingDimensionLineageID);
                    // Audit columns not mapped to this output, or not in its buffer, are skipped.
                    if (outputColumn != null && outputColumn.IsInBuffer == true)
                    {
                        if (inputColumn.SCDColumnType == DimensionMergeSCDConfiguration.SCDColumnType.AuditColumnLastChanged)
                        {
                            outputRow[outputColumn.BufferIndex] = inputColumn.AuditValue;
                        }
                        else if (inputColumn.SCDColumnType == DimensionMergeSCDConfiguration.SCDColumnType.AuditColumnRowAdded)
                        {
                            if (fillAddedKey == true)
                            {
                                outputRow[outputColumn.BufferIndex] = inputColumn.AuditValue;
                            }
                            else if (outputRow[outputColumn.BufferIndex] == null)
                            {
                                outputRow[outputColumn.BufferIndex] = inputColumn.AuditValueUnspecified;
                            }
                        }
                        else if (inputColumn.SCDColumnType == DimensionMergeSCDConfiguration.SCDColumnType.AuditColumnSCD1Update)
                        {
                            if (fillSCD1ChangedKey == true)
                            {
                                outputRow[outputColumn.BufferIndex] = inputColumn.AuditValue;
                            }
                            else if (outputRow[outputColumn.BufferIndex] == null)
                            {
                                outputRow[outputColumn.BufferIndex] = inputColumn.AuditValueUnspecified;
                            }
                        }
                        else if (inputColumn.SCDColumnType == DimensionMergeSCDConfiguration.SCDColumnType.AuditColumnSCD2Change)
                        {
                            if (fillSCD2ChangedKey == true)
                            {
                                outputRow[outputColumn.BufferIndex] = inputColumn.AuditValue;
                            }
                            else if (outputRow[outputColumn.BufferIndex] == null)
                            {
                                outputRow[outputColumn.BufferIndex] = inputColumn.AuditValueUnspecified;
                            }
                        }
                    }
                }
            }
            catch
            {
                if (Debugger.IsAttached == true)
                {
                    Debugger.Break();
                }
            }
        }
    }
}
