/*
 * Validates the dimension-merge component's configuration. It covers three inputs (existing
 * dimension, special members, source system) and its SCD type 2 settings, and every check compares
 * live SSIS metadata against the stored `_inputColumnDefinitions`. Each problem appends a
 * `WarningOrError` to `_validationWarningsOrErrors` and passes a status to `ValidationStatusSet`.
 * `ValidateExistingDimension` returns two ref flags that tell a caller whether the Special Members
 * and Source System checks are worth running. Those two checks follow the same pattern: a
 * selected-column count, then mapping rules, then data-type comparisons. The type comparisons run
 * only while the last validation status is still `VS_ISVALID`. `ValidateSCD2Setup` checks
 * housekeeping columns, their types, the configured current-flag values and the required
 * variables.
 */
using SSISUtility;
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    /// <summary>
    /// Utility class - this is the root business logic of the TaskFactory SSIS Component.  This class handles IDTSComponentMetaData100.Validate() 
    /// </summary>
    public partial class DimensionMergeSCDConfiguration
    {
        /// <summary>
        /// Responsible for validating the columns on the Input Collection for Existing Dimension
        /// </summary>
        /// <param name="checkSpecialMembers">Returns whether further checks on Special Members need to proceed, based on this method's findings</param>
        /// <param name="checkSourceSystem">Returns whether further checks on Source System need to proceed, based on this method's findings</param>
        private void ValidateExistingDimension(ref bool checkSpecialMembers, ref bool checkSourceSystem)
        {
            // Nothing is checked when this input has no upstream path attached. In that case the
            // ref flags keep whatever values the caller passed in.
            if (_input_ExistingDimension.IsAttached)
            {
                // The virtual input lists every column the upstream path offers, selected or not,
                // so it is compared against the full definition list. `InputColumnCollection`
                // holds only the ticked columns, so it is compared against the Used group.
                IDTSVirtualInputColumnCollection100 virtualInputColumnCollection = _input_ExistingDimension.GetVirtualInput().VirtualInputColumnCollection;

                // Does InputColumnCollection contain the correct number of columns (i.e. have the columns been selected)?
                if (_input_ExistingDimension.InputColumnCollection.Count != _inputColumnDefinitions.GetItems(DimensionMergeSCDConfiguration.SCDColumnTypeGroup.Used).Count)
                {
                    // Example: four definitions are in the Used group but only three columns are
                    // ticked, giving "columns selected (3) doesn't match expected count (4)". Both
                    // ref flags are cleared because the later input checks resolve columns through
                    // this input's lineage IDs.
                    _validationWarningsOrErrors.Add(new WarningOrError(true, "Number of " + _input_ExistingDimension.Name + " columns selected (" + _input_ExistingDimension.InputColumnCollection.Count.ToString() + ") doesn't match expected count (" + _inputColumnDefinitions.GetItems(DimensionMergeSCDConfiguration.SCDColumnTypeGroup.Used).Count.ToString() + ")"));
                    ValidationStatusSet(DTSValidationStatus.VS_NEEDSNEWMETADATA);
                    checkSpecialMembers = false;
                    checkSourceSystem = false;
                }
                // Does VirtualInputColumnCollection contain the correct number of columns?
                else if (virtualInputColumnCollection.Count != _inputColumnDefinitions.Count)
                {
                    // This is reached only when the selected count matches. A different total of
                    // upstream columns means columns were added or removed upstream since the
                    // definitions were recorded.
                    _validationWarningsOrErrors.Add(new WarningOrError(true, "Upstream columns have changed on " + _input_ExistingDimension.Name));
                    ValidationStatusSet(DTSValidationStatus.VS_NEEDSNEWMETADATA);
                    checkSpecialMembers = false;
                    checkSourceSystem = false;
                }
                else
                {
                    // Loop through each IDTSVirtualInputColumn100 in the IDTSVirtualInputColumnCollection100 and compare to what was originally stored in our
                    // InputColumnDefinitionList.  If the meta data changes, the lineage IDs may no longer match what's stored
                    foreach (IDTSVirtualInputColumn100 virtualInputColumn in virtualInputColumnCollection)
                    {
                        // Each upstream column is matched to its definition by lineage ID. A null
                        // result means the definition list has no entry for that column, which the
                        // message reports as added columns.
                        InputColumnDefinition inputColumnDefinition = _inputColumnDefinitions.GetItemByExistingDimension(virtualInputColumn.LineageID);
                        if (inputColumnDefinition == null)
                        {
                            _validationWarningsOrErrors.Add(new WarningOrError(true, _input_ExistingDimension.Name + " meta data has changed (columns added)."));
                            ValidationStatusSet(DTSValidationStatus.VS_NEEDSNEWMETADATA);
                            checkSpecialMembers = false;
                            checkSourceSystem = false;
                            // The loop stops at the first unmatched column, so at most one
                            // metadata message comes from this loop per validation.
                            break;                        
                        }
                        else
                        {
                            // The comparer fills this description, but only the fixed message
                            // below is reported for this input.
                            string dataTypeComparerSummary = "";
                            // This uses a Strict comparison against the data type and length
                            // stored in the definition. Any non-zero result counts as a metadata
                            // change for that column.
                            if (DataTypeComparer.CompareDataTypes(virtualInputColumn, inputColumnDefinition.DataType, inputColumnDefinition.Length, DataTypeComparer.CompareDataTypesStrictness.Strict, ref dataTypeComparerSummary) != 0)
                            {
                                _validationWarningsOrErrors.Add(new WarningOrError(true, _input_ExistingDimension.Name + " meta data has changed (data types)."));
                                ValidationStatusSet(DTSValidationStatus.VS_NEEDSNEWMETADATA);
                                checkSpecialMembers = false;
                                checkSourceSystem = false;
                                break;
                            }
                        }
                    }
                }

                // This runs whatever the metadata outcome above, so a missing business key is
                // reported even alongside a metadata message. It leaves the ref flags untouched
                // and reports the status as `VS_ISBROKEN` rather than `VS_NEEDSNEWMETADATA`.
                if (_inputColumnDefinitions.Contains(SCDColumnType.BusinessKey) == false)
                {
                    _validationWarningsOrErrors.Add(new WarningOrError(true, "No " + DimensionMergeSCDConfiguration.SCDColumnType.BusinessKey.Name + " column is identified on " + _input_ExistingDimension.Name));
                    ValidationStatusSet(DTSValidationStatus.VS_ISBROKEN);
                }
            }
        }

        /// <summary>
        /// Responsible for validating the columns on the Input Collection for Special Members
        /// </summary>
        private void ValidateSpecialMembers()
        {
            // The whole method is skipped when the Special Members input has no attached path,
            // because every lookup below goes through that input.
            if (_input_SpecialMembers.IsAttached)
            {
                // This flag is cleared when the selected column count is off, which suppresses
                // every mapping and type check that follows.
                bool checkMappings = true;

                // Does InputColumnCollection contain the correct number of columns (i.e. have the columns been selected)?
                if (_input_SpecialMembers.InputColumnCollection.Count != _inputColumnDefinitions.GetItemsMappedToSpecialMembers().Count)
                {
                    // The expected count is the number of definitions that already carry a Special
                    // Members mapping. Example: two mapped definitions but three ticked columns
                    // gives "(3) doesn't match expected count (2)". This entry passes false as its
                    // first argument, unlike the mapping messages below.
                    _validationWarningsOrErrors.Add(new WarningOrError(false, "Number of " + _input_SpecialMembers.Name + " columns selected (" + _input_SpecialMembers.InputColumnCollection.Count.ToString() + ") doesn't match expected count (" + _inputColumnDefinitions.GetItemsMappedToSpecialMembers().Count.ToString() + ")"));
                    ValidationStatusSet(DTSValidationStatus.VS_NEEDSNEWMETADATA);
                    checkMappings = false;
                }

                // In the event that the Special Members input columns are new, and haven't been configured yet, the column counts will mismatch and checking mappings doesn't make
                // sense (it will most likely result in index out of bounds errors or incorrect results).
                if (checkMappings == true)
                {
                    // Identify if any IDTSInputColumn100 in InputColumnCollection has empty 'MappedToInputColumnAs' properties when they should be mapped
                    List<string> errantColumns = new List<string>();
                    // Two rules are applied to each definition. A column type in
                    // `SpecialMembersMustMapTo` must be mapped, and a mapped column must have a
                    // type in `SpecialMembersCanMapTo`. Unmapped required columns are collected so
                    // that one message can list them all.
                    foreach (InputColumnDefinition inputColumnDefinition in _inputColumnDefinitions)
                    {
                        if (inputColumnDefinition.SCDColumnType.IsMemberOf(DimensionMergeSCDConfiguration.SCDColumnTypeGroup.SpecialMembersMustMapTo)
                                && inputColumnDefinition.SpecialMembersIsMapped == false)
                        {
                            // Each entry reads as the existing-dimension column name followed by
                            // its lineage ID in brackets, for example "CustomerKey (57)".
                            errantColumns.Add(inputColumnDefinition.ExistingDimensionColumnName + " (" + inputColumnDefinition.ExistingDimensionLineageID.ToString() + ")");
                        }
                        else if (inputColumnDefinition.SCDColumnType.IsMemberOf(DimensionMergeSCDConfiguration.SCDColumnTypeGroup.SpecialMembersCanMapTo) == false
                                && inputColumnDefinition.SpecialMembersIsMapped == true)
                        {
                            // A mapping onto a column type that cannot accept one is reported at
                            // once, adding one message for each offending definition.
                            _validationWarningsOrErrors.Add(new WarningOrError(true, _input_SpecialMembers.Name + " column '" + inputColumnDefinition.SpecialMembersColumnName + "' is mapped to unmappable '" + inputColumnDefinition.ExistingDimensionColumnName + "' column."));
                            ValidationStatusSet(DTSValidationStatus.VS_NEEDSNEWMETADATA);
                        }
                    }
                    if (errantColumns.Count > 0)
                    {
                        string errantColumnList = "";
                        foreach (string errantColumn in errantColumns)
                        {
                            // The separator is added only when the list already has text, so there
                            // is no leading or trailing comma. Example: entries "A (10)" and "B
                            // (12)" join to "A (10), B (12)".
                            if (errantColumnList.Length > 0)
                            {
                                errantColumnList += ", ";
                            }
                            errantColumnList += errantColumn;
                        }
                        // One message names every unmapped required column, and the input is
                        // marked broken.
                        _validationWarningsOrErrors.Add(new WarningOrError(true, _input_ExistingDimension.Name + " columns need to be completely mapped to " + _input_SpecialMembers.Name + " columns: " + errantColumnList));
                        ValidationStatusSet(DTSValidationStatus.VS_ISBROKEN);
                    }

                    // If we haven't discovered a critical error, is the amount of metadata for the Special Members input matched to what we expect?
                    if (this._lastValidationStatus == DTSValidationStatus.VS_ISVALID)
                    {
                        // The type comparisons run only while the last validation status is still
                        // `VS_ISVALID`, so any earlier finding skips them. The lookups below then
                        // work on mappings that passed the count and mapping rules.
                        IDTSVirtualInputColumnCollection100 existingDimensionVirtualInputColumnCollection = _input_ExistingDimension.GetVirtualInput().VirtualInputColumnCollection;
                        IDTSVirtualInputColumnCollection100 specialMembersVirtualInputColumnCollection = _input_SpecialMembers.GetVirtualInput().VirtualInputColumnCollection;
                        // Only definitions that carry a Special Members mapping are visited. Each
                        // is paired with its upstream column on both inputs through the stored
                        // lineage IDs.
                        foreach (InputColumnDefinition inputColumnDefinition in _inputColumnDefinitions.GetItemsMappedToSpecialMembers())
                        {
                            // The existing-dimension side is resolved through that input's virtual
                            // input, using the lineage ID recorded in the definition.
                            IDTSVirtualInputColumn100 inputColumn_ExistingDimension = existingDimensionVirtualInputColumnCollection.GetVirtualInputColumnByLineageID(inputColumnDefinition.ExistingDimensionLineageID);

                            // Determine this determination corroborates with our master list
                            SCDColumnType scdColumnType = inputColumnDefinition.SCDColumnType;
                            // The can-map rule is repeated for mapped columns. On failure the type
                            // comparison is skipped for that definition and the loop moves to the
                            // next one.
                            if (scdColumnType.IsMemberOf(DimensionMergeSCDConfiguration.SCDColumnTypeGroup.SpecialMembersCanMapTo) == false)
                            {
                                _validationWarningsOrErrors.Add(new WarningOrError(true, _input_ExistingDimension.Name + " column " + inputColumn_ExistingDimension.Name + " (" + inputColumn_ExistingDimension.LineageID.ToString() + ")  can not be mapped to a " + _input_SpecialMembers.Name + " column."));
                                ValidationStatusSet(DTSValidationStatus.VS_NEEDSNEWMETADATA);
                                continue;
                            }

                            // Do the data types match?
                            string dataTypeComparerSummary = "";
                            // The Special Members side is resolved through its own virtual input,
                            // using the Special Members lineage ID stored in the definition.
                            IDTSVirtualInputColumn100 inputColumn_SpecialMembers = specialMembersVirtualInputColumnCollection.GetVirtualInputColumnByLineageID(inputColumnDefinition.SpecialMembersLineageID);
                            // Type and length of both columns are compared with Strict strictness.
                            // Any non-zero result is treated as a conflict.
                            int dataTypeComparerResult = DataTypeComparer.CompareDataTypes(inputColumn_ExistingDimension.DataType, inputColumn_ExistingDimension.Length, inputColumn_SpecialMembers.DataType, inputColumn_SpecialMembers.Length, DataTypeComparer.CompareDataTypesStrictness.Strict, ref dataTypeComparerSummary);
                            if (dataTypeComparerResult != 0)
                            {
                                // The comparer's summary is appended so the message shows how the
                                // two types differ, with each column named alongside its lineage
                                // ID.
                                _validationWarningsOrErrors.Add(new WarningOrError(true, _input_ExistingDimension.Name + " column " + inputColumn_ExistingDimension.Name + " (" + inputColumn_ExistingDimension.LineageID.ToString() + ")  data type conflicts with mapped " + _input_SpecialMembers.Name + " column " + inputColumn_SpecialMembers.Name + " (" + inputColumn_SpecialMembers.LineageID.ToString() + "): " + dataTypeComparerSummary));
                                ValidationStatusSet(DTSValidationStatus.VS_ISBROKEN);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Responsible for validating the columns on the Input Collection for Source System
        /// </summary>
        private void ValidateSourceSystem()
        {
            // InputColumnCollection_SourceSystem is validated based on assessment from both InputColumnCollection_ExistingDimension and InputColumnCollection_SourceSystem
            if (_input_SourceSystem.IsAttached)
            {
                // This follows the same structure as the Special Members check, applied to the
                // Source System input and the definitions mapped to it. Clearing this flag skips
                // all mapping and type checks.
                bool checkMappings = true;

                // Does InputColumnCollection contain the correct number of columns (i.e. have the columns been selected)?
                if (_input_SourceSystem.InputColumnCollection.Count != _inputColumnDefinitions.GetItemsMappedToSourceSystem().Count)
                {
                    // The expected count is the number of definitions carrying a Source System
                    // mapping. As with Special Members, a count mismatch passes false as the first
                    // argument and requests new metadata.
                    _validationWarningsOrErrors.Add(new WarningOrError(false, "Number of " + _input_SourceSystem.Name + " columns selected (" + _input_SourceSystem.InputColumnCollection.Count.ToString() + ") doesn't match expected count (" + _inputColumnDefinitions.GetItemsMappedToSourceSystem().Count.ToString() + ")"));
                    ValidationStatusSet(DTSValidationStatus.VS_NEEDSNEWMETADATA);
                    checkMappings = false;
                }

                // In the event that the Source System input columns are new, and haven't been configured yet, the column counts will mismatch and checking mappings doesn't make
                // sense (it will most likely result in index out of bounds errors or incorrect results).
                if (checkMappings == true)
                {
                    // Identify if any IDTSInputColumn100 in InputColumnCollection has empty 'MappedToInputColumnAs' properties when they should be mapped
                    List<string> errantColumns = new List<string>();
                    // Each definition must satisfy two rules. A type in `SourceSystemMustMapTo`
                    // must be mapped, and a mapped definition must have a type in
                    // `SourceSystemCanMapTo`.
                    foreach (InputColumnDefinition inputColumnDefinition in _inputColumnDefinitions)
                    {
                        if (inputColumnDefinition.SCDColumnType.IsMemberOf(DimensionMergeSCDConfiguration.SCDColumnTypeGroup.SourceSystemMustMapTo)
                                && inputColumnDefinition.SourceSystemIsMapped == false)
                        {
                            // Unmapped required columns are gathered as "Name (LineageID)" for a
                            // single combined message below.
                            errantColumns.Add(inputColumnDefinition.ExistingDimensionColumnName + " (" + inputColumnDefinition.ExistingDimensionLineageID.ToString() + ")");
                        }
                        else if (inputColumnDefinition.SCDColumnType.IsMemberOf(DimensionMergeSCDConfiguration.SCDColumnTypeGroup.SourceSystemCanMapTo) == false
                                    && inputColumnDefinition.SourceSystemIsMapped == true)
                        {
                            // A mapping onto an unmappable column type is reported immediately,
                            // once for each such definition.
                            _validationWarningsOrErrors.Add(new WarningOrError(true, _input_SourceSystem.Name + " column '" + inputColumnDefinition.SourceSystemColumnName + "' is mapped to unmappable '" + inputColumnDefinition.ExistingDimensionColumnName + "' column."));
                            ValidationStatusSet(DTSValidationStatus.VS_NEEDSNEWMETADATA);
                        }
                    }
                    if (errantColumns.Count > 0)
                    {
                        string errantColumnList = "";
                        foreach (string errantColumn in errantColumns)
                        {
                            // A comma is added only between entries, giving a list like "A (10), B
                            // (12)".
                            if (errantColumnList.Length > 0)
                            {
                                errantColumnList += ", ";
                            }
                            errantColumnList += errantColumn;
                        }
                        // One broken-status message lists every required column still lacking a
                        // Source System mapping.
                        _validationWarningsOrErrors.Add(new WarningOrError(true, _input_ExistingDimension.Name + " columns need to be completely mapped to " + _input_SourceSystem.Name + " columns: " + errantColumnList));
                        ValidationStatusSet(DTSValidationStatus.VS_ISBROKEN);
                    }

                    // If we haven't discovered a critical error, is the amount of metadata for the Source System input matched to what we expect?
                    if (this._lastValidationStatus == DTSValidationStatus.VS_ISVALID)
                    {
                        // Type checks run only while the last validation status is still
                        // `VS_ISVALID`. Both virtual inputs are fetched once before the loop.
                        IDTSVirtualInputColumnCollection100 existingDimensionVirtualInputColumnCollection = _input_ExistingDimension.GetVirtualInput().VirtualInputColumnCollection;
                        IDTSVirtualInputColumnCollection100 specialMembersVirtualInputColumnCollection = _input_SourceSystem.GetVirtualInput().VirtualInputColumnCollection;
                        // Only definitions already mapped to the Source System are visited.
                        foreach (InputColumnDefinition inputColumnDefinition in _inputColumnDefinitions.GetItemsMappedToSourceSystem())
                        {
                            IDTSVirtualInputColumn100 inputColumn_ExistingDimension = existingDimensionVirtualInputColumnCollection.GetVirtualInputColumnByLineageID(inputColumnDefinition.ExistingDimensionLineageID);

                            // Determine this determination corroborates with our master list
                            SCDColumnType scdColumnType = inputColumnDefinition.SCDColumnType;
                            // The can-map rule is repeated here; a failing definition skips its
                            // type comparison and the loop continues.
                            if (scdColumnType.IsMemberOf(DimensionMergeSCDConfiguration.SCDColumnTypeGroup.SourceSystemCanMapTo) == false)
                            {
                                _validationWarningsOrErrors.Add(new WarningOrError(true, _input_ExistingDimension.Name + " column " + inputColumn_ExistingDimension.Name + " (" + inputColumn_ExistingDimension.LineageID.ToString() + ")  can not be mapped to a " + _input_SourceSystem.Name + " column."));
                                ValidationStatusSet(DTSValidationStatus.VS_NEEDSNEWMETADATA);
                                continue;
                            }

                            // Do the data types match?
                            string dataTypeComparerSummary = "";
                            // The upstream Source System column is resolved by the Source System
                            // lineage ID stored in the definition.
                            IDTSVirtualInputColumn100 inputColumn_SourceSystem = specialMembersVirtualInputColumnCollection.GetVirtualInputColumnByLineageID(inputColumnDefinition.SourceSystemLineageID);
                            // Unlike the Special Members comparison, this one passes
                            // `StringLengths` strictness instead of Strict. Any non-zero result is
                            // still reported as a conflict.
                            int dataTypeComparerResult = DataTypeComparer.CompareDataTypes(inputColumn_ExistingDimension.DataType, inputColumn_ExistingDimension.Length, inputColumn_SourceSystem.DataType, inputColumn_SourceSystem.Length, DataTypeComparer.CompareDataTypesStrictness.StringLengths, ref dataTypeComparerSummary);
                            if (dataTypeComparerResult != 0)
                            {
                                // The comparer summary is included so the message explains the
                                // mismatch between the two named columns.
                                _validationWarningsOrErrors.Add(new WarningOrError(true, _input_ExistingDimension.Name + " column " + inputColumn_ExistingDimension.Name + " (" + inputColumn_ExistingDimension.LineageID.ToString() + ")  data type conflicts with mapped " + _input_SourceSystem.Name + " column " + inputColumn_SourceSystem.Name + " (" + inputColumn_SourceSystem.LineageID.ToString() + "): " + dataTypeComparerSummary));
                                ValidationStatusSet(DTSValidationStatus.VS_ISBROKEN);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Responsible for validating the SCD 2 setup of the Existing Dimension columns and variables
        /// </summary>
        private void ValidateSCD2Setup(IDTSVariableDispenser100 variableDispenser, Microsoft.SqlServer.Dts.Runtime.Variables availableVariables)
        {
            // Is the SCD 2 configuration valid?
            bool hasSCD2Columns = false;
            // `GetItem` returns null when no definition has that column type. These three results
            // decide every branch that follows.
            InputColumnDefinition scd2EffectiveDateColumn = _inputColumnDefinitions.GetItem(SCDColumnType.SCD2EffectiveDate);
            InputColumnDefinition scd2ExpiryDateColumn = _inputColumnDefinitions.GetItem(SCDColumnType.SCD2ExpiryDate);
            InputColumnDefinition scd2CurrentColumn = _inputColumnDefinitions.GetItem(SCDColumnType.SCD2CurrentRecord);

            // Determine whether we have anticipated housekeeping columns with SCD 2 columns first
            foreach (InputColumnDefinition inputColumnDefinition in _inputColumnDefinitions)
            {
                // A single SCD2 column is enough, so the loop stops at the first one found.
                if (inputColumnDefinition.SCDColumnType == DimensionMergeSCDConfiguration.SCDColumnType.SCD2)
                {
                    hasSCD2Columns = true;
                    break;
                }
            }

            // When SCD2 columns exist, the housekeeping columns must form a usable set: either a
            // current-record column, or both an effective date and an expiry date.
            if (hasSCD2Columns == true)
            {
                // With none of the three housekeeping columns identified, one message names all
                // three types.
                if (scd2EffectiveDateColumn == null && scd2ExpiryDateColumn == null && scd2CurrentColumn == null)
                {
                    _validationWarningsOrErrors.Add(new WarningOrError(true, _input_ExistingDimension.Name + " has columns identified as " + SCDColumnType.SCD2.Name + ", but no columns are identified as " + SCDColumnType.SCD2EffectiveDate.Name + ", " + SCDColumnType.SCD2ExpiryDate.Name + ", or " + SCDColumnType.SCD2CurrentRecord.Name));
                    ValidationStatusSet(DTSValidationStatus.VS_ISBROKEN);
                }
                else
                {
                    // Without a current-record column, both dates are required. Example: the
                    // effective date is set but the expiry date and current column are null, so
                    // this branch is taken.
                    if (scd2CurrentColumn == null
                            && (scd2EffectiveDateColumn == null || scd2ExpiryDateColumn == null))
                    {
                        string activeType;
                        // Exactly one date is missing at this point, because the all-null case was
                        // handled above. The message names whichever one is absent.
                        if (scd2EffectiveDateColumn == null)
                        {
                            activeType = SCDColumnType.SCD2EffectiveDate.Name;
                        }
                        else
                        {
                            activeType = SCDColumnType.SCD2ExpiryDate.Name;
                        }
                        _validationWarningsOrErrors.Add(new WarningOrError(true, _input_ExistingDimension.Name + " has columns identified as " + SCDColumnType.SCD2.Name + ", but no column is identified as " + activeType));
                        ValidationStatusSet(DTSValidationStatus.VS_ISBROKEN);
                    }
                    else
                    {
                        // This is reached when a current-record column exists or both dates exist.
                        // Each housekeeping definition that is present is resolved to its upstream
                        // column.
                        IDTSVirtualInputColumnCollection100 ivicInputDimension = _input_ExistingDimension.GetVirtualInput().VirtualInputColumnCollection;
                        IDTSVirtualInputColumn100 ivicScd2EffectiveDateColumn = null;
                        IDTSVirtualInputColumn100 ivicScd2ExpiryDateColumn = null;
                        IDTSVirtualInputColumn100 ivicScd2CurrentColumn = null;
                        if (scd2EffectiveDateColumn != null)
                        {
                            // A failed lookup is swallowed and the variable stays null, so the
                            // type checks below skip that column.
                            try
                            {
                                ivicScd2EffectiveDateColumn = ivicInputDimension.GetVirtualInputColumnByLineageID(scd2EffectiveDateColumn.ExistingDimensionLineageID);
                            }
                            catch { }
                        }
                        if (scd2ExpiryDateColumn != null)
                        {
                            try
                            {
                                ivicScd2ExpiryDateColumn = ivicInputDimension.GetVirtualInputColumnByLineageID(scd2ExpiryDateColumn.ExistingDimensionLineageID);
                            }
                            catch { }
                        }
                        if (scd2CurrentColumn != null)
                        {
                            try
                            {
                                ivicScd2CurrentColumn = ivicInputDimension.GetVirtualInputColumnByLineageID(scd2CurrentColumn.ExistingDimensionLineageID);
                            }
                            catch { }
                        }

                        // Are the SCD2 Effective Date and Expiry Date columns acceptable types, and do they match?
                        string dataTypeComparerSummary = "";
                        // The effective date column must be one of the six listed date and time
                        // types, otherwise it is marked broken.
                        if (ivicScd2EffectiveDateColumn != null
                                && ivicScd2EffectiveDateColumn.DataType != DataType.DT_DATE
                                && ivicScd2EffectiveDateColumn.DataType != DataType.DT_DBDATE
                                && ivicScd2EffectiveDateColumn.DataType != DataType.DT_DBTIMESTAMP
                                && ivicScd2EffectiveDateColumn.DataType != DataType.DT_FILETIME
                                && ivicScd2EffectiveDateColumn.DataType != DataType.DT_DBTIMESTAMP2
                                && ivicScd2EffectiveDateColumn.DataType != DataType.DT_DBTIMESTAMPOFFSET)
                        {
                            _validationWarningsOrErrors.Add(new WarningOrError(true, SCDColumnType.SCD2EffectiveDate.Name + " is not a date type."));
                            ValidationStatusSet(DTSValidationStatus.VS_ISBROKEN);
                        }
                        else if (ivicScd2EffectiveDateColumn != null && scd2ExpiryDateColumn != null && ivicScd2ExpiryDateColumn != null && DataTypeComparer.CompareDataTypes(ivicScd2EffectiveDateColumn, ivicScd2ExpiryDateColumn, DataTypeComparer.CompareDataTypesStrictness.Strict, ref dataTypeComparerSummary) != 0)
                        {
                            // The effective and expiry columns are compared strictly only when
                            // both resolved and the effective date passed the type test above. The
                            // comparer summary explains the difference.
                            _validationWarningsOrErrors.Add(new WarningOrError(true, SCDColumnType.SCD2EffectiveDate.Name + " column " + scd2EffectiveDateColumn.ExistingDimensionColumnName + " and " + SCDColumnType.SCD2ExpiryDate.Name + " column " + scd2ExpiryDateColumn.ExistingDimensionColumnName + " are different data types: " + dataTypeComparerSummary));
                            ValidationStatusSet(DTSValidationStatus.VS_ISBROKEN);
                        }

                        // Are the SCD2 Current column an acceptable data type, and are the passed values compatible?
                        if (ivicScd2CurrentColumn != null
                                && !DataTypeList.BooleanValued.Contains(ivicScd2CurrentColumn.DataType)
                                && !DataTypeList.StringValued.Contains(ivicScd2CurrentColumn.DataType)
                                && !DataTypeList.IntegralValued.Contains(ivicScd2CurrentColumn.DataType))
                        {
                            // The current-record column must be in the boolean, string or integral
                            // type lists.
                            _validationWarningsOrErrors.Add(new WarningOrError(true, SCDColumnType.SCD2CurrentRecord.Name + " column " + scd2CurrentColumn.ExistingDimensionColumnName + " is not a boolean, integer, or string type."));
                            ValidationStatusSet(DTSValidationStatus.VS_ISBROKEN);
                        }

                        // If we have a column set for the SCD2 Current flag, is it set to a valid type to match the column used, and does it fit inside the column?
                        if (scd2CurrentColumn != null)
                        {
                            // These value checks use the data type and length stored in the
                            // definition, not the upstream column resolved above. A boolean-typed
                            // column needs no configured values and matches neither branch.
                            if (DataTypeList.StringValued.Contains(scd2CurrentColumn.DataType))
                            {
                                // Both string values must be set and must differ; `==` compares
                                // the string contents.
                                if (_scd2CurrentMemberStringTrue == null
                                        || _scd2CurrentMemberStringFalse == null
                                        || _scd2CurrentMemberStringTrue == _scd2CurrentMemberStringFalse)
                                {
                                    _validationWarningsOrErrors.Add(new WarningOrError(true, "Values specified for a string-typed SCD2 Current member's True and False values are either not set, or are not different from each other."));
                                    ValidationStatusSet(DTSValidationStatus.VS_ISBROKEN);
                                }
                                // Example: for a column of length 1, the values "Y" and "N" pass,
                                // while "Yes" at three characters is too long. A null value is
                                // skipped here because the check above already reports it.
                                if ((_scd2CurrentMemberStringTrue != null && _scd2CurrentMemberStringTrue.Length > scd2CurrentColumn.Length)
                                        || (_scd2CurrentMemberStringFalse != null && _scd2CurrentMemberStringFalse.Length > scd2CurrentColumn.Length))
                                {
                                    _validationWarningsOrErrors.Add(new WarningOrError(true, "Values specified for a string-typed SCD2 Current member's True and False values are too long for the specified column."));
                                    ValidationStatusSet(DTSValidationStatus.VS_ISBROKEN);
                                }
                            }
                            else if (DataTypeList.IntegralValued.Contains(scd2CurrentColumn.DataType))
                            {
                                // Equal integer values are rejected, including both values left at
                                // the same default.
                                if (_scd2CurrentMemberIntegerTrue == _scd2CurrentMemberIntegerFalse)
                                {
                                    _validationWarningsOrErrors.Add(new WarningOrError(true, "Values specified for an integral-typed SCD2 Current member's True and False values are either not set, or are not different from each other."));
                                    ValidationStatusSet(DTSValidationStatus.VS_ISBROKEN);
                                }
                                // Each listed integral type compares both values against that
                                // type's bounds. A data type not listed in the switch leaves this
                                // flag false.
                                bool valuesOutOfRange = false;
                                switch (scd2CurrentColumn.DataType)
                                {
                                    case DataType.DT_I1:
                                    case DataType.DT_UI1:
                                        if (_scd2CurrentMemberIntegerTrue > byte.MaxValue
                                                || _scd2CurrentMemberIntegerTrue < byte.MinValue
                                                || _scd2CurrentMemberIntegerFalse > byte.MaxValue
                                                || _scd2CurrentMemberIntegerFalse < byte.MinValue)
                                        {
                                            valuesOutOfRange = true;
                                        }
                                        break;
                                    case DataType.DT_I2:
                                        // Example: for `DT_I2`, a true value of 40000 exceeds
                                        // `short.MaxValue` (32767) and sets the flag.
                                        if (_scd2CurrentMemberIntegerTrue > short.MaxValue
                                                || _scd2CurrentMemberIntegerTrue < short.MinValue
                                                || _scd2CurrentMemberIntegerFalse > short.MaxValue
                                                || _scd2CurrentMemberIntegerFalse < short.MinValue)
                                        {
                                            valuesOutOfRange = true;
                                        }
                                        break;
                                    case DataType.DT_I4:
                                        if (_scd2CurrentMemberIntegerTrue > int.MaxValue
                                                || _scd2CurrentMemberIntegerTrue < int.MinValue
                                                || _scd2CurrentMemberIntegerFalse > int.MaxValue
                                                || _scd2CurrentMemberIntegerFalse < int.MinValue)
                                        {
                                            valuesOutOfRange = true;
                                        }
                                        break;
                                    case DataType.DT_I8:
                                        if (_scd2CurrentMemberIntegerTrue > long.MaxValue
                                                || _scd2CurrentMemberIntegerTrue < long.MinValue
                                                || _scd2CurrentMemberIntegerFalse > long.MaxValue
                                                || _scd2CurrentMemberIntegerFalse < long.MinValue)
                                        {
                                            valuesOutOfRange = true;
                                        }
                                        break;
                                    case DataType.DT_UI2:
                                        // Example: for `DT_UI2`, the values 1 and 0 pass, while
                                        // 70000 exceeds `UInt16.MaxValue` (65535).
                                        if (_scd2CurrentMemberIntegerTrue > UInt16.MaxValue
                                                || _scd2CurrentMemberIntegerTrue < UInt16.MinValue
                                                || _scd2CurrentMemberIntegerFalse > UInt16.MaxValue
                                                || _scd2CurrentMemberIntegerFalse < UInt16.MinValue)
                                        {
                                            valuesOutOfRange = true;
                                        }   
                                        break;
                                    case DataType.DT_UI4:
                                        if (_scd2CurrentMemberIntegerTrue > uint.MaxValue
                                                || _scd2CurrentMemberIntegerTrue < uint.MinValue
                                                || _scd2CurrentMemberIntegerFalse > uint.MaxValue
                                                || _scd2CurrentMemberIntegerFalse < uint.MinValue)
                                        {
                                            valuesOutOfRange = true;
                                        }
                                        break;
                                    case DataType.DT_UI8:
                                        if (_scd2CurrentMemberIntegerTrue > ulong.MaxValue
                                                || _scd2CurrentMemberIntegerTrue < ulong.MinValue
                                                || _scd2CurrentMemberIntegerFalse > ulong.MaxValue
                                                || _scd2CurrentMemberIntegerFalse < ulong.MinValue)
                                        {
                                            valuesOutOfRange = true;
                                        }
                                        break;
                                }
                                // One message covers either value, or both, falling outside the
                                // range.
                                if (valuesOutOfRange == true)
                                {
                                    _validationWarningsOrErrors.Add(new WarningOrError(true, "Values specified for an integral-typed SCD2 Current member's True and False values are out of range (too large) for the specified column's data type."));
                                    ValidationStatusSet(DTSValidationStatus.VS_ISBROKEN);
                                }
                            }
                        }
                    }
                }
            }
            else
            {
                // Without any SCD2 columns, any housekeeping column is reported with false as the
                // first argument and `VS_ISVALID` as the status.
                if (scd2EffectiveDateColumn != null || scd2ExpiryDateColumn != null || scd2CurrentColumn != null)
                {
                    _validationWarningsOrErrors.Add(new WarningOrError(false, "Some SCD 2 Housekeeping columns are specified, but no columns are identified as tracking SCD2 changes."));
                    ValidationStatusSet(DTSValidationStatus.VS_ISVALID);
                }
            }

            // The variable and string-value checks below apply only when at least one SCD2 column
            // exists.
            if (hasSCD2Columns == true)
            {
                // Validate the SCD2 Date Management setting
                if (string.IsNullOrEmpty(_scd2DateHandler.NowVariableName))
                {
                    // A 'now' variable name is mandatory whenever SCD2 processing applies; a null
                    // or empty name fails.
                    _validationWarningsOrErrors.Add(new WarningOrError(true, "Specifying a variable containing the value for 'now' is required if SCD 2 processing is enabled."));
                    ValidationStatusSet(DTSValidationStatus.VS_ISBROKEN);
                }
                else if (ValidateVariable(_scd2DateHandler.NowVariableName, "SCD 2 'now' variable", variableDispenser, availableVariables, new List<TypeCode>(new TypeCode[] { TypeCode.DateTime }), "a Date/Time type", true) == false)
                {
                    // `ValidateVariable` is given DateTime as the only accepted type code. When it
                    // returns false, only the status is set here and this method adds no message.
                    ValidationStatusSet(DTSValidationStatus.VS_ISBROKEN);
                }
                // An expiry variable is needed only when the expiry setting for current records is
                // Variable.
                if (_scd2DateHandler.DesiredExpirySettingForCurrentRecord == SCD2DateHandler.DesiredExpirySettingForCurrentRecordType.Variable)
                {
                    if (string.IsNullOrEmpty(_scd2DateHandler.SpecifiedExpiryVariableForCurrentRecords))
                    {
                        // The setting asks for a variable but the name is null or empty.
                        _validationWarningsOrErrors.Add(new WarningOrError(true, "The desired setting for SCD2 expired records is set to retrieve the date from a variable, but no variable is specified."));
                        ValidationStatusSet(DTSValidationStatus.VS_ISBROKEN);
                    }
                    else if (ValidateVariable(_scd2DateHandler.SpecifiedExpiryVariableForCurrentRecords, "SCD 2 expiry variable", variableDispenser, availableVariables, new List<TypeCode>(new TypeCode[] { TypeCode.DateTime }), "a Date/Time type", true) == false)
                    {
                        // The named expiry variable must pass the same DateTime check as the 'now'
                        // variable.
                        ValidationStatusSet(DTSValidationStatus.VS_ISBROKEN);
                    }
                }

                // This runs in addition to the string-value check above. Equal or both-null values
                // therefore add a second message, one that shows the configured values.
                if (scd2CurrentColumn != null 
                        && DataTypeList.StringValued.Contains(scd2CurrentColumn.DataType)
                        && _scd2CurrentMemberStringFalse == _scd2CurrentMemberStringTrue)
                {
                    _validationWarningsOrErrors.Add(new WarningOrError(true, "A string-typed 'current' column has been identified on the " + _input_ExistingDimension.Name + " - but the values specified for 'true' (" + _scd2CurrentMemberStringTrue + ") and 'false' (" + _scd2CurrentMemberStringFalse  + ") are not set, or are identical."));
                    ValidationStatusSet(DTSValidationStatus.VS_ISBROKEN);

                }
            }
        }
    }
}
