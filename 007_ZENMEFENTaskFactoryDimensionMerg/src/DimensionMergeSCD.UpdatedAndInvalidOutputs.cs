/*
 * Sends one dimension row per call to one of three outputs of the merge component: new SCD2 rows,
 * updated SCD1 rows or invalid input rows. Each sender first checks that its output is attached
 * and takes that output's lock. It stages the row in an object array sized to the output buffer
 * and fills the mapped columns from the source row. It then fills special columns, such as the
 * surrogate key, SCD2 dates, current flag, row change reason, audit values, or the invalid-input
 * source and error description. Finally it adds one buffer row and copies the non-null staged
 * values into it; every step posts a failure through Messaging.PostError, records it in
 * _threadExceptions and rethrows it.
 */
namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    using System;
    using System.Diagnostics;
    using System.Threading;
    using System.Windows.Forms;
    using Microsoft.SqlServer.Dts.Pipeline;
    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
    using Microsoft.SqlServer.Dts.Runtime.Wrapper;
    using SSISUtility;

    public partial class DimensionMergeSCD : PipelineComponent
    {
        #region Processing

        /// <summary>
        /// Process a key from the cache: Existing SCD2 (Updated SCD1 or New SCD2)
        /// </summary>
        private void ProcessCache_SendUpdatedExistingToSCD2New(KeyStruct key, object[] existingRow, string rowChangeReason)
        {
            // Nothing is staged or sent when the New SCD2 output is missing or has no downstream
            // attachment; only the counter at the end of the method is still incremented.
            if (_config.Output_NewSCD2 != null && _config.Output_NewSCD2.IsAttached)
            {
                try
                {
                    // _lockScd2NewOutput guards _outputBufferScd2New; holding it from staging
                    // through AddRow and the column writes keeps one row's values together when
                    // several threads send to this output.
                    lock (_lockScd2NewOutput)
                    {
                        // 1. Stage data        
                        object[] outputBuffer = new object[_outputBufferScd2New.ColumnCount];
                        // columnIndex tracks the buffer column being handled so the error message
                        // can name it; it stays -1 if the failure happens before any column is
                        // reached.
                        int columnIndex = -1;
                        try
                        {
                            // Only output columns sourced from the input are copied here; the
                            // special columns are filled by the later steps, which may overwrite
                            // what this loop copied.
                            foreach (DimensionMergeSCDConfiguration.OutputColumnDefinition outputColumnDef in _config.OutputColumnDefinitionList_SCD2New.GetItems(DimensionMergeSCDConfiguration.OutputColumnDefinition.OutputColumnDefinitionSourceType.FromInput))
                            {
                                columnIndex = outputColumnDef.BufferIndex;
                                // The output column is matched to its input definition through the
                                // existing-dimension lineage ID, and the value is read from
                                // existingRow at that definition's existing-dimension buffer
                                // index, so existingRow must use the existing-dimension column
                                // layout.
                                DimensionMergeSCDConfiguration.InputColumnDefinition inputColumnDef = _config.InputColumnDefinitions.GetItemByExistingDimension(outputColumnDef.MappedToExistingDimensionLineageID);
                                if (outputColumnDef.IsInBuffer)
                                {
                                    outputBuffer[outputColumnDef.BufferIndex] = existingRow[inputColumnDef.ExistingDimensionBufferIndex];
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            // error should never occur
                            if (Debugger.IsAttached)
                            {
                                Debugger.Break();
                            }
                            // Every step uses the same pattern: break into an attached debugger,
                            // post the message to the component, record the original exception in
                            // _threadExceptions, and rethrow it wrapped with the step name and key
                            // so that the outer catch sees it.
                            string mess = "Internal error (" + ex.Message + ") ProcessCache_SendUpdatedExistingToSCD2New staging the row, index " + columnIndex + ", key: " + key + ".";
                            Messaging.PostError(ComponentMetaData, mess);
                            _threadExceptions.Add(ex);
                            throw new Exception(mess, ex);
                        }

                        // 1.1 Assign Surrogate Key
                        try
                        {
                            // With no surrogate key factory, the surrogate key column keeps the
                            // value copied from existingRow in step 1.
                            if (_skFactory != null)
                            {
                                DimensionMergeSCDConfiguration.InputColumnDefinition inputColumnDef = _config.InputColumnDefinitions.GetItem(DimensionMergeSCDConfiguration.SCDColumnType.SurrogateKey);
                                if (inputColumnDef != null)
                                {
                                    // The surrogate key's output column is found through the input
                                    // definition's existing-dimension lineage ID, the same link
                                    // that step 1 uses for copied columns.
                                    DimensionMergeSCDConfiguration.OutputColumnDefinition ocdSurrogateKey = _config.OutputColumnDefinitionList_SCD2New.GetItemByExistingDimensionLineageID(inputColumnDef.ExistingDimensionLineageID);
                                    if (ocdSurrogateKey != null)
                                    {
                                        if (ocdSurrogateKey.IsInBuffer)
                                        {
                                            // GetNextKey is called only when the surrogate key
                                            // column is both mapped into this output and present
                                            // in its buffer, so no key is drawn for a row that
                                            // cannot hold it; the new key replaces the copied
                                            // existing key.
                                            outputBuffer[ocdSurrogateKey.BufferIndex] = _skFactory.GetNextKey();
                                        }
                                    }
                                }
                            }

                        }
                        catch (Exception ex)
                        {
                            // error should never occur
                            if (Debugger.IsAttached)
                            {
                                Debugger.Break();
                            }
                            string mess = "Internal error (" + ex.Message + ") ProcessCache_SendUpdatedExistingToSCD2New assigning SK, key: " + key + ".";
                            Messaging.PostError(ComponentMetaData, mess);
                            _threadExceptions.Add(ex);
                            throw new Exception(mess, ex);
                        }

                        // 1.2 Fill SCD2 Effective/Expiry
                        try
                        {
                            // The three SCD2 input definitions are looked up by column type; any
                            // of them may be null when that column type is not configured.
                            DimensionMergeSCDConfiguration.InputColumnDefinition inputColumnDefEffectiveDate = _config.InputColumnDefinitions.GetItem(DimensionMergeSCDConfiguration.SCDColumnType.SCD2EffectiveDate);
                            DimensionMergeSCDConfiguration.InputColumnDefinition inputColumnDefExpiryDate = _config.InputColumnDefinitions.GetItem(DimensionMergeSCDConfiguration.SCDColumnType.SCD2ExpiryDate);
                            DimensionMergeSCDConfiguration.InputColumnDefinition inputColumnDefCurrentRecordFlag = _config.InputColumnDefinitions.GetItem(DimensionMergeSCDConfiguration.SCDColumnType.SCD2CurrentRecord);

                            // Effective and expiry dates are written only when an effective date
                            // column is configured.
                            if (inputColumnDefEffectiveDate != null)
                            {
                                DateTime dateEffective = _config.SCD2DateHandling.GetEffective();
                                // GetExpiry returns a nullable date; a null expiry leaves the
                                // staged slot null, and the send loop then skips that column.
                                DateTime? dateExpiry = _config.SCD2DateHandling.GetExpiry(true);
                                DimensionMergeSCDConfiguration.OutputColumnDefinition ocdEffectiveDate = _config.OutputColumnDefinitionList_SCD2New.GetItemByExistingDimensionLineageID(inputColumnDefEffectiveDate.ExistingDimensionLineageID);
                                DimensionMergeSCDConfiguration.OutputColumnDefinition ocdExpiryDate = _config.OutputColumnDefinitionList_SCD2New.GetItemByExistingDimensionLineageID(inputColumnDefExpiryDate.ExistingDimensionLineageID);

                                // Each date is written only if its column is mapped into this
                                // output and present in the buffer; otherwise the slot keeps
                                // whatever step 1 staged, if anything.
                                if (ocdEffectiveDate != null)
                                {
                                    if (ocdEffectiveDate.IsInBuffer)
                                    {
                                        outputBuffer[ocdEffectiveDate.BufferIndex] = dateEffective;
                                    }
                                }
                                if (ocdExpiryDate != null)
                                {
                                    if (ocdExpiryDate.IsInBuffer)
                                    {
                                        outputBuffer[ocdExpiryDate.BufferIndex] = dateExpiry;
                                    }
                                }
                            }

                            // 1.3 Current record flag (done last so we can overwrite source data)
                            if (inputColumnDefCurrentRecordFlag != null)
                            {
                                DimensionMergeSCDConfiguration.OutputColumnDefinition ocdCurrentRecordFlag = _config.OutputColumnDefinitionList_SCD2New.GetItemByExistingDimensionLineageID(inputColumnDefCurrentRecordFlag.ExistingDimensionLineageID);
                                if (ocdCurrentRecordFlag != null)
                                {
                                    if (ocdCurrentRecordFlag.IsInBuffer)
                                    {
                                        // The true value depends on the flag column's data type:
                                        // boolean types get true, string types get
                                        // SCD2CurrentMemberTrueValueForStrings and integral types
                                        // get SCD2CurrentMemberTrueValueForIntegers. A type in
                                        // none of these lists keeps the value copied from
                                        // existingRow.
                                        if (DataTypeList.BooleanValued.Contains(inputColumnDefCurrentRecordFlag.DataType))
                                        {
                                            outputBuffer[ocdCurrentRecordFlag.BufferIndex] = true;
                                        }
                                        else if (DataTypeList.StringValued.Contains(inputColumnDefCurrentRecordFlag.DataType))
                                        {
                                            outputBuffer[ocdCurrentRecordFlag.BufferIndex] = _config.SCD2CurrentMemberTrueValueForStrings;
                                        }
                                        else if (DataTypeList.IntegralValued.Contains(inputColumnDefCurrentRecordFlag.DataType))
                                        {
                                            outputBuffer[ocdCurrentRecordFlag.BufferIndex] = _config.SCD2CurrentMemberTrueValueForIntegers;
                                        }
                                    }
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            // error should never occur
                            if (Debugger.IsAttached)
                            {
                                Debugger.Break();
                            }
                            string mess = "Internal error (" + ex.Message + ") ProcessCache_SendUpdatedExistingToSCD2New filling SCD2 dates, key: " + key + ".";
                            Messaging.PostError(ComponentMetaData, mess);
                            _threadExceptions.Add(ex);
                            throw new Exception(mess, ex);
                        }

                        // 1.4 Row Change Reason
                        try
                        {
                            // A null or empty reason, or a negative
                            // _rowChangeReasonOutputScd2NewBufferIndex, leaves the reason column
                            // unwritten.
                            if ((rowChangeReason != null) && (rowChangeReason.Length > 0) && (_rowChangeReasonOutputScd2NewBufferIndex >= 0))
                            {
                                // The reason is cut to exactly _rowChangeReasonDefinedLength
                                // characters and then trimmed. With a length of 10, "Changed
                                // value" passes PadRight unchanged and is cut to "Changed va",
                                // while "SCD2" is padded to "SCD2      " and becomes "SCD2" again
                                // after Trim.
                                outputBuffer[_rowChangeReasonOutputScd2NewBufferIndex] = rowChangeReason.PadRight(_rowChangeReasonDefinedLength).Substring(0, _rowChangeReasonDefinedLength).Trim();
                            }
                        }
                        catch (Exception ex)
                        {
                            // error should never occur
                            if (Debugger.IsAttached)
                            {
                                Debugger.Break();
                            }
                            string mess = "Internal error (" + ex.Message + ") ProcessCache_SendUpdatedExistingToSCD2New setting Row Change Reason, key: " + key + ".";
                            Messaging.PostError(ComponentMetaData, mess);
                            _threadExceptions.Add(ex);
                            throw new Exception(mess, ex);
                        }

                        // 1.5 Update Audit Key
                        try
                        {
                            // The flags select the added and SCD2-change audit values for a new
                            // SCD2 row; the SCD1-update audit column keeps the value copied from
                            // existingRow, or gets the unspecified value when that copy is null.
                            UpdateAuditKeyColumns(ref outputBuffer, _config.OutputColumnDefinitionList_SCD2New, true, false, true);
                        }
                        catch (Exception ex)
                        {
                            // error should never occur
                            if (Debugger.IsAttached)
                            {
                                Debugger.Break();
                            }
                            string mess = "Internal error (" + ex.Message + ") ProcessCache_SendUpdatedExistingToSCD2New setting Audit key, key: " + key + ".";
                            Messaging.PostError(ComponentMetaData, mess);
                            _threadExceptions.Add(ex);
                            throw new Exception(mess, ex);
                        }

                        // 2. Send to buffer
                        try
                        {
                            // The debug text is built only when output debug events are wanted;
                            // otherwise the string concatenation is skipped.
                            if (_config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.Output))
                            {
                                _config.PostDebugInformation("Thread '" + Thread.CurrentThread.Name + "' (in ProcessKey): Sending '" + key + "' to SCD2 New", DimensionMergeSCDConfiguration.DebugMessageType.Output);
                            }
                            _delayPipelineBackPressure.Start();
                            _delayPipelineBackPressure.Stop();
                            // AddRow appends the row that the indexer writes below go into;
                            // staging first means a failure in any earlier step throws before a
                            // row is added to the buffer.
                            _outputBufferScd2New.AddRow();
                            for (int i = 0; i < outputBuffer.Length; i++)
                            {
                                columnIndex = i;
                                // Null staged values are not written, so those columns keep the
                                // value AddRow gave the new row; this is also how a null expiry
                                // date or an unset special column is handled.
                                if (outputBuffer[i] != null)
                                {
                                    _outputBufferScd2New[i] = outputBuffer[i];
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            // error should never occur
                            if (Debugger.IsAttached)
                            {
                                Debugger.Break();
                            }
                            string mess = "Internal error (" + ex.Message + ") ProcessCache_SendUpdatedExistingToSCD2New outputting row, index " + columnIndex + ", key: " + key + ".";
                            Messaging.PostError(ComponentMetaData, mess);
                            _threadExceptions.Add(ex);
                            throw new Exception(mess, ex);
                        }
                        // The statistics count rises only after the row is fully written; a
                        // failure in any step throws past it.
                        _statistics.OutputNewSCD2RowsSentAdd(1);

                    }
                }
                catch (Exception ex)
                {
                    // error should never occur
                    if (Debugger.IsAttached)
                        Debugger.Break();
                    // Failures from the steps arrive here already wrapped, so they are posted and
                    // recorded a second time under this outer message before being wrapped again
                    // for the caller.
                    string mess = "Internal error (" + ex.Message + ") ProcessCache_SendUpdatedExistingToSCD2New key: " + key + ".";
                    Messaging.PostError(ComponentMetaData, mess);
                    _threadExceptions.Add(ex);
                    throw new Exception(mess, ex);
                }
            }
            // The counter is incremented under the output's lock on every call, including when the
            // output is not attached and nothing was sent; it is not reached when an exception
            // propagates.
            lock (_lockScd2NewOutput)
            {
                _counterOutputScd2New++;
            }
        }

        /// <summary>
        /// Process a key from the cache: New/Updated SCD1
        /// </summary>
        private void ProcessCache_SendToSCD1Updated(KeyStruct key, object[] sourceRow, string rowChangeReason)
        {
            // Follows the same pattern as the SCD2 sender for the Updated SCD1 output, but without
            // a surrogate key, dates or a current flag: only the mapped columns, the row change
            // reason and the audit values are staged.
            if (_config.Output_UpdatedSCD1 != null && _config.Output_UpdatedSCD1.IsAttached)
            {
                try
                {
                    // The lock serializes access to each output buffer.
                    lock (_lockScd1Output)
                    {
                        // 1. Stage data
                        object[] outputBuffer = new object[_outputBufferScd1Updated.ColumnCount];
                        int columnIndex = -1;
                        try
                        {
                            foreach (DimensionMergeSCDConfiguration.OutputColumnDefinition outputColumnDef in _config.OutputColumnDefinitionList_SCD1Updated.GetItems(DimensionMergeSCDConfiguration.OutputColumnDefinition.OutputColumnDefinitionSourceType.FromInput))
                            {
                                columnIndex = outputColumnDef.BufferIndex;
                                // Unlike the SCD2 sender, the input definition is looked up only
                                // for columns in the buffer; sourceRow is read at the
                                // existing-dimension buffer index, so it must also use the
                                // existing-dimension layout.
                                if (outputColumnDef.IsInBuffer)
                                {
                                    DimensionMergeSCDConfiguration.InputColumnDefinition inputColumnDef = _config.InputColumnDefinitions.GetItemByExistingDimension(outputColumnDef.MappedToExistingDimensionLineageID);
                                    outputBuffer[outputColumnDef.BufferIndex] = sourceRow[inputColumnDef.ExistingDimensionBufferIndex];
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            // error should never occur
                            if (Debugger.IsAttached)
                            {
                                Debugger.Break();
                            }
                            string mess = "Internal error (" + ex.Message + ") ProcessCache_SendToSCD1Updated staging the row, index " + columnIndex + ", key: " + key + ".";
                            Messaging.PostError(ComponentMetaData, mess);
                            _threadExceptions.Add(ex);
                            throw new Exception(mess, ex);
                        }

                        // 1.1 Row Change Reason
                        try
                        {
                            // Same truncation rule as the SCD2 sender, but the value is written at
                            // _rowChangeReasonOutputScd1UpdatedBufferIndex; a negative index, a
                            // null reason or an empty reason skips it.
                            if ((rowChangeReason != null) && (rowChangeReason.Length > 0) && (_rowChangeReasonOutputScd1UpdatedBufferIndex >= 0))
                            {
                                outputBuffer[_rowChangeReasonOutputScd1UpdatedBufferIndex] = rowChangeReason.PadRight(_rowChangeReasonDefinedLength).Substring(0, _rowChangeReasonDefinedLength).Trim();
                            }
                        }
                        catch (Exception ex)
                        {
                            // error should never occur
                            if (Debugger.IsAttached)
                            {
                                Debugger.Break();
                            }
                            string mess = "Internal error (" + ex.Message + ") ProcessCache_SendToSCD1Updated setting Row Change Reason, key: " + key + ".";
                            Messaging.PostError(ComponentMetaData, mess);
                            _threadExceptions.Add(ex);
                            throw new Exception(mess, ex);
                        }

                        // 1.2 Update Audit Key
                        try
                        {
                            // Only the SCD1-update audit value is set here; the added and
                            // SCD2-change audit columns keep their copied values, or get the
                            // unspecified value if those copies are null.
                            UpdateAuditKeyColumns(ref outputBuffer, _config.OutputColumnDefinitionList_SCD1Updated, false, true, false);
                        }
                        catch (Exception ex)
                        {
                            // error should never occur
                            if (Debugger.IsAttached)
                            {
                                Debugger.Break();
                            }
                            string mess = "Internal error (" + ex.Message + ") ProcessCache_SendToSCD1Updated setting Audit key, key: " + key + ".";
                            Messaging.PostError(ComponentMetaData, mess);
                            _threadExceptions.Add(ex);
                            throw new Exception(mess, ex);
                        }

                        // 2. Send to buffer
                        try
                        {
                            if (_config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.Output))
                            {
                                _config.PostDebugInformation("Thread '" + Thread.CurrentThread.Name + "' (in ProcessKey): Sending '" + key + "' to SCD1Updated", DimensionMergeSCDConfiguration.DebugMessageType.Output);
                            }
                            _delayPipelineBackPressure.Start();
                            _delayPipelineBackPressure.Stop();
                            _outputBufferScd1Updated.AddRow();
                            for (int i = 0; i < outputBuffer.Length; i++)
                            {
                                columnIndex = i;
                                // Null slots are skipped as in the SCD2 sender, leaving those
                                // columns as AddRow created them.
                                if (outputBuffer[i] != null)
                                {
                                    _outputBufferScd1Updated[i] = outputBuffer[i];
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            // error should never occur
                            if (Debugger.IsAttached)
                            {
                                Debugger.Break();
                            }
                            string mess = "Internal error (" + ex.Message + ") ProcessCache_SendToSCD1Updated outputting the row, index " + columnIndex + ", key: " + key + ".";
                            Messaging.PostError(ComponentMetaData, mess);
                            _threadExceptions.Add(ex);
                            throw new Exception(mess, ex);
                        }
                        // Counted only once every column of the row has been written.
                        _statistics.OutputUpdatedSCD1RowsSentAdd(1);
                    }
                }
                catch (Exception ex)
                {
                    // error should never occur
                    if (Debugger.IsAttached)
                        Debugger.Break();
                    // A step failure is posted and recorded here a second time, then wrapped again
                    // with this outer message.
                    string mess = "Internal error (" + ex.Message + ") ProcessCache_SendToSCD1Updated key: " + key + ".";
                    Messaging.PostError(ComponentMetaData, mess);
                    _threadExceptions.Add(ex);
                    throw new Exception(mess, ex);
                }
            }
            // Incremented on every call, whether or not the output is attached.
            lock (_lockScd1Output)
            {
                _counterOutputScd1Update++;
            }
        }

        /// <summary>
        /// Process a key from the cache: Existing Invalid Input
        /// </summary>
        private void ProcessCache_SendExistingToInvalidInput(KeyStruct key, object[] buffer, string errorDesc)
        {
            // Sends a row from the existing-dimension input to the Invalid Input output, together
            // with the input name and an error description; nothing is sent when that output is
            // absent or unattached.
            if (_config.Output_InvalidInput != null && _config.Output_InvalidInput.IsAttached)
            {
                try
                {
                    // _lockInvalidOutput is shared with ProcessCache_SendOtherInputToInvalidInput,
                    // since both methods write to _outputBufferInvalidInput.
                    lock (_lockInvalidOutput)
                    {
                        // 1. Stage data        
                        object[] outputBuffer = new object[_outputBufferInvalidInput.ColumnCount];
                        int columnIndex = -1;
                        try
                        {
                            foreach (DimensionMergeSCDConfiguration.OutputColumnDefinition outputColumnDef in _config.OutputColumnDefinitionList_InvalidInput.GetItems(DimensionMergeSCDConfiguration.OutputColumnDefinition.OutputColumnDefinitionSourceType.FromInput))
                            {
                                columnIndex = outputColumnDef.BufferIndex;
                                if (outputColumnDef.IsInBuffer)
                                {
                                    DimensionMergeSCDConfiguration.InputColumnDefinition inputColumnDef = _config.InputColumnDefinitions.GetItemByExistingDimension(outputColumnDef.MappedToExistingDimensionLineageID);
                                    // Columns whose input definition is typed NotUsed are left
                                    // null in the staged row and so are not written.
                                    if (inputColumnDef.SCDColumnType != DimensionMergeSCDConfiguration.SCDColumnType.NotUsed) // this should always be true because input col mapped to for populating columns will always be used; but for safety sake, included this check.
                                    {
                                        // Values come from buffer at the existing-dimension buffer
                                        // index, so buffer must be laid out like the
                                        // existing-dimension input.
                                        outputBuffer[outputColumnDef.BufferIndex] = buffer[inputColumnDef.ExistingDimensionBufferIndex];
                                    }
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            // error should never occur
                            if (Debugger.IsAttached)
                            {
                                Debugger.Break();
                            }
                            string mess = "Internal error (" + ex.Message + ") ProcessCache_SendExistingToInvalidInput staging the row, column " + columnIndex + ", key: " + key + ".";
                            Messaging.PostError(ComponentMetaData, mess);
                            _threadExceptions.Add(ex);
                            throw new Exception(mess, ex);
                        }

                        // 1.1 Description and Input Used
                        try
                        {
                            // The helper fills the invalid-input source and error description
                            // columns, naming the existing-dimension input as the source.
                            ProcessCache_SendInputToInvalidInputHelper(outputBuffer, DimensionMergeSCDConfiguration.Input_Type.Existing_Dimension.GetName(), errorDesc);
                        }
                        catch (Exception ex)
                        {
                            // error should never occur
                            if (Debugger.IsAttached)
                            {
                                Debugger.Break();
                            }
                            string mess = "Internal error (" + ex.Message + ") ProcessCache_SendExistingToInvalidInput adding error description_pt1, key: " + key + ".";
                            Messaging.PostError(ComponentMetaData, mess);
                            _threadExceptions.Add(ex);
                            throw new Exception(mess, ex);
                        }

                        // 2. Send to buffer

                        try
                        {
                            if (_config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.Output))
                            {
                                _config.PostDebugInformation("Thread '" + Thread.CurrentThread.Name + "' (in ProcessKey): Sending '" + key + "' to Invalid Input", DimensionMergeSCDConfiguration.DebugMessageType.Output);
                            }
                            _delayPipelineBackPressure.Start();
                            _delayPipelineBackPressure.Stop();
                            _outputBufferInvalidInput.AddRow();
                            for (int i = 0; i < outputBuffer.Length; i++)
                            {
                                columnIndex = i;
                                if (outputBuffer[i] != null)
                                {
                                    // Unlike the SCD senders, each value goes through
                                    // GetBufferValue before it is written to the Invalid Input
                                    // buffer.
                                    _outputBufferInvalidInput[i] = GetBufferValue(outputBuffer[i]);
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            // error should never occur
                            if (Debugger.IsAttached)
                            {
                                Debugger.Break();
                            }
                            string mess = "Internal error (" + ex.Message + ") ProcessCache_SendExistingToInvalidInput outputting the row, column " + columnIndex + ", key: " + key + ".";
                            Messaging.PostError(ComponentMetaData, mess);
                            _threadExceptions.Add(ex);
                            throw new Exception(mess, ex);
                        }
                    }
                }
                catch (Exception ex)
                {
                    // error should never occur
                    if (Debugger.IsAttached)
                        Debugger.Break();
                    string mess = "Internal error (" + ex.Message + ") ProcessCache_SendExistingToInvalidInput key: " + key + ".";
                    Messaging.PostError(ComponentMetaData, mess);
                    _threadExceptions.Add(ex);
                    throw new Exception(mess, ex);
                }
            }
            lock (_lockInvalidOutput)
            {
                // Shares _counterOutputInvalid with ProcessCache_SendOtherInputToInvalidInput, so
                // the count covers invalid rows from every input.
                _counterOutputInvalid++;
            }
        }

        /// <summary>
        /// Process a key from the cache: Invalid Input
        /// </summary>
        private void ProcessCache_SendOtherInputToInvalidInput(KeyStruct key, DimensionMergeSCDConfiguration.Input_Type inputType, object[] buffer, string errorDesc)
        {
            // Works like the existing-dimension sender for any input type: column presence and
            // buffer index are resolved for inputType instead of the existing-dimension layout.
            if (_config.Output_InvalidInput != null && _config.Output_InvalidInput.IsAttached)
            {
                try
                {
                    lock (_lockInvalidOutput)
                    {
                        // 1. Stage data        
                        int columnIndex = -1;
                        object[] outputBuffer = new object[_outputBufferInvalidInput.ColumnCount];
                        try
                        {
                            foreach (DimensionMergeSCDConfiguration.OutputColumnDefinition outputColumnDef in _config.OutputColumnDefinitionList_InvalidInput.GetItems(DimensionMergeSCDConfiguration.OutputColumnDefinition.OutputColumnDefinitionSourceType.FromInput))
                            {
                                if (outputColumnDef.IsInBuffer)
                                {
                                    // columnIndex is updated only for columns in the buffer, so
                                    // the error message names the last buffer column reached.
                                    columnIndex = outputColumnDef.BufferIndex;
                                    DimensionMergeSCDConfiguration.InputColumnDefinition inputColumnDef = _config.InputColumnDefinitions.GetItemByExistingDimension(outputColumnDef.MappedToExistingDimensionLineageID);
                                    // Output columns are still matched through their
                                    // existing-dimension lineage ID, but the value is read only if
                                    // that input definition also appears in inputType's buffer;
                                    // otherwise the slot stays null.
                                    if (inputColumnDef.IsInBuffer(inputType))
                                    {
                                        // Only definitions whose column type belongs to the Used
                                        // group are copied.
                                        if (inputColumnDef.SCDColumnType.IsMemberOf(DimensionMergeSCDConfiguration.SCDColumnTypeGroup.Used)) // this should always be true because input col mapped to for populating columns will always be used; but for safety sake, included this check.
                                        {
                                            outputBuffer[outputColumnDef.BufferIndex] = buffer[inputColumnDef.GetBufferIndex(inputType)];
                                        }
                                    }
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            // error should never occur
                            if (Debugger.IsAttached)
                            {
                                Debugger.Break();
                            }
                            string mess = "Internal error (" + ex.Message + ") ProcessCache_SendOtherInputToInvalidInput staging the row, column " + columnIndex + ", key: " + key + ".";
                            Messaging.PostError(ComponentMetaData, mess);
                            _threadExceptions.Add(ex);
                            throw new Exception(mess, ex);
                        }

                        // 1.1 Description and Input Used
                        try
                        {
                            // The input name written into the row is inputType's name, so each
                            // invalid row shows which input it came from.
                            ProcessCache_SendInputToInvalidInputHelper(outputBuffer, inputType.GetName(), errorDesc);
                        }
                        catch (Exception ex)
                        {
                            // error should never occur
                            if (Debugger.IsAttached)
                            {
                                Debugger.Break();
                            }
                            string mess = "Internal error (" + ex.Message + ") ProcessCache_SendOtherInputToInvalidInput setting error description_pt1, key: " + key + ".";
                            Messaging.PostError(ComponentMetaData, mess);
                            _threadExceptions.Add(ex);
                            throw new Exception(mess, ex);
                        }

                        // 2. Send to buffer

                        try
                        {
                            if (_config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.Output))
                            {
                                _config.PostDebugInformation("Thread '" + Thread.CurrentThread.Name + "' (in ProcessKey): Sending '" + key + "' to Invalid Input", DimensionMergeSCDConfiguration.DebugMessageType.Output);
                            }
                            _delayPipelineBackPressure.Start();
                            _delayPipelineBackPressure.Stop();
                            _outputBufferInvalidInput.AddRow();
                            for (int i = 0; i < outputBuffer.Length; i++)
                            {
                                columnIndex = i;
                                if (outputBuffer[i] != null)
                                {
                                    // As in the existing-dimension sender, values are passed
                                    // through GetBufferValue before being written.
                                    _outputBufferInvalidInput[i] = GetBufferValue(outputBuffer[i]);
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            // error should never occur
                            if (Debugger.IsAttached)
                            {
                                Debugger.Break();
                            }
                            string mess = "Internal error (" + ex.Message + ") ProcessCache_SendOtherInputToInvalidInput outputting the row, column " + columnIndex + ", key: " + key + ".";
                            Messaging.PostError(ComponentMetaData, mess);
                            _threadExceptions.Add(ex);
                            throw new Exception(mess, ex);
                        }
                    }
                }
                catch (Exception ex)
                {
                    // error should never occur
                    if (Debugger.IsAttached)
                        Debugger.Break();
                    string mess = "Internal error (" + ex.Message + ") ProcessCache_SendOtherInputToInvalidInput key: " + key + ".";
                    Messaging.PostError(ComponentMetaData, mess);
                    _threadExceptions.Add(ex);
                    throw new Exception(mess, ex);
                }
            }
            lock (_lockInvalidOutput)
            {
                // Counted on every call under the shared invalid-output lock, attached or not.
                _counterOutputInvalid++;
            }
        }

        /// <summary>
        /// Writes the input name and the error description into a staged Invalid Input row. Each
        /// special column is found by name on the output, then resolved to a buffer index through
        /// its lineage ID; a column absent from the output is skipped. Both texts are cut to the
        /// column's defined length and trimmed, so with a length of 5, "abcdefgh" becomes "abcde".
        /// Callers wrap this call, so any exception here is reported as their description step.
        /// </summary>
        private void ProcessCache_SendInputToInvalidInputHelper(object[] newInvalidRow, string inputName, string errorDesc)
        {
            // Input Used(source)
            DimensionMergeSCDConfiguration.OutputSpecialColumn invalidInputSourceColumn = DimensionMergeSCDConfiguration.OutputSpecialColumn.InvalidInput();
            IDTSOutputColumn100 outputColumn = SSISUtility.FindColumnByName(_config.Output_InvalidInput, invalidInputSourceColumn.Name);
            if (outputColumn != null)
            {
                int iInvalidInputSource;
                try
                {
                    // The index comes from the buffer manager rather than from the column's
                    // position in the output collection, because staged rows are indexed by buffer
                    // column.
                    iInvalidInputSource = base.BufferManager.FindColumnByLineageID(_config.Output_InvalidInput.Buffer, outputColumn.LineageID);
                }
                catch
                {
                    // error should never occur
                    if (Debugger.IsAttached)
                    {
                        Debugger.Break();
                    }
                    // Rethrown unchanged so that the caller's catch adds the key and the step to
                    // the message.
                    throw;
                }
                newInvalidRow[iInvalidInputSource] = inputName.PadRight(invalidInputSourceColumn.Length).Substring(0, invalidInputSourceColumn.Length).Trim();
            }

            DimensionMergeSCDConfiguration.OutputSpecialColumn invalidInputErrorDescColumn = DimensionMergeSCDConfiguration.OutputSpecialColumn.InvalidInputErrorDesc();
            IDTSOutputColumn100 outputColumnErrDesc = SSISUtility.FindColumnByName(_config.Output_InvalidInput, invalidInputErrorDescColumn.Name);
            if (outputColumnErrDesc != null)
            {
                int iInvalidInputErrorDesc;
                try
                {
                    iInvalidInputErrorDesc = base.BufferManager.FindColumnByLineageID(_config.Output_InvalidInput.Buffer, outputColumnErrDesc.LineageID);
                }
                catch
                {
                    // error should never occur
                    if (Debugger.IsAttached)
                    {
                        Debugger.Break();
                    }
                    throw;
                }
                // errorDesc is passed to PadRight directly, so callers must supply a non-null
                // string; truncation follows the same rule as for the input name.
                newInvalidRow[iInvalidInputErrorDesc] = errorDesc.PadRight(invalidInputErrorDescColumn.Length).Substring(0, invalidInputErrorDescColumn.Length).Trim();
            }
        }

        /// <summary>
        /// Update audit column in supplied/filled in buffer
        /// </summary>
        private void UpdateAuditKeyColumns(ref object[] outputRow, DimensionMergeSCDConfiguration.OutputColumnDefinitionList outputColumnDefinitionList, bool fillAddedKey, bool fillSCD1ChangedKey, bool fillSCD2ChangedKey)
        {
            // Sets audit columns in a staged row for every auditing input definition mapped into
            // the given output list. The last-changed value is written whenever its column is in
            // the buffer. The row-added, SCD1-update and SCD2-change values are written only when
            // their flag is true; otherwise a null slot gets AuditValueUnspecified. For example,
            // the SCD1 sender passes false, true, false: a copied row-added value is kept, a null
            // one becomes the unspecified value, and the SCD1-update column receives AuditValue.
            try
            {
                // 1.2 Update Audit Key
                foreach (DimensionMergeSCDConfiguration.InputColumnDefinition inputColumnDef in _config.InputColumnDefinitions.GetItems(DimensionMergeSCDConfiguration.SCDColumnTypeGroup.Auditing))
                {
                    DimensionMergeSCDConfiguration.OutputColumnDefinition outputColumnDef = outputColumnDefinitionList.GetItemByExistingDimensionLineageID(inputColumnDef.ExistingDimensionLineageID);
                    // Auditing definitions that are not mapped into this output, or not present in
                    // its buffer, are skipped.
                    if (outputColumnDef != null && outputColumnDef.IsInBuffer)
                    {
                        // Each audit column type is matched exactly; auditing definitions of any
                        // other type write nothing.
                        if (inputColumnDef.SCDColumnType == DimensionMergeSCDConfiguration.SCDColumnType.AuditColumnLastChanged)
                        {
                            outputRow[outputColumnDef.BufferIndex] = inputColumnDef.AuditValue;
                        }
                        else if (inputColumnDef.SCDColumnType == DimensionMergeSCDConfiguration.SCDColumnType.AuditColumnRowAdded)
                        {
                            if (fillAddedKey)
                            {
                                outputRow[outputColumnDef.BufferIndex] = inputColumnDef.AuditValue;
                            }
                            else
                            {
                                // no change -- in case N/A/Unspecified is allowed then make sure that the output column is not left null.
                                if (outputRow[outputColumnDef.BufferIndex] == null)
                                {
                                    outputRow[outputColumnDef.BufferIndex] = inputColumnDef.AuditValueUnspecified;
                                }
                            }
                        }
                        else if (inputColumnDef.SCDColumnType == DimensionMergeSCDConfiguration.SCDColumnType.AuditColumnSCD1Update)
                        {
                            if (fillSCD1ChangedKey)
                            {
                                outputRow[outputColumnDef.BufferIndex] = inputColumnDef.AuditValue;
                            }
                            else
                            {
                                // no change -- in case N/A/Unspecified is allowed then make sure that the output column is not left null.
                                if (outputRow[outputColumnDef.BufferIndex] == null)
                                {
                                    outputRow[outputColumnDef.BufferIndex] = inputColumnDef.AuditValueUnspecified;
                                }
                            }
                        }
                        else if (inputColumnDef.SCDColumnType == DimensionMergeSCDConfiguration.SCDColumnType.AuditColumnSCD2Change)
                        {
                            if (fillSCD2ChangedKey)
                            {
                                outputRow[outputColumnDef.BufferIndex] = inputColumnDef.AuditValue;
                            }
                            else
                            {
                                // no change -- in case N/A/Unspecified is allowed then make sure that the output column is not left null.
                                if (outputRow[outputColumnDef.BufferIndex] == null)
                                {
                                    outputRow[outputColumnDef.BufferIndex] = inputColumnDef.AuditValueUnspecified;
                                }
                            }
                        }
                    }
                }
            }
            catch
            {
                // error should never occur
                if (Debugger.IsAttached)
                {
                    // The exception is not rethrown: the staged row keeps the audit values set
                    // before the failure, and the caller goes on to send it.
                    Debugger.Break();
                }
            }
        }
        #endregion
    }
}
