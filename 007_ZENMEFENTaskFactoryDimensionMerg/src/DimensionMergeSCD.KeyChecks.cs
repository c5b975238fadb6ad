#region Namespaces
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using DataType=Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;
using Microsoft.SqlServer.Dts.Runtime;

#endregion

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    public partial class DimensionMergeSCD : PipelineComponent
    {
        // this method identifies any overlapping SCD2 effective and/or expiry dates, should two or more exist in the existing dimension
        private bool CheckForOverlappingEffectiveDates(List<object[]> existingHistoryRows, bool keyHasInvalidData, KeyStruct thisKey)
        {
            // if _runtimeInputColumnScd2EffectiveDate or _runtimeInputColumnScd2ExpiryDate is null, we skip these checks
            if (existingHistoryRows.Count > 0 && _runtimeInputColumnScd2EffectiveDate != null && _runtimeInputColumnScd2ExpiryDate != null)
            {
                try
                {
                    object[] nullEffectiveDateRow = null;                    
                    SortedList<DateTime, object[]> kvp = new SortedList<DateTime, object[]>();

                    // step 1, check for duplicate effective date values
                    // we also use this loop to record the single row for a key that has a null effective date value, should it exist
                    foreach (object[] historyRow in existingHistoryRows)
                    {
                        // Effective dates may arrive as DateTimeOffset, so they are normalised to
                        // DateTime before keying the sorted list; a null result means the row has
                        // no effective date.
                        DateTime? previousEffectiveDate = GetDateTimeOrConvertDateTimeOffset(historyRow[_runtimeInputColumnScd2EffectiveDate.ExistingDimensionBufferIndex]);

                        if (previousEffectiveDate == null)
                        {
                            // Only one row per key may have a null effective date. The first is
                            // kept for step 2 and every later one is sent to the invalid input.
                            if (nullEffectiveDateRow != null)
                            {
                                keyHasInvalidData = true;
                                ProcessCache_SendExistingToInvalidInput(thisKey, historyRow, "Overlapping SCD 2 version detected");
                            }
                            else
                            {
                                nullEffectiveDateRow = historyRow;
                            }
                        }
                        else
                        {
                            // SortedList rejects duplicate keys, so a repeated effective date is
                            // caught here instead of throwing from Add. The first row with that
                            // date stays in the list and only the later duplicates are sent to the
                            // invalid input.
                            if (kvp.ContainsKey(previousEffectiveDate.Value))
                            {
                                keyHasInvalidData = true;
                                ProcessCache_SendExistingToInvalidInput(thisKey, historyRow, "Overlapping SCD 2 version detected");
                            }
                            else
                            {
                                kvp.Add(previousEffectiveDate.Value, historyRow);
                            }
                        }
                    }

                    // Steps 2 and 3 run only when step 1 found nothing. The flag passed in by the
                    // caller also counts, so a key already marked invalid skips the ordering
                    // checks.
                    if (!keyHasInvalidData)
                    {
                        // step 2, check for a non-null effective date vs. a null effective date; because the null effective date sorts to first, just need to check the first non-null row with it
                        if (nullEffectiveDateRow != null && kvp.Count > 0)
                        {
                            // The expiry is normalised like the effective-date read above, so a
                            // DateTimeOffset value is converted as in step 1.
                            DateTime? nullEffectiveDateExpiryDate = GetDateTimeOrConvertDateTimeOffset(nullEffectiveDateRow[_runtimeInputColumnScd2ExpiryDate.ExistingDimensionBufferIndex]);
                            // kvp keeps its rows in ascending effective date order, so Values[0]
                            // is the earliest dated version. Only that version can follow the
                            // undated one, so one comparison is enough.
                            object[] nextNonNullExpiryDateRow = kvp.Values[0]; // notice no loop here

                            // The normalised key is used, because only rows whose effective date
                            // converted to a value were added to kvp.
                            DateTime? nextNonNullExpiryDateRowScd2EffectiveDate = kvp.Keys[0];

                            // The undated row counts as valid from the start of time. A null
                            // expiry on it is left unchecked here, so only an expiry on or after
                            // the next version's start is an overlap.
                            if (nullEffectiveDateExpiryDate != null && nullEffectiveDateExpiryDate >= nextNonNullExpiryDateRowScd2EffectiveDate)
                            {
                                keyHasInvalidData = true;
                                ProcessCache_SendExistingToInvalidInput(thisKey, nullEffectiveDateRow, "Overlapping SCD 2 version detected (1/2)");
                                ProcessCache_SendExistingToInvalidInput(thisKey, nextNonNullExpiryDateRow, "Overlapping SCD 2 version detected (2/2)");
                            }
                        }

                        // step 3, check each rows effective date and expiry date against the next rows effective date and expiry date (within the same key)
                        for (int i = 0; i < kvp.Count - 1; i++)
                        {
                            // Neighbouring pairs in effective date order. For example, a version
                            // expiring 2010-12-31 followed by one starting 2011-01-01 passes,
                            // while an expiry of 2011-01-01 or later overlaps.
                            object[] thisExpiryDateRow = kvp.Values[i];
                            object[] nextNonNullEffectiveDateRow = kvp.Values[i + 1];

                            // Both values are normalised to DateTime?, so DateTimeOffset values
                            // are converted as in step 1.
                            DateTime? thisRowExpiryDateObj = GetDateTimeOrConvertDateTimeOffset(thisExpiryDateRow[_runtimeInputColumnScd2ExpiryDate.ExistingDimensionBufferIndex]);
                            DateTime? nextRowEffectiveDateObj = GetDateTimeOrConvertDateTimeOffset(nextNonNullEffectiveDateRow[_runtimeInputColumnScd2EffectiveDate.ExistingDimensionBufferIndex]);

                            // check for bad row data
                            if (thisRowExpiryDateObj == null)
                            {
                                // A null expiry on any version except the last in date order is
                                // reported as bad row data, but keyHasInvalidData is not set.
                                ProcessCache_SendExistingToInvalidInput(thisKey, thisExpiryDateRow, "Invalid expiry date for row");
                            }
                            else if (nextRowEffectiveDateObj == null)
                            {
                                // This branch is never reached for kvp rows, since every row in
                                // kvp has a non-null effective date.
                                ProcessCache_SendExistingToInvalidInput(thisKey, nextNonNullEffectiveDateRow, "Invalid effective date for row");
                            }
                            else if (thisRowExpiryDateObj >= nextRowEffectiveDateObj)
                            {
                                keyHasInvalidData = true;
                                ProcessCache_SendExistingToInvalidInput(thisKey, thisExpiryDateRow, "Overlapping SCD 2 version detected (1/2)");
                                ProcessCache_SendExistingToInvalidInput(thisKey, nextNonNullEffectiveDateRow, "Overlapping SCD 2 version detected (2/2)");
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    // ProcessException always rethrows, so any failure in these checks aborts
                    // processing of the key.
                    ProcessException(ex, "Internal error (" + ex.Message + ") in ProcessKey thread checking existing history rows for overlapping version dates (key " + thisKey + ") part.", true);
                }
            }
            // The incoming flag comes back unchanged when the checks are skipped: there is no
            // history, or the SCD2 date columns are not mapped.
            return keyHasInvalidData;
        }

        // this method is where we test for nulls into columns that don't allow nulls per the TF Dimension Merge SCD component configuration
        private bool CheckRowForNullFields(object[] existingCurrentRow, DimensionMergeSCDConfiguration.InputColumnDefinitionList nonNullExistingColumns, KeyStruct thisKey, List<object[]> existingHistoryRows, object[] specialMembersRow, object[] sourceSystemRow)
        {
            bool keyHasInvalidData = false;
            // This is shared by all four row checks and overwritten before each use. It holds only
            // the name of the first null column found in a row.
            string nullColumnComment = ""; // will hold the failing column name
            // start with the existing dimension rows, inlcuding the existing current rows
            try
            {
                // The existing current row and history rows are indexed by
                // ExistingDimensionBufferIndex. The special members and source system rows use
                // their own buffer indexes further down.
                if (existingCurrentRow != null)
                {
                    bool existingCurrentRowHasNull = false;

                    // loop through each non-nullable column; we'll stop checking on first null found
                    foreach (DimensionMergeSCDConfiguration.InputColumnDefinition nonNullExistingColumn in nonNullExistingColumns)
                    {                    
                        // check the data flow for a null; the affected column will be ColumnInformation.ExistingDimensionColumnName
                        if (existingCurrentRow[nonNullExistingColumn.ExistingDimensionBufferIndex] == null)
                        {
                            existingCurrentRowHasNull = true;
                            nullColumnComment = nonNullExistingColumn.ExistingDimensionColumnName;
                            break;
                        }
                    }
                    if (existingCurrentRowHasNull)
                    {
                        keyHasInvalidData = true;
                        ProcessCache_SendExistingToInvalidInput(thisKey, existingCurrentRow, nullColumnComment + " is null"); // send the current existing (non-history) row to the invalid input
                    }
                }
            }
            catch (Exception ex)
            {
                ProcessException(ex, "Internal error (" + ex.Message + ") in ProcessKey thread checking existing current row for nulls (key " + thisKey + ").", true);
            }
            
            // check any existing history rows for nulls; keyHasInvalidData will go to true on first error encountered
            try
            {
                // Every history row with a null is reported on its own; the loop does not stop at
                // the first bad row.
                if (existingHistoryRows.Count > 0)
                {
                    foreach (object[] existingHistoryRow in existingHistoryRows)
                    {
                        bool existingHistoryRowHasNull = false;

                        // loop through each non-nullable column; we'll stop checking on first null found
                        foreach (DimensionMergeSCDConfiguration.InputColumnDefinition nonNullExistingColumn in nonNullExistingColumns)
                        {
                            // check the data flow for a null; the affected column will be ColumnInformation.ExistingDimensionColumnName
                            if (existingHistoryRow[nonNullExistingColumn.ExistingDimensionBufferIndex] == null)
                            {
                                existingHistoryRowHasNull = true;
                                nullColumnComment = nonNullExistingColumn.ExistingDimensionColumnName;
                                break;
                            }
                        }
                        if (existingHistoryRowHasNull)
                        {
                            keyHasInvalidData = true;
                            ProcessCache_SendExistingToInvalidInput(thisKey, existingHistoryRow, nullColumnComment + " is null"); // send the existing history row to the invalid input
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ProcessException(ex, "Internal error (" + ex.Message + ") in ProcessKey thread checking existing history rows for nulls (key " + thisKey + ").", true);
            }
            
            // end with the special members row and source system row,  if they aren't null
            // check the special members row for nulls, if it exists
            try
            {
                if (specialMembersRow != null)
                {
                    bool specialMembersRowHasNull = false;

                    // loop through each non-nullable column; we'll stop checking on first null found
                    foreach (DimensionMergeSCDConfiguration.InputColumnDefinition nonNullExistingColumn in nonNullExistingColumns)
                    {
                        // check the data flow for a null; the affected column will be ColumnInformation.SpecialMembersColumnName
                        if (nonNullExistingColumn.SpecialMembersIsInBuffer && specialMembersRow[nonNullExistingColumn.SpecialMembersBufferIndex] == null)
                        {
                            specialMembersRowHasNull = true;
                            nullColumnComment = nonNullExistingColumn.SpecialMembersColumnName;
                            break;
                        }
                    }
                    if (specialMembersRowHasNull)
                    {
                        keyHasInvalidData = true;
                        // These rows come from a different input than the existing dimension rows,
                        // so they go through the other-input path tagged with their input type.
                        ProcessCache_SendOtherInputToInvalidInput(thisKey, DimensionMergeSCDConfiguration.Input_Type.Special_Members, specialMembersRow, nullColumnComment + " is null"); // send the invalid special members row to the invalid input
                    }
                }
            }
            catch (Exception ex)
            {
                ProcessException(ex, "Internal error (" + ex.Message + ") in ProcessKey thread checking special member row for nulls (key " + thisKey + ").", true);
            }

            // finally check the source system row for nulls, if it exists
            try
            {
                if (sourceSystemRow != null)
                {
                    bool sourceSystemRowHasNull = false;

                    // loop through each non-nullable column; we'll stop checking on first null found
                    foreach (DimensionMergeSCDConfiguration.InputColumnDefinition nonNullExistingColumn in nonNullExistingColumns)
                    {
                        // check the data flow for a null; the affected column will be ColumnInformation.SourceSystemColumnName
                        if (nonNullExistingColumn.SourceSystemIsInBuffer && sourceSystemRow[nonNullExistingColumn.SourceSystemBufferIndex] == null)
                        {
                            sourceSystemRowHasNull = true;
                            nullColumnComment = nonNullExistingColumn.SourceSystemColumnName;
                            break;
                        }
                    }
                    if (sourceSystemRowHasNull)
                    {
                        keyHasInvalidData = true;
                        ProcessCache_SendOtherInputToInvalidInput(thisKey, DimensionMergeSCDConfiguration.Input_Type.Source_System, sourceSystemRow, nullColumnComment + " is null"); // send the invalid source system row to the invalid input
                    }
                }
            }
            catch (Exception ex)
            {
                // This block does the same as ProcessException, written out inline: it breaks into
                // an attached debugger, posts the error, records it for the thread and rethrows.
                if (Debugger.IsAttached)
                {
                    Debugger.Break();
                }
                string error = "Internal error (" + ex.Message + ") in ProcessKey thread checking source system row for nulls (key " + thisKey + ").";
                SSISUtility.Messaging.PostError(ComponentMetaData, error);
                _threadExceptions.Add(ex);
                throw new Exception(error, ex);
            }

            return keyHasInvalidData;
        }

        /// <summary>
        /// This method never returns normally: it always throws, wrapping the original exception.
        /// Callers rely on it to stop the current key's processing.
        /// </summary>
        private void ProcessException(Exception ex, string errorDescription, bool addToThreadException = true)
        {
            if (Debugger.IsAttached)
            {
                Debugger.Break();
            }
            string error = errorDescription;
            SSISUtility.Messaging.PostError(ComponentMetaData, error);
            if (addToThreadException)
            {
                // Exceptions collected here are kept in _threadExceptions, which is separate from
                // the message posted to ComponentMetaData.
                _threadExceptions.Add(ex);
            }
            throw new Exception(error, ex);
        }
        // get a single matched key from the _matchedKeysQueue push collection, along with its input and any cached SK key
        private KeyStruct GetNextMatchedKey(ref object[] existingCurrentRow, ref List<object[]> existingHistoryRows, ref object[] specialMembersRow, ref object[] sourceSystemRow) // ref used because we need to pass the rows back
        {
            // If the surrogate key factory is not ready, nothing is dequeued and the null key
            // struct is returned. Callers must treat that as "nothing to do yet", not as the end
            // of the queue.
            KeyStruct thisKey = KeyStruct.NullKeyStruct;
            try
            {
                if (_skFactory == null || _skFactory.IsReady) // if we don't have a surrogate key generator instance, we don't need to wait to dequeue the matched inputs; otherwise, wait until its ready
                {
                    // The queue can yield the null key struct. In that case the ref rows are left
                    // as the caller passed them.
                    thisKey = _matchedKeysQueue.Dequeue(); // will either return a real key struct or a null key struct
                    if (thisKey != KeyStruct.NullKeyStruct)
                    {
                        // All four rows are read before any cache entry is removed. Removing first
                        // would lose the rows for this key.
                        existingCurrentRow = _existingDimensionInputCache.GetCurrentRowByKey(thisKey);
                        existingHistoryRows = _existingDimensionInputCache.GetHistoryRowsByKey(thisKey);
                        specialMembersRow = _specialMembersInputCache.GetCurrentRowByKey(thisKey);
                        sourceSystemRow = _sourceSystemInputCache.GetCurrentRowByKey(thisKey);

                        // Removing the key from every cache makes sure each key is handed out only
                        // once and releases its cached rows.
                        _existingDimensionInputCache.RemoveRow(thisKey);
                        _specialMembersInputCache.RemoveRow(thisKey);
                        _sourceSystemInputCache.RemoveRow(thisKey);
                    }
                }
            }
            catch (Exception ex)
            {
                if (Debugger.IsAttached)
                {
                    Debugger.Break();
                }
                string error = "Internal error (" + ex.Message + ") in ProcessKey thread dequeueing a key (" + thisKey + ").";
                SSISUtility.Messaging.PostError(ComponentMetaData, error);
                _threadExceptions.Add(ex);
                throw new Exception(error, ex);
            }
            return thisKey;
        }

        // return a list of non-nullable columns so that CheckRowForNullFields or its children methods can test each row
        private DimensionMergeSCDConfiguration.InputColumnDefinitionList GetNonNullExistingColumns()
        {
            DimensionMergeSCDConfiguration.InputColumnDefinitionList nonNullExistingColumns = new DimensionMergeSCDConfiguration.InputColumnDefinitionList();
            try
            {
                foreach (DimensionMergeSCDConfiguration.InputColumnDefinition columnDef in _runtimeInputColumnDefinitions)
                {
                    // The SCD2 expiry date is checked for nulls only when current records are not
                    // set to carry a null expiry. With the Null_Value setting, the current version
                    // legitimately has no expiry.
                    if (columnDef.SCDColumnType == DimensionMergeSCDConfiguration.SCDColumnType.SCD2ExpiryDate && _config.SCD2DateHandling.DesiredExpirySettingForCurrentRecord != DimensionMergeSCDConfiguration.SCD2DateHandler.DesiredExpirySettingForCurrentRecordType.Null_Value && columnDef.AllowNulls == false && columnDef.SCDColumnType.IsMemberOf(DimensionMergeSCDConfiguration.SCDColumnTypeGroup.Auditing) == false) // if the SCD2 expiry date allows null values, we don't need to test it for nulls; also skip auditing columns in this test
                    {
                        nonNullExistingColumns.Add(columnDef);
                    }
                    else if (columnDef.AllowNulls == false && columnDef.SCDColumnType != DimensionMergeSCDConfiguration.SCDColumnType.SCD2ExpiryDate && columnDef.SCDColumnType.IsMemberOf(DimensionMergeSCDConfiguration.SCDColumnTypeGroup.Auditing) == false) // most columns are represented here
                    {
                        nonNullExistingColumns.Add(columnDef);
                    }
                }
            }
            catch (Exception ex)
            {
                if (Debugger.IsAttached)
                {
                    Debugger.Break();
                }
                string error = "Internal error (" + ex.Message + ") in ProcessKey thread reviewing non-nullable columns.";
                SSISUtility.Messaging.PostError(ComponentMetaData, error);
                _threadExceptions.Add(ex);
                throw new Exception(error, ex);
            }
            return nonNullExistingColumns;
        }
    }
}
