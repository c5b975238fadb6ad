/*
 * Builds one output row at a time for three outputs of a dimension-merge pipeline component. A row
 * from an incoming source goes to New, and a row from the existing dimension goes to Deleted or to
 * SCD2Expired. Each method checks that its output is attached, then works under that output's own
 * lock. It stages values in an object array sized to the output buffer, fills pass-through, SCD2,
 * indicator, row change reason and audit key slots, then adds one buffer row and copies every
 * non-null staged value into it. A per-output counter is bumped after the attached check, so it
 * counts calls even when the output is not attached.
 */
using System;
using System.Linq;
using System.Diagnostics;
using System.Data.SqlClient;
using System.Runtime.ConstrainedExecution;
using System.Threading;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using MSDataReaders = Microsoft.SqlServer.Dts.Pipeline;                         // Work around for same name in Microsoft.SqlServer.Pipeline.Wrapper and Microsoft.SqlServer.Dts.Pipeline.
using MSMessaging = SSISUtility.Messaging;
using DTSWrapper = Microsoft.SqlServer.Dts.Pipeline.Wrapper;                    // Work around for same name in Microsoft.SqlServer.Runtime.Wrapper and Microsoft.SqlServer.Dts.Pipeline.Wrapper.

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    public partial class DimensionMergeSCD : PipelineComponent
    {
        #region Caching
        /// <summary>
        /// Sends other input row to New output.
        /// </summary>
        /// <param name="key"></param>
        /// <param name="inputType"></param>
        /// <param name="otherInputRow"></param>
        /// <param name="rowChangeReason"></param>
        private void ProcessCache_SendOtherInputToNew(KeyStruct key, DimensionMergeSCDConfiguration.Input_Type inputType, object[] otherInputRow, string rowChangeReason)
        {
            // Pass through only if output attached.
            if (_config.Output_New != null && _config.Output_New.IsAttached)
            {
                // All work from staging to emitting happens inside one lock per output, so
                // concurrent callers never interleave column writes on the same New buffer row.
                try
                {
                    // One thread at a time.
                    lock (_lockNewOutput)
                    {
                        // Array of data to write to output
                        object[] outputRow = new object[_outputBufferNew.ColumnCount];
                        // Holds the buffer index in progress for error messages; it stays -1 if a
                        // failure happens before any column is reached.
                        int currBufferIndex = -1;

                        try
                        {
                            // Transfer values from input to output
                            foreach (DimensionMergeSCDConfiguration.OutputColumnDefinition outputColumn in _config.OutputColumnDefinitionList_New.GetItems(DimensionMergeSCDConfiguration.OutputColumnDefinition.OutputColumnDefinitionSourceType.FromInput))
                            {
                                // Recorded before any lookup, so a failure in the mapping below
                                // reports which output column was being staged.
                                currBufferIndex = outputColumn.BufferIndex;

                                if (outputColumn.IsInBuffer)
                                {
                                    // Output and input definitions are matched through the
                                    // existing dimension lineage ID. The value is read from the
                                    // other input's row at that input's own buffer index for
                                    // inputType. It is left null, and so never written, when the
                                    // column isn't mapped or buffered for that input.
                                    var inputColumn = _config.InputColumnDefinitions.GetItemByExistingDimension(outputColumn.MappedToExistingDimensionLineageID);

                                    // Pass values from input to output.
                                    if (inputColumn.GetIsMapped(inputType) && inputColumn.IsInBuffer(inputType))
                                    {
                                        // The staging array is indexed by output buffer index, so
                                        // it lines up column for column with the buffer the copy
                                        // loop writes later.
                                        outputRow[outputColumn.BufferIndex] = otherInputRow[inputColumn.GetBufferIndex(inputType)];
                                    }
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            if (Debugger.IsAttached) { Debugger.Break(); }
                            // Each stage's catch posts a message naming the stage, the index where
                            // relevant and the key, records the raw exception in
                            // _threadExceptions, then rethrows it wrapped in that message.
                            string errMessage = "Internal error (" + ex.Message + ") ProcessCache_SendOtherInputToNew staging row, index " + currBufferIndex + ", key: " + key + ".";
                            MSMessaging.PostError(ComponentMetaData, errMessage);
                            _threadExceptions.Add(ex);
                            throw new Exception(errMessage, ex);
                        }

                        // Write Inferred Member indicator.
                        try
                        {
                            // A row sent to New is marked as not inferred. When the dimension has
                            // an inferred member indicator column that is buffered in New, its
                            // false representation is chosen by data type.
                            var icol = _config.InputColumnDefinitions.GetItem(DimensionMergeSCDConfiguration.SCDColumnType.InferredMemberIndicator);
                            if (icol != null)
                            {
                                var ocol = _config.OutputColumnDefinitionList_New.GetItemByExistingDimensionLineageID(icol.ExistingDimensionLineageID);
                                if (ocol != null && ocol.IsInBuffer)
                                {
                                    // Types are checked in the order boolean, integral, string; a
                                    // type in none of these lists leaves the slot null, so the
                                    // column is not written at all.
                                    if (SSISUtility.DataTypeList.BooleanValued.Contains(icol.DataType))
                                    {
                                        // Boolean values
                                        outputRow[ocol.BufferIndex] = false;
                                    }
                                    else if (SSISUtility.DataTypeList.IntegralValued.Contains(icol.DataType))
                                    {
                                        // Integral values
                                        outputRow[ocol.BufferIndex] = _config.InferredMemberFalseValueForIntegers;
                                    }
                                    else if (SSISUtility.DataTypeList.StringValued.Contains(icol.DataType))
                                    {
                                        // String values
                                        outputRow[ocol.BufferIndex] = _config.InferredMemberFalseValueForStrings;
                                    }
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            if (Debugger.IsAttached) { Debugger.Break(); }
                            string errMessage = "Internal error (" + ex.Message + ") ProcessCache_SendOtherInputToNew setting inferred member(s), key: " + key + ".";
                            MSMessaging.PostError(ComponentMetaData, errMessage);
                            _threadExceptions.Add(ex);
                            throw new Exception(errMessage, ex);
                        }

                        // Write surrogate key, if we are supposed to.
                        try
                        {
                            // Surrogate keys are handled only when a key factory exists. If the
                            // input does not map the surrogate key column, a new key is drawn. If
                            // it does map it, the value was already copied above, and only a
                            // buffered null value needs action.
                            if (_skFactory != null)
                            {
                                // Setting Surrogate Key; we want one.
                                var icol = _config.InputColumnDefinitions.GetItem(DimensionMergeSCDConfiguration.SCDColumnType.SurrogateKey);
                                if (icol != null)
                                {
                                    if (!icol.GetIsMapped(inputType))
                                    {
                                        // The output column is found through the surrogate key's
                                        // lineage ID; if New has no buffered column for it, no key
                                        // is drawn from the factory.
                                        var ocol = _config.OutputColumnDefinitionList_New.GetItemByExistingDimensionLineageID(icol.ExistingDimensionLineageID);
                                        if (ocol != null && ocol.IsInBuffer)
                                        {
                                            // The factory is called inside the New lock, so calls
                                            // made from this method are serialized.
                                            outputRow[ocol.BufferIndex] = _skFactory.GetNextKey();
                                        }
                                    }
                                    else if (icol.IsInBuffer(inputType) && otherInputRow[icol.GetBufferIndex(inputType)] == null)
                                    {
                                        // Row didn't have a surrogate key, and we have been told to send such rows to Invalid input.
                                        if (Debugger.IsAttached) { Debugger.Break(); }
                                        // A mapped but null surrogate key diverts the row to the
                                        // invalid-input handler and returns from the whole method.
                                        // Nothing is added to New, the staged row is dropped, and
                                        // neither the New statistics nor _counterOutputNew are
                                        // incremented.
                                        ProcessCache_SendOtherInputToInvalidInput(key, inputType, otherInputRow, "Surrogate Key not supplied");
                                        return;
                                    }
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            if (Debugger.IsAttached) { Debugger.Break(); }
                            string errMessage = "Internal error (" + ex.Message + ") ProcessCache_SendOtherInputToNew assigning SK, key: " + key + ".";
                            MSMessaging.PostError(ComponentMetaData, errMessage);
                            _threadExceptions.Add(ex);
                            throw new Exception(errMessage, ex);
                        }

                        try
                        {
                            // Effective and expiry dates are written only when the dimension
                            // defines both columns, and each only if its own output column is
                            // buffered. The current record indicator is handled independently of
                            // the dates.
                            var effIcol = _config.InputColumnDefinitions.GetItem(DimensionMergeSCDConfiguration.SCDColumnType.SCD2EffectiveDate);
                            var expIcol = _config.InputColumnDefinitions.GetItem(DimensionMergeSCDConfiguration.SCDColumnType.SCD2ExpiryDate);
                            var curIcol = _config.InputColumnDefinitions.GetItem(DimensionMergeSCDConfiguration.SCDColumnType.SCD2CurrentRecord);
                            if (effIcol != null && expIcol != null)
                            {
                                DateTime      effDate = _config.SCD2DateHandling.GetEffective();
                                // GetExpiry receives true here and false in the Deleted and
                                // SCD2Expired paths, so new and expiring rows can get different
                                // expiry values. A null result boxes to null and is skipped by the
                                // copy loop.
                                DateTime? expDate = _config.SCD2DateHandling.GetExpiry(true);
                                var effOcol = _config.OutputColumnDefinitionList_New.GetItemByExistingDimensionLineageID(effIcol.ExistingDimensionLineageID);
                                var expOcol = _config.OutputColumnDefinitionList_New.GetItemByExistingDimensionLineageID(expIcol.ExistingDimensionLineageID);

                                // Assign effective date
                                if (effOcol != null && effOcol.IsInBuffer)
                                {
                                    // The effective date comes from GetEffective, called once per
                                    // row sent to New.
                                    outputRow[effOcol.BufferIndex] = effDate;                                    
                                }
                                
                                // Assign expiry date
                                if (expOcol != null && expOcol.IsInBuffer)
                                {
                                    outputRow[expOcol.BufferIndex] = expDate;
                                }
                            }

                            // Write SCD2 Current Record indicator
                            if (curIcol != null)
                            {
                                var curOcol = _config.OutputColumnDefinitionList_New.GetItemByExistingDimensionLineageID(curIcol.ExistingDimensionLineageID);
                                if (curOcol != null && curOcol.IsInBuffer)
                                {
                                    // A new row is the current version, so the true representation
                                    // is used. The type order here is boolean, string, integral,
                                    // and any other type leaves the slot null.
                                    if (SSISUtility.DataTypeList.BooleanValued.Contains(curIcol.DataType))
                                    {
                                        // Boolean values
                                        outputRow[curOcol.BufferIndex] = true;
                                    }
                                    else if (SSISUtility.DataTypeList.StringValued.Contains(curIcol.DataType))
                                    {
                                        // String values
                                        outputRow[curOcol.BufferIndex] = _config.SCD2CurrentMemberTrueValueForStrings;
                                    }
                                    else if (SSISUtility.DataTypeList.IntegralValued.Contains(curIcol.DataType))
                                    {
                                        // Integeral values
                                        outputRow[curOcol.BufferIndex] = _config.SCD2CurrentMemberTrueValueForIntegers;
                                    }
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            if (Debugger.IsAttached) { Debugger.Break(); }
                            string errMessage = "Internal error (" + ex.Message + ") ProcessCache_SendOtherInputToNew setting SCD2 dates, key: " + key + ".";
                            MSMessaging.PostError(ComponentMetaData, errMessage);
                            _threadExceptions.Add(ex);
                            throw new Exception(errMessage, ex);
                        }

                        try
                        {
                            // Write Row Change Reason attribute
                            if (rowChangeReason != null && rowChangeReason.Length > 0 && _rowChangeReasonOutputNewBufferIndex >= 0)
                            {
                                // Fits the reason into the defined column length: pad to the
                                // length, cut to exactly that length, then trim. With a length of
                                // 10, "Surrogate Key not supplied" becomes "Surrogate", while
                                // "New" is padded to ten characters and trimmed back to "New". A
                                // null or empty reason, or an index of -1, leaves the column
                                // unwritten.
                                outputRow[_rowChangeReasonOutputNewBufferIndex] = rowChangeReason.PadRight(_rowChangeReasonDefinedLength).Substring(0, _rowChangeReasonDefinedLength).Trim();
                            }
                        }
                        catch (Exception ex)
                        {
                            if (Debugger.IsAttached) { Debugger.Break(); }
                            string errMessage = "Internal error (" + ex.Message + ") ProcessCache_SendOtherInputToNew setting Row Change Reason, key: " + key + ".";
                            MSMessaging.PostError(ComponentMetaData, errMessage);
                            _threadExceptions.Add(ex);
                            throw new Exception(errMessage, ex);
                        }

                        // The three flags differ per output: New passes true, false, false;
                        // Deleted passes false, false, true; SCD2Expired passes false, isSCD1,
                        // true. The array is passed by ref, so the helper may write into or
                        // replace the staged row.
                        try
                        {
                            // Write Audit Key columns.
                            UpdateAuditKeyColumns(ref outputRow, _config.OutputColumnDefinitionList_New, true, false, false);
                        }
                        catch (Exception ex)
                        {
                            if (Debugger.IsAttached) { Debugger.Break(); }
                            string errMessage = "Internal error (" + ex.Message + ") ProcessCache_SendOtherInputToNew setting Audit key, key: " + key + ".";
                            MSMessaging.PostError(ComponentMetaData, errMessage);
                            _threadExceptions.Add(ex);
                            throw new Exception(errMessage, ex);
                        }

                        try
                        {
                            // Output row.
                            if (_config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.Output))
                            {
                                // An unnamed thread has a null Name, which concatenates as an
                                // empty string between the quotes.
                                _config.PostDebugInformation("Thread '" + Thread.CurrentThread.Name + "' (in ProcessKey): Sending '" + key + "' to New", DimensionMergeSCDConfiguration.DebugMessageType.Output);
                            }
                            // Only the AddRow call is bracketed by _delayPipelineBackPressure, so
                            // whatever it accumulates covers adding the row and not staging or
                            // copying.
                            _delayPipelineBackPressure.Start();
                            _outputBufferNew.AddRow();
                            _delayPipelineBackPressure.Stop();

                            for (int index = 0; index < outputRow.Length; index++)
                            {
                                currBufferIndex = index;
                                // Null staged values are skipped, so those columns keep whatever
                                // the newly added row starts with. This is how unmapped,
                                // unbuffered or null-valued slots end up unset.
                                if (outputRow[index] != null)
                                {
                                    try
                                    {
                                        _outputBufferNew[index] = outputRow[index];
                                    }
                                    catch (Exception ex)
                                    {
                                        if (Debugger.IsAttached) { Debugger.Break(); }
                                        // Reports the failing column by its existing dimension
                                        // name. The name is found by mapping the buffer index back
                                        // to a New output definition and then to its input
                                        // definition.
                                        throw new Exception("Unable to assign data to New output, column " + _config.InputColumnDefinitions.GetItemByExistingDimension(_config.OutputColumnDefinitionList_New.GetItemByBufferIndex(index).MappedToExistingDimensionLineageID).ExistingDimensionColumnName, ex);
                                    }
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            if (Debugger.IsAttached) { Debugger.Break(); }
                            string errMessage = "Internal error (" + ex.Message + ") ProcessCache_SendOtherInputToNew outputting the row, index " + currBufferIndex + ", key: " + key + ".";
                            MSMessaging.PostError(ComponentMetaData, errMessage);
                            _threadExceptions.Add(ex);
                            throw new Exception(errMessage, ex);
                        }

                        // Diagnostics
                        _statistics.OutputNewRowsSentAdd(1);
                    }
                }
                catch (Exception ex)
                {
                    // Catches every stage's rethrown exception as well, so a stage failure is
                    // posted and added to _threadExceptions a second time, with the stage message
                    // nested inside this one.
                    if (Debugger.IsAttached) { Debugger.Break(); }
                    string errMessage = "Internal error (" + ex.Message + ") ProcessCache_SendOtherInputToNew, key: " + key + ".";
                    MSMessaging.PostError(ComponentMetaData, errMessage);
                    _threadExceptions.Add(ex);
                    throw new Exception(errMessage, ex);
                }
            }

            // Counters
            lock (_lockNewOutput) { _counterOutputNew++; }
        }

        /// <summary>
        /// Sends existing row to Deleted.
        /// </summary>
        /// <param name="key"></param>
        /// <param name="existingRow"></param>
        private void ProcessCache_SendExistingToDeleted(KeyStruct key, object[] existingRow)
        {
            // Pass through only if output attached.
            if (_config.Output_Deleted != null && _config.Output_Deleted.IsAttached)
            {
                // Deleted rows come entirely from the existing dimension row. Only pass-through
                // values, expiry date, current indicator and audit keys are written; no surrogate
                // key, effective date or row change reason is set here.
                try
                {
                    // One thread at a time.
                    lock (_lockDeletedOutput)
                    {
                        // Array of data to write to outputs
                        object[] outputRow = new object[_outputBufferDeleted.ColumnCount];
                        // Same role as in the New path: -1 until the first output column is
                        // staged.
                        int currBufferIndex = -1;

                        try
                        {
                            // Transfer values from input to outputs
                            foreach (DimensionMergeSCDConfiguration.OutputColumnDefinition outputColumn in _config.OutputColumnDefinitionList_Deleted.GetItems(DimensionMergeSCDConfiguration.OutputColumnDefinition.OutputColumnDefinitionSourceType.FromInput))
                            {
                                currBufferIndex = outputColumn.BufferIndex;

                                // Looked up before the buffer check. The value is read from the
                                // existing row at the input definition's
                                // ExistingDimensionBufferIndex, not at the output's own index.
                                DimensionMergeSCDConfiguration.InputColumnDefinition inputColumn = _config.InputColumnDefinitions.GetItemByExistingDimension(outputColumn.MappedToExistingDimensionLineageID);

                                // Pass values from input to output.
                                if (outputColumn.IsInBuffer)
                                {
                                    // Note that existing dimension attributes are always added to the output buffers.  and the mapping is done via BufferIndex.
                                    outputRow[outputColumn.BufferIndex] = existingRow[inputColumn.ExistingDimensionBufferIndex];
                                }
                            }

                        }
                        catch (Exception ex)
                        {
                            if (Debugger.IsAttached) { Debugger.Break(); }
                            string errMessage = "Internal error (" + ex.Message + ") ProcessCache_SendExistingToDeleted staging the row, index " + currBufferIndex + ", key: " + key + ".";
                            MSMessaging.PostError(ComponentMetaData, errMessage);
                            _threadExceptions.Add(ex);
                            throw new Exception(errMessage, ex);
                        }

                        try
                        {
                            // Write SCD2 attributes.
                            DimensionMergeSCDConfiguration.InputColumnDefinition inputColumn = null;
                            DimensionMergeSCDConfiguration.OutputColumnDefinition outputColumn = null;
                            DimensionMergeSCDConfiguration.InputColumnDefinition inputColumn2 = null;

                            // Fetched once before the column checks; a null expiry is skipped by
                            // the copy loop, leaving the column unwritten.
                            DateTime? expDate = _config.SCD2DateHandling.GetExpiry(false);

                            // SCD2: Expiry Date
                            inputColumn = _config.InputColumnDefinitions.GetItem(DimensionMergeSCDConfiguration.SCDColumnType.SCD2ExpiryDate);
                            // The expiry column is found in the Deleted output by the
                            // SCD2ExpiryDate definition's lineage ID; a missing or unbuffered
                            // column is skipped without error.
                            if (inputColumn != null)
                            {
                                outputColumn = _config.OutputColumnDefinitionList_Deleted.GetItemByExistingDimensionLineageID(inputColumn.ExistingDimensionLineageID);
                                if (outputColumn != null && outputColumn.IsInBuffer)
                                {
                                    outputRow[outputColumn.BufferIndex] = expDate;
                                }
                            }
                            
                            // SCD2: Current Record indicator
                            inputColumn2 = _config.InputColumnDefinitions.GetItem(DimensionMergeSCDConfiguration.SCDColumnType.SCD2CurrentRecord);
                            if (inputColumn2 != null)
                            {
                                var ocol = _config.OutputColumnDefinitionList_Deleted.GetItemByExistingDimensionLineageID(inputColumn2.ExistingDimensionLineageID);
                                if (ocol != null && ocol.IsInBuffer)
                                {
                                    // The deleted member is no longer current, so its false
                                    // representation is chosen by type, in boolean, string,
                                    // integral order; any other type leaves the slot null.
                                    if (SSISUtility.DataTypeList.BooleanValued.Contains(inputColumn2.DataType))
                                    {
                                        // Boolean values
                                        outputRow[ocol.BufferIndex] = false;
                                    }
                                    else if (SSISUtility.DataTypeList.StringValued.Contains(inputColumn2.DataType))
                                    {
                                        // String values
                                        outputRow[ocol.BufferIndex] = _config.SCD2CurrentMemberFalseValueForStrings;
                                    }
                                    else if (SSISUtility.DataTypeList.IntegralValued.Contains(inputColumn2.DataType))
                                    {
                                        // Integral values
                                        outputRow[ocol.BufferIndex] = _config.SCD2CurrentMemberFalseValueForIntegers;
                                    }
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            if (Debugger.IsAttached) { Debugger.Break(); }
                            string errMessage = "Internal error (" + ex.Message + ") ProcessCache_SendExistingToDeleted setting SCD2 dates, key: " + key + ".";
                            MSMessaging.PostError(ComponentMetaData, errMessage);
                            _threadExceptions.Add(ex);
                            throw new Exception(errMessage, ex);
                        }

                        // The first flag is false and the last true, as in the SCD2Expired path,
                        // except that the middle flag is fixed to false here.
                        try
                        {
                            // Write Audit Key columns.
                            UpdateAuditKeyColumns(ref outputRow, _config.OutputColumnDefinitionList_Deleted, false, false, true);
                        }
                        catch (Exception ex)
                        {
                            if (Debugger.IsAttached) { Debugger.Break(); }
                            string errMessage = "Internal error (" + ex.Message + ") ProcessCache_SendExistingToDeleted setting Audit key, key: " + key + ".";
                            MSMessaging.PostError(ComponentMetaData, errMessage);
                            _threadExceptions.Add(ex);
                            throw new Exception(errMessage, ex);
                        }

                        try
                        {
                            // Output row.
                            if (_config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.Output))
                            {
                                _config.PostDebugInformation("Thread '" + Thread.CurrentThread.Name + "' (in ProcessKey): Sending '" + key + "' to Deleted", DimensionMergeSCDConfiguration.DebugMessageType.Output);
                            }
                            // Same pattern as New: AddRow is timed alone, then each non-null
                            // staged value is written. Unlike New, a failing column is reported
                            // only by its index.
                            _delayPipelineBackPressure.Start();
                            _outputBufferDeleted.AddRow();
                            _delayPipelineBackPressure.Stop();

                            for (int index = 0; index < outputRow.Length; index++)
                            {
                                currBufferIndex = index;
                                if (outputRow[index] != null)
                                {
                                    _outputBufferDeleted[index] = outputRow[index];
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            if (Debugger.IsAttached) { Debugger.Break(); }
                            string errMessage = "Internal error (" + ex.Message + ") ProcessCache_SendExistingToDeleted outputting the row, index " + currBufferIndex + ", key: " + key + ".";
                            MSMessaging.PostError(ComponentMetaData, errMessage);
                            _threadExceptions.Add(ex);
                            throw new Exception(errMessage, ex);
                        }

                        // Diagnostics
                        _statistics.OutputDeletedRowsSentAdd(1);
                    }
                }
                catch (Exception ex)
                {
                    // Outer handler: posts and records the failure a second time, wrapping the
                    // stage-specific message.
                    if (Debugger.IsAttached) { Debugger.Break(); }
                    string errMessage = "Internal error (" + ex.Message + ") ProcessCache_SendExistingToDeleted key: " + key + ".";
                    MSMessaging.PostError(ComponentMetaData, errMessage);
                    _threadExceptions.Add(ex);
                    throw new Exception(errMessage, ex);
                }
            }

            // Counters
            lock (_lockDeletedOutput) { _counterOutputDeleted++; }
        }

        /// <summary>
        /// Sends existing row to SCD2Expired.
        /// </summary>
        /// <param name="key"></param>
        /// <param name="existingRow"></param>
        /// <param name="rowChangeReason"></param>
        /// <param name="isSCD1"></param>
        private void ProcessCache_SendExistingToSCD2Expired(KeyStruct key, object[] existingRow, string rowChangeReason, bool isSCD1)
        {
            // Pass through only if output attached.
            if (_config.Output_ExpiredSCD2 != null && _config.Output_ExpiredSCD2.IsAttached)
            {
                // Mirrors the Deleted path on the SCD2Expired buffer and lock. It also writes a
                // row change reason and passes isSCD1 through to the audit key helper.
                try
                {
                    // One thread at a time.
                    lock (_lockScd2Output)
                    {
                        // Array of data to write to outputs
                        object[] outputRow = new object[_outputBufferScd2Expired.ColumnCount];
                        // Stays -1 until the first SCD2Expired output column is staged, and is
                        // reused by the copy loop for buffer indexes.
                        int currBufferIndex = -1;

                        try
                        {
                            // Transfer values from input to outputs
                            foreach (DimensionMergeSCDConfiguration.OutputColumnDefinition outputColumn in _config.OutputColumnDefinitionList_SCD2Expired.GetItems(DimensionMergeSCDConfiguration.OutputColumnDefinition.OutputColumnDefinitionSourceType.FromInput))
                            {
                                currBufferIndex = outputColumn.BufferIndex;

                                // Pass values from input to output.
                                if (outputColumn.IsInBuffer)
                                {
                                    DimensionMergeSCDConfiguration.InputColumnDefinition inputColumn = _config.InputColumnDefinitions.GetItemByExistingDimension(outputColumn.MappedToExistingDimensionLineageID);
                                    // Unlike the Deleted path, input columns whose SCD type is
                                    // NotUsed are not copied, so their output slots stay null and
                                    // are never written.
                                    if (inputColumn.SCDColumnType != DimensionMergeSCDConfiguration.SCDColumnType.NotUsed)
                                    {
                                        // Note that existing dimension attributes are always added to the output buffers.  and the mapping is done via BufferIndex.
                                        outputRow[outputColumn.BufferIndex] = existingRow[inputColumn.ExistingDimensionBufferIndex];
                                    }
                                }
                            }

                        }
                        catch (Exception ex)
                        {
                            if (Debugger.IsAttached) { Debugger.Break(); }
                            string errMessage = "Internal error (" + ex.Message + ") ProcessCache_SendExistingToSCD2Expired staging the row, index " + currBufferIndex + ", key: " + key + ".";
                            MSMessaging.PostError(ComponentMetaData, errMessage);
                            _threadExceptions.Add(ex);
                            throw new Exception(errMessage, ex);
                        }

                        // Expiry date and current indicator are located through the SCD2ExpiryDate
                        // and SCD2CurrentRecord input definitions and matched to this output by
                        // lineage ID; no effective date is set for expired rows.
                        try
                        {
                            // Write SCD2 attributes.
                            DimensionMergeSCDConfiguration.InputColumnDefinition icol1 = _config.InputColumnDefinitions.GetItem(DimensionMergeSCDConfiguration.SCDColumnType.SCD2ExpiryDate);
                            DimensionMergeSCDConfiguration.InputColumnDefinition icol2 = _config.InputColumnDefinitions.GetItem(DimensionMergeSCDConfiguration.SCDColumnType.SCD2CurrentRecord);
                            // Same expiry request as the Deleted path (false), so expired and
                            // deleted rows take their expiry date from the same call.
                            DateTime? expDate = _config.SCD2DateHandling.GetExpiry(false);

                            // SCD2: Expiry Date
                            if (icol1 != null)
                            {
                                DimensionMergeSCDConfiguration.OutputColumnDefinition ocol = _config.OutputColumnDefinitionList_SCD2Expired.GetItemByExistingDimensionLineageID(icol1.ExistingDimensionLineageID);
                                if (ocol != null && ocol.IsInBuffer)
                                {
                                    outputRow[ocol.BufferIndex] = expDate;
                                }
                            }
                        
                            // SCD2: Current Record indicator
                            if (icol2 != null)
                            {
                                var ocol = _config.OutputColumnDefinitionList_SCD2Expired.GetItemByExistingDimensionLineageID(icol2.ExistingDimensionLineageID);
                                if (ocol != null && ocol.IsInBuffer)
                                {
                                    // The expired version stops being current: its false
                                    // representation is chosen by type, in boolean, string,
                                    // integral order.
                                    if (SSISUtility.DataTypeList.BooleanValued.Contains(icol2.DataType))
                                    {
                                        // Boolean values
                                        outputRow[ocol.BufferIndex] = false;
                                    }
                                    else if (SSISUtility.DataTypeList.StringValued.Contains(icol2.DataType))
                                    {
                                        // String values
                                        outputRow[ocol.BufferIndex] = _config.SCD2CurrentMemberFalseValueForStrings;
                                    }
                                    else if (SSISUtility.DataTypeList.IntegralValued.Contains(icol2.DataType))
                                    {
                                        // Integral values
                                        outputRow[ocol.BufferIndex] = _config.SCD2CurrentMemberFalseValueForIntegers;
                                    }
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            if (Debugger.IsAttached) { Debugger.Break(); }
                            string errMessage = "Internal error (" + ex.Message + ") ProcessCache_SendExistingToSCD2Expired setting SCD2 dates, key: " + key + ".";
                            MSMessaging.PostError(ComponentMetaData, errMessage);
                            _threadExceptions.Add(ex);
                            throw new Exception(errMessage, ex);
                        }

                        try
                        {
                            // Write Row Change Reason attribute
                            if (rowChangeReason != null && rowChangeReason.Length > 0 && _rowChangeReasonOutputScd2ExpiredBufferIndex >= 0)
                            {
                                // Truncated and trimmed exactly as in the New path; the index is
                                // specific to the SCD2Expired buffer, and -1 disables the column.
                                outputRow[_rowChangeReasonOutputScd2ExpiredBufferIndex] = rowChangeReason.PadRight(_rowChangeReasonDefinedLength).Substring(0, _rowChangeReasonDefinedLength).Trim();
                            }
                        }
                        catch (Exception ex)
                        {
                            if (Debugger.IsAttached) { Debugger.Break(); }
                            string errMessage = "Internal error (" + ex.Message + ") ProcessCache_SendExistingToSCD2Expired setting Row Change Reason, key: " + key + ".";
                            MSMessaging.PostError(ComponentMetaData, errMessage);
                            _threadExceptions.Add(ex);
                            throw new Exception(errMessage, ex);
                        }

                        // isSCD1 is the only caller-supplied value that reaches the audit helper,
                        // so the same existing row can get different audit keys depending on what
                        // the caller passes.
                        try
                        {
                            // Write Audit Key columns.
                            UpdateAuditKeyColumns(ref outputRow, _config.OutputColumnDefinitionList_SCD2Expired, false, isSCD1, true);
                        }
                        catch (Exception ex)
                        {
                            if (Debugger.IsAttached) { Debugger.Break(); }
                            string errMessage = "Internal error (" + ex.Message + ") ProcessCache_SendExistingToSCD2Expired setting Audit key, key: " + key + ".";
                            MSMessaging.PostError(ComponentMetaData, errMessage);
                            _threadExceptions.Add(ex);
                            throw new Exception(errMessage, ex);
                        }

                        // Same emission pattern: AddRow is timed on its own, then non-null staged
                        // values are copied by index.
                        try
                        {
                            // Output row.
                            if (_config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.Output))
                            {
                                _config.PostDebugInformation("Thread '" + Thread.CurrentThread.Name + "' (in ProcessKey): Sending '" + key + "' to SCD2Expired", DimensionMergeSCDConfiguration.DebugMessageType.Output);
                            }
                            _delayPipelineBackPressure.Start();
                            _outputBufferScd2Expired.AddRow();
                            _delayPipelineBackPressure.Stop();

                            // currBufferIndex now follows the buffer column being written, so an
                            // error names the failing buffer column rather than the last staged
                            // one.
                            for (int index = 0; index < outputRow.Length; index++)
                            {
                                currBufferIndex = index;
                                if (outputRow[index] != null)
                                {
                                    _outputBufferScd2Expired[index] = outputRow[index];
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            if (Debugger.IsAttached) { Debugger.Break(); }
                            string errMessage = "Internal error (" + ex.Message + ") ProcessCache_SendExistingToSCD2Expired outputting the row, index " + currBufferIndex + ", key: " + key + ".";
                            MSMessaging.PostError(ComponentMetaData, errMessage);
                            _threadExceptions.Add(ex);
                            throw new Exception(errMessage, ex);
                        }

                        // Diagnostics
                        _statistics.OutputExpiredSCD2RowsSentAdd(1);
                    }
                }
                catch (Exception ex)
                {
                    // Outer handler: any stage failure is posted and recorded again, wrapped
                    // around the stage-specific message.
                    if (Debugger.IsAttached) { Debugger.Break(); }
                    string errMessage = "Internal error (" + ex.Message + ") ProcessCache_SendExistingToSCD2Expired, key: " + key + ".";
                    MSMessaging.PostError(ComponentMetaData, errMessage);
                    _threadExceptions.Add(ex);
                    throw new Exception(errMessage, ex);
                }
            }

            // Counters
            lock (_lockScd2Output) { _counterOutputScd2Expired++; }
        }
        #endregion
    }
}
