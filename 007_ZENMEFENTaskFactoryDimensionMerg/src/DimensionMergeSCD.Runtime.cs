using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using SSISUtility;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    /// <summary>
    /// The data path: output buffers handed over, input rows taken in, and each business key
    /// classified as new, unchanged, SCD 1 update, SCD 2 change or deleted.
    /// </summary>
    public partial class DimensionMergeSCD
    {
        private bool _cacheProcessed;

        /// <summary>Keeps the buffer of each attached output and finds where each output column sits in it.</summary>
        public override void PrimeOutput(int outputs, int[] outputIDs, PipelineBuffer[] buffers)
        {
            for (int i = 0; i < outputs; i++)
            {
                IDTSOutput100 output = ComponentMetaData.OutputCollection.GetObjectByID(outputIDs[i]);
                PipelineBuffer buffer = buffers[i];
                if (output == _config.Output_Unchanged) _outputBufferUnchanged = buffer;
                else if (output == _config.Output_New) _outputBufferNew = buffer;
                else if (output == _config.Output_Deleted) _outputBufferDeleted = buffer;
                else if (output == _config.Output_UpdatedSCD1) _outputBufferScd1Updated = buffer;
                else if (output == _config.Output_ExpiredSCD2) _outputBufferScd2Expired = buffer;
                else if (output == _config.Output_NewSCD2) _outputBufferScd2New = buffer;
                else if (output == _config.Output_InvalidInput) _outputBufferInvalidInput = buffer;
                else if (output == _config.Output_Auditing) _outputBufferAuditing = buffer;
                else if (output == _config.Output_Statistics) _outputBufferStatistics = buffer;
            }

            _rowChangeReasonDefinedLength = DimensionMergeSCDConfiguration.OutputSpecialColumn.RowChangeReason().Length;
            _rowChangeReasonOutputNewBufferIndex = MapOutputColumns(_config.Output_New, _config.OutputColumnDefinitionList_New);
            _rowChangeReasonOutputScd1UpdatedBufferIndex = MapOutputColumns(_config.Output_UpdatedSCD1, _config.OutputColumnDefinitionList_SCD1Updated);
            _rowChangeReasonOutputScd2ExpiredBufferIndex = MapOutputColumns(_config.Output_ExpiredSCD2, _config.OutputColumnDefinitionList_SCD2Expired);
            _rowChangeReasonOutputScd2NewBufferIndex = MapOutputColumns(_config.Output_NewSCD2, _config.OutputColumnDefinitionList_SCD2New);
            MapOutputColumns(_config.Output_Unchanged, _config.OutputColumnDefinitionList_Unchanged);
            MapOutputColumns(_config.Output_Deleted, _config.OutputColumnDefinitionList_Deleted);
            MapOutputColumns(_config.Output_InvalidInput, _config.OutputColumnDefinitionList_InvalidInput);
            MapOutputColumns(_config.Output_Auditing, _config.OutputColumnDefinitionList_Auditing);
            MapOutputColumns(_config.Output_Statistics, _config.OutputColumnDefinitionList_Statistics);
        }

        /// <summary>Sets each definition's buffer index (-1 when not carried); returns the row change reason's index.</summary>
        private int MapOutputColumns(IDTSOutput100 output, DimensionMergeSCDConfiguration.OutputColumnDefinitionList definitions)
        {
            int rowChangeReasonIndex = -1;
            foreach (DimensionMergeSCDConfiguration.OutputColumnDefinition definition in definitions)
            {
                definition.BufferIndex = -1;
                if (output == null || !output.IsAttached || !definition.IsWantedOnOutput)
                    continue;
                IDTSOutputColumn100 column = null;
                foreach (IDTSOutputColumn100 candidate in output.OutputColumnCollection)
                {
                    if (candidate.ID == definition.LineageID)
                    {
                        column = candidate;
                        break;
                    }
                }
                if (column == null)
                    continue;
                definition.BufferIndex = BufferManager.FindColumnByLineageID(output.Buffer, column.LineageID);
                if (definition.Name == DimensionMergeSCDConfiguration.OutputSpecialColumn.RowChangeReason().Name)
                    rowChangeReasonIndex = definition.BufferIndex;
            }
            return rowChangeReasonIndex;
        }

        /// <summary>
        /// Sorted inputs (memory optimized) are merged as they stream in. Otherwise every row is
        /// cached by business key, and the keys are matched and processed once all inputs are in.
        /// </summary>
        public override void ProcessInput(int inputID, PipelineBuffer buffer)
        {
            DimensionMergeSCDConfiguration.Input_Type inputType = _config.GetInputType(inputID);
            if (_delayBufferArrival == null)
                _delayBufferArrival = new System.Diagnostics.Stopwatch();
            if (_config.MemoryOptimized && _sortingOptimized)
            {
                ProcessSortedInput(buffer, inputType);
                return;
            }

            RuntimeInputCache cache = inputType == DimensionMergeSCDConfiguration.Input_Type.Existing_Dimension ? _existingDimensionInputCache
                : inputType == DimensionMergeSCDConfiguration.Input_Type.Source_System ? _sourceSystemInputCache
                : _specialMembersInputCache;

            while (buffer.NextRow())
            {
                bool isHistory = DetermineIfRowIsHistory(buffer, inputType);
                UpdateInputRowStatistics(inputType);
                var key = new KeyStruct(_runtimeSortKeyInputColumnDefinitions.ToByteArray(buffer, inputType), _runtimeSortKeyInputColumnDefinitions.TypeHandlerMap);
                var entry = new RuntimeInputCache.RuntimeInputCacheEntry(buffer);
                if (!cache.AddRow(key, entry.RowData, isHistory))
                    RouteDuplicateKeyToInvalidInput(buffer, key, inputType);
            }

            ulong cachedRows = _existingDimensionInputCache.CachedRows + _specialMembersInputCache.CachedRows + _sourceSystemInputCache.CachedRows;
            _auditCacheMaxSize = Math.Max(_auditCacheMaxSize, cachedRows);
            _auditCacheAverageSizeTotal += cachedRows;
            _auditCacheAverageSizeCount++;

            if (buffer.EndOfRowset)
                cache.SetCacheComplete();

            if (!_cacheProcessed && ProcessCache_InputsCompletelyCached())
            {
                _cacheProcessed = true;
                ProcessCachedKeys();
            }
        }

        /// <summary>Matches every cached key, processes the matched keys, then closes the outputs.</summary>
        private void ProcessCachedKeys()
        {
            if (_optimizedSortingIndexes == null)
            {
                _optimizedSortingIndexes = new Hashtable();
                foreach (RuntimeInputCache cache in new[] { _existingDimensionInputCache, _sourceSystemInputCache, _specialMembersInputCache })
                    _optimizedSortingIndexes[cache.ID] = -1L;
            }

            do
            {
                ProcessCache_Thread_MatchKeys();
            }
            while (!_threadMatchKeysManager.IsWorkDone);

            do
            {
                ProcessCache_Thread_ProcessKey();
            }
            while (_existingDimensionInputCache.CachedKeys + _sourceSystemInputCache.CachedKeys + _specialMembersInputCache.CachedKeys > 0);

            if (!_auditRowCreated)
            {
                CreateAuditingRow();
                _auditRowCreated = true;
            }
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

        /// <summary>
        /// Classifies one business key from the rows each input holds for it. No existing row:
        /// new (special members before source system). No incoming row: deleted. Otherwise the
        /// mapped SCD 1 and SCD 2 columns are compared: an inferred member is completed in place,
        /// an SCD 2 difference expires the current version and adds a new one, an SCD 1 difference
        /// updates in place, and no difference leaves the row unchanged. Returns the idle count.
        /// </summary>
        private int ProcessKey(KeyStruct key, int idleCount, object[] existingRow, DimensionMergeSCDConfiguration.InputColumnDefinitionList nonNullExistingColumns, List<object[]> existingHistoryRows, object[] specialMembersRow, object[] sourceSystemRow)
        {
            if (key == KeyStruct.NullKeyStruct)
            {
                if (!_config.DebugDisableThreading && !ProcessCache_InputsCompletelyCached())
                    Thread.Sleep(Math.Min(50, idleCount));
                return idleCount + 1;
            }

            existingHistoryRows = existingHistoryRows ?? new List<object[]>();
            bool keyHasInvalidData = CheckRowForNullFields(existingRow, nonNullExistingColumns, key, existingHistoryRows, specialMembersRow, sourceSystemRow);
            keyHasInvalidData = CheckForOverlappingEffectiveDates(existingHistoryRows, keyHasInvalidData, key);
            if (keyHasInvalidData)
                return 0;

            DimensionMergeSCDConfiguration.Input_Type incomingType = specialMembersRow != null ? DimensionMergeSCDConfiguration.Input_Type.Special_Members : DimensionMergeSCDConfiguration.Input_Type.Source_System;
            object[] incomingRow = specialMembersRow ?? sourceSystemRow;

            if (existingRow == null)
            {
                if (incomingRow != null)
                    ProcessCache_SendOtherInputToNew(key, incomingType, incomingRow, "New " + incomingType.GetName() + " member");
                return 0;
            }
            if (incomingRow == null)
            {
                ProcessCache_SendExistingToDeleted(key, existingRow);
                return 0;
            }

            var scd1Changes = new List<string>();
            var scd2Changes = new List<string>();
            object[] scd1Row = (object[])existingRow.Clone();
            object[] updatedRow = (object[])existingRow.Clone();
            foreach (DimensionMergeSCDConfiguration.InputColumnDefinition icd in _runtimeInputColumnDefinitions)
            {
                bool isScd1 = icd.SCDColumnType == DimensionMergeSCDConfiguration.SCDColumnType.SCD1;
                bool isScd2 = icd.SCDColumnType == DimensionMergeSCDConfiguration.SCDColumnType.SCD2;
                if (!(isScd1 || isScd2) || !icd.GetIsMapped(incomingType) || !icd.IsInBuffer(incomingType))
                    continue;
                object incomingValue = incomingRow[icd.GetBufferIndex(incomingType)];
                if (ValuesEqual(icd, existingRow[icd.ExistingDimensionBufferIndex], incomingValue))
                    continue;
                updatedRow[icd.ExistingDimensionBufferIndex] = incomingValue;
                if (isScd1)
                {
                    scd1Row[icd.ExistingDimensionBufferIndex] = incomingValue;
                    scd1Changes.Add(icd.ExistingDimensionColumnName);
                }
                else
                {
                    scd2Changes.Add(icd.ExistingDimensionColumnName);
                }
            }

            if (IsInferredMember(existingRow))
            {
                SetInferredMemberFalse(updatedRow);
                ProcessCache_SendToSCD1Updated(key, updatedRow, "Inferred member completed");
            }
            else if (scd2Changes.Count > 0 && _runtimeIsScd2Enabled)
            {
                string reason = "SCD2 change: " + string.Join(", ", scd2Changes) + (scd1Changes.Count > 0 ? "; SCD1 change: " + string.Join(", ", scd1Changes) : "");
                ProcessCache_SendExistingToSCD2Expired(key, scd1Row, reason, scd1Changes.Count > 0);
                ProcessCache_SendUpdatedExistingToSCD2New(key, updatedRow, reason);
            }
            else if (scd1Changes.Count > 0 || scd2Changes.Count > 0)
            {
                ProcessCache_SendToSCD1Updated(key, updatedRow, "SCD1 change: " + string.Join(", ", scd1Changes.Concat(scd2Changes)));
            }
            else
            {
                ProcessCache_SendExistingToUnchanged(key, existingRow);
            }
            return 0;
        }

        /// <summary>Compares as the column's settings say: strings optionally without case and outer spaces, numbers by value.</summary>
        private static bool ValuesEqual(DimensionMergeSCDConfiguration.InputColumnDefinition icd, object existingValue, object incomingValue)
        {
            if (existingValue == null || incomingValue == null)
                return existingValue == null && incomingValue == null;
            string existingText = existingValue as string;
            string incomingText = incomingValue as string;
            if (existingText != null && incomingText != null)
            {
                if (icd.StringComparisonIgnoresLeadingAndTrailingSpaces)
                {
                    existingText = existingText.Trim();
                    incomingText = incomingText.Trim();
                }
                return icd.StringComparisonIgnoresCase
                    ? string.Equals(existingText.ToUpper(icd.StringComparisonCultureInfo), incomingText.ToUpper(icd.StringComparisonCultureInfo), StringComparison.Ordinal)
                    : string.Equals(existingText, incomingText, StringComparison.Ordinal);
            }
            byte[] existingBytes = existingValue as byte[];
            byte[] incomingBytes = incomingValue as byte[];
            if (existingBytes != null && incomingBytes != null)
                return existingBytes.SequenceEqual(incomingBytes);
            if (existingValue.GetType() != incomingValue.GetType() && IsNumber(existingValue) && IsNumber(incomingValue))
                return Convert.ToDecimal(existingValue) == Convert.ToDecimal(incomingValue);
            return existingValue.Equals(incomingValue);
        }

        private static bool IsNumber(object value)
        {
            switch (Type.GetTypeCode(value.GetType()))
            {
                case TypeCode.SByte: case TypeCode.Byte: case TypeCode.Int16: case TypeCode.UInt16:
                case TypeCode.Int32: case TypeCode.UInt32: case TypeCode.Int64: case TypeCode.UInt64:
                case TypeCode.Decimal: case TypeCode.Single: case TypeCode.Double:
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>Does the existing row's inferred member indicator say "inferred"?</summary>
        private bool IsInferredMember(object[] existingRow)
        {
            var icd = _runtimeInputColumnInferredMember;
            if (icd == null || existingRow[icd.ExistingDimensionBufferIndex] == null)
                return false;
            object value = existingRow[icd.ExistingDimensionBufferIndex];
            if (DataTypeList.BooleanValued.Contains(icd.DataType))
                return Convert.ToBoolean(value);
            if (DataTypeList.IntegralValued.Contains(icd.DataType))
                return Convert.ToDecimal(value) == _config.InferredMemberTrueValueForIntegers;
            if (DataTypeList.StringValued.Contains(icd.DataType))
                return Convert.ToString(value) == _config.InferredMemberTrueValueForStrings;
            return false;
        }

        private void SetInferredMemberFalse(object[] row)
        {
            var icd = _runtimeInputColumnInferredMember;
            if (DataTypeList.BooleanValued.Contains(icd.DataType))
                row[icd.ExistingDimensionBufferIndex] = false;
            else if (DataTypeList.IntegralValued.Contains(icd.DataType))
                row[icd.ExistingDimensionBufferIndex] = Convert.ChangeType(_config.InferredMemberFalseValueForIntegers, Microsoft.SqlServer.Dts.Pipeline.PipelineComponent.BufferTypeToDataRecordType(icd.DataType));
            else if (DataTypeList.StringValued.Contains(icd.DataType))
                row[icd.ExistingDimensionBufferIndex] = _config.InferredMemberFalseValueForStrings;
        }

        /// <summary>Process a key from the cache: Existing Unchanged</summary>
        private void ProcessCache_SendExistingToUnchanged(KeyStruct key, object[] existingRow)
        {
            if (_config.Output_Unchanged != null && _config.Output_Unchanged.IsAttached)
            {
                lock (_lockUnchangedOutput)
                {
                    object[] outputRow = new object[_outputBufferUnchanged.ColumnCount];
                    foreach (DimensionMergeSCDConfiguration.OutputColumnDefinition outputColumn in _config.OutputColumnDefinitionList_Unchanged.GetItems(DimensionMergeSCDConfiguration.OutputColumnDefinition.OutputColumnDefinitionSourceType.FromInput))
                    {
                        if (outputColumn.IsInBuffer)
                        {
                            var inputColumn = _config.InputColumnDefinitions.GetItemByExistingDimension(outputColumn.MappedToExistingDimensionLineageID);
                            outputRow[outputColumn.BufferIndex] = existingRow[inputColumn.ExistingDimensionBufferIndex];
                        }
                    }
                    if (_config.WantDebugInformationEvents(DimensionMergeSCDConfiguration.DebugMessageType.Output))
                        _config.PostDebugInformation("Thread '" + Thread.CurrentThread.Name + "' (in ProcessKey): Sending '" + key + "' to Unchanged", DimensionMergeSCDConfiguration.DebugMessageType.Output);
                    _delayPipelineBackPressure.Start();
                    _outputBufferUnchanged.AddRow();
                    _delayPipelineBackPressure.Stop();
                    for (int index = 0; index < outputRow.Length; index++)
                    {
                        if (outputRow[index] != null)
                            _outputBufferUnchanged[index] = outputRow[index];
                    }
                    _statistics.OutputUnchangedRowsSentAdd(1);
                }
            }

            lock (_lockUnchangedOutput) { _counterOutputUnchanged++; }
        }

        /// <summary>A staged value as the buffer takes it: a blob column as its bytes.</summary>
        private static object GetBufferValue(object value)
        {
            BlobColumn blob = value as BlobColumn;
            if (blob != null)
                return blob.IsNull ? null : blob.GetBlobData(0, (int)blob.Length);
            return value;
        }
    }
}
