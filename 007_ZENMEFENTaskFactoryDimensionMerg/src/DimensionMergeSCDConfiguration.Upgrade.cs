/*
 * Migrates the stored custom properties of the dimension merge component forward from an older
 * layout, selected by fromVersion. PerformUpgrade runs a chain of blocks, each guarded by
 * fromVersion being at or below a threshold. A component at version 3 therefore runs the blocks
 * for 3 through 13 in that order, and each block works on what the earlier ones left in the
 * metadata. Blocks create, rename, remove and rewrite properties on _componentMetaData. Some also
 * rebuild in-memory fields, such as the column definition lists and the date and surrogate key
 * handlers, then save them or call ReinitializeMetaData and Validate. A failure while parsing an
 * old mapping string is rethrown as an ApplicationException that names the column or output
 * concerned.
 */
namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
    using Microsoft.SqlServer.Dts.Runtime.Wrapper;
    
    public partial class DimensionMergeSCDConfiguration
    {
        /// <summary>
        /// The guards are independent ifs rather than else-ifs, so a component with fromVersion 0
        /// passes through all thirteen blocks in turn, and each higher threshold also catches every
        /// lower version. variableDispenser is only passed on to ReadProperties, Validate and
        /// ReinitializeMetaData in the blocks that call them.
        /// </summary>
        internal void PerformUpgrade(int fromVersion, IDTSVariableDispenser100 variableDispenser)
        {
            // Shared by reference with the Load calls of the first, fifth and ninth blocks, and
            // each of those blocks clears it before its first Load. The sixth, seventh, tenth and
            // eleventh blocks use their own local flags instead.
            bool somethingNotFound;

            // Reads the two component-wide string comparison flags, removes them, and spreads each
            // one over three narrower properties: one for business keys, one for SCD1 fields and
            // one for SCD2 fields.
            if (fromVersion<=1)
            {
                somethingNotFound = false;

                // Upgrade from v. 2007.8.25.0.0.33380
                bool hideStringComparisonCaseMatter;
                bool hideStringComparisonSpaceMatter;
                
                // Both flags default to true. They must be read before the Remove calls below,
                // because the six new properties are created from these two values.
                hideStringComparisonCaseMatter = SSISUtility.CustomProperty.Load(_componentMetaData, "Ignore Case When Comparing Strings", true, ref somethingNotFound);
                hideStringComparisonSpaceMatter = SSISUtility.CustomProperty.Load(_componentMetaData, "Ignore Leading and Trailing Spaces When Comparing Strings", true, ref somethingNotFound);
                
                // Delete old properties
                SSISUtility.CustomProperty.Remove(_componentMetaData, "Ignore Case When Comparing Strings");
                SSISUtility.CustomProperty.Remove(_componentMetaData, "Ignore Leading and Trailing Spaces When Comparing Strings");

                // Create new properties
                SSISUtility.CustomProperty.Create(_componentMetaData, "Ignore Case When Comparing Business Keys", hideStringComparisonCaseMatter, "Ignore case when comparing business keys");
                SSISUtility.CustomProperty.Create(_componentMetaData, "Ignore Case When Comparing SCD1 Fields", hideStringComparisonCaseMatter, "Ignore case when comparing SCD1 fields");
                SSISUtility.CustomProperty.Create(_componentMetaData, "Ignore Case When Comparing SCD2 Fields", hideStringComparisonCaseMatter, "Ignore case when comparing SCD2 fields");
                // The spaces flag feeds its three variants the same way the case flag fed the
                // three above. The fifth block later reads all six back, copies them onto matching
                // input column definitions and removes them.
                SSISUtility.CustomProperty.Create(_componentMetaData, "Ignore Leading and Trailing Spaces When Comparing BKs", hideStringComparisonSpaceMatter, "Ignore leading and trailing spaces when comparing business keys");
                SSISUtility.CustomProperty.Create(_componentMetaData, "Ignore Leading and Trailing Spaces When Comparing SCD1", hideStringComparisonSpaceMatter, "Ignore leading and trailing spaces when comparing SCD1 fields");
                SSISUtility.CustomProperty.Create(_componentMetaData, "Ignore Leading and Trailing Spaces When Comparing SCD2", hideStringComparisonSpaceMatter, "Ignore leading and trailing spaces when comparing SCD2 fields");
            } // End of upgrade from 2007.8.25.0.0.33380

            // Adds counter properties for the three inputs and six outputs, each created with an
            // empty string as its value. The fifth block later reads most of them into the
            // _counter fields.
            if (fromVersion<=2)
            {
                // Upgrade from v. 2008.1.28.0.0.33921
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_COUNT_INPUT_EXISTINGDIMENSION, "", "Counter for Existing Dimension Input", false, SSISUtility.CustomProperty.CPEx.Log);
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_COUNT_INPUT_SOURCESYSTEM, "", "Counter for Source System Input", false, SSISUtility.CustomProperty.CPEx.Log);
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_COUNT_INPUT_SPECIALMEMBERS, "", "Counter for Special Members Input", false, SSISUtility.CustomProperty.CPEx.Log);
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_COUNT_OUTPUT_UNCHANGED, "", "Counter for Unchanged Output", false, SSISUtility.CustomProperty.CPEx.Log);
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_COUNT_OUTPUT_NEW, "", "Counter for New Output", false, SSISUtility.CustomProperty.CPEx.Log);
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_COUNT_OUTPUT_SCD1UPDATE, "", "Counter for Updated SCD1 Output", false, SSISUtility.CustomProperty.CPEx.Log);
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_COUNT_OUTPUT_SCD2EXPIRED, "", "Counter for Expired SCD2 Output", false, SSISUtility.CustomProperty.CPEx.Log);
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_COUNT_OUTPUT_SCD2NEW, "", "Counter for New SCD2 Output", false, SSISUtility.CustomProperty.CPEx.Log);
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_COUNT_OUTPUT_INVALIDINPUT, "", "Counter for Invalid Input Output", false, SSISUtility.CustomProperty.CPEx.Log);
            } // End of upgrade from v. 2008.1.28.0.0.33921

            // Replaces the old date property with one that names the variable supplying today's
            // date, defaulting to System::StartTime. The seventh block moves this name into the
            // SCD2 date handler and then removes the property.
            if (fromVersion<=3)
            {
                // Upgrade from v. 2008.2.15.0.0.34248
                SSISUtility.CustomProperty.Remove(_componentMetaData, "SCD2 'Today's' Date");
                SSISUtility.CustomProperty.Create(_componentMetaData, "SCD2 Today Variable", "System::StartTime", "The variable that contains 'today'");
            } // End of upgrade from v. 2008.2.15.0.0.34248

            // Adds the auditing output and its three properties first, then runs ReadProperties,
            // Validate and ReinitializeMetaData in that order, so these three calls see the new
            // output and properties.
            if (fromVersion<=4)
            {
                // Upgrade from beta as-of version 2008.3.14.0.0.34473
                DefineAnOutput(Output_Type.Auditing);
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_LINEAGE_AUDIT_OUT, "", "", true, SSISUtility.CustomProperty.CPEx.Log);
                SSISUtility.CustomProperty.Create(_componentMetaData, "Audit Key Variable", "", "Variable containing the audit key to use for auditing.");
                // The fifth block copies this value onto every auditing-group input column
                // definition and then removes the property.
                SSISUtility.CustomProperty.Create(_componentMetaData, "Audit Key Unspecified Value", -1, "Default value to fill in audit keys for 'no value'.");

                ReadProperties(variableDispenser);
                Validate(variableDispenser);
                ReinitializeMetaData(variableDispenser);
            } // End of beta from 2008.3.14.0.0.34473

            // Rebuilds the in-memory configuration from the older string-encoded properties. It
            // creates new properties, resolves inputs and outputs by type, and parses each old
            // mapping string into column definition lists. It then moves component-wide comparison
            // and audit settings onto individual input column definitions, and finally
            // reinitializes and validates the metadata.
            if (fromVersion<=5)
            {
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_COUNT_OUTPUT_DELETED, "", "Counter for Deleted Output", false, SSISUtility.CustomProperty.CPEx.Log);
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_COUNT_OUTPUT_SCD2NEW, "", "Counter for New SCD2 Output", false, SSISUtility.CustomProperty.CPEx.Log);
                // The Deleted and New SCD2 lineage properties start out holding empty output
                // column definition lists of the Used group that report an error for unattached
                // columns.
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_LINEAGE_DELETED_OUT, new OutputColumnDefinitionList(SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportError), "", true, SSISUtility.CustomProperty.CPEx.Log);
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_LINEAGE_NEWSCD2_OUT, new OutputColumnDefinitionList(SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportError), "", true, SSISUtility.CustomProperty.CPEx.Log);
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_SCD2CURRENT_MEMBER_STRING_TRUE, "Y", "Value a string-typed SCD2 current member column should have when the row is a current member");
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_SCD2CURRENT_MEMBER_STRING_FALSE, "N", "Value a string-typed SCD2 current member column should have when the row is not a current member");
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_SCD2CURRENT_MEMBER_INTEGER_TRUE, 0, "Value a integral-typed SCD2 current member column should have when the row is a current member");
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_SCD2CURRENT_MEMBER_INTEGER_FALSE, 1, "Value a integral-typed SCD2 current member column should have when the row is not a current member");
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_INFERRED_MEMBER_STRING_TRUE, "Y", "Value a string-typed inferred member column should have when the row is an inferred member");
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_INFERRED_MEMBER_STRING_FALSE, "N", "Value a string-typed inferred member column should have when the row is not an inferred member");
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_INFERRED_MEMBER_INTEGER_TRUE, 0, "Value a integral-typed inferred member column should have when the row is an inferred member");
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_INFERRED_MEMBER_INTEGER_FALSE, 1, "Value a integral-typed inferred member column should have when the row is not an inferred member");

                // Cleared once here and then passed to every Load in this block. The guarded steps
                // below proceed only while it is still false.
                somethingNotFound = false;
                
                #region GetMetaData
            
                // Get data from properties
                _input_ExistingDimension = RetrieveAnInputByType(Input_Type.Existing_Dimension);
                _input_SourceSystem = RetrieveAnInputByType(Input_Type.Source_System);
                _input_SpecialMembers = RetrieveAnInputByType(Input_Type.Special_Members);

                // Outputs are looked up by type. The Deleted and New SCD2 outputs are defined just
                // before their own retrieval, so that the lookup has something to find.
                _output_Unchanged = RetrieveAnOutputByType(Output_Type.Unchanged);
                _output_New = RetrieveAnOutputByType(Output_Type.New);
                _obsolete_RouteDeletedRowsToSCD2ExpiredOutput = true;
                DefineAnOutput(Output_Type.Deleted);    // in case it doesn't exist
                _output_Deleted = RetrieveAnOutputByType(Output_Type.Deleted);
                _output_UpdatedSCD1 = RetrieveAnOutputByType(Output_Type.Updated_SCD1);
                _output_ExpiredSCD2 = RetrieveAnOutputByType(Output_Type.Expired_SCD2_with_SCD1_Changes);
                _obsolete_RouteSCD2NewRowsToNewOutput = true;
                DefineAnOutput(Output_Type.New_SCD2);    // in case it doesn't exist
                _output_NewSCD2 = RetrieveAnOutputByType(Output_Type.New_SCD2);
                _output_InvalidInput = RetrieveAnOutputByType(Output_Type.Invalid_Input);
                _output_Auditing = RetrieveAnOutputByType(Output_Type.Auditing);


                // Fresh, empty lists replace whatever these fields held, and the parsing below
                // fills them. Each output list carries its own column group and unattached-column
                // action. For example, New uses ReportError, Deleted uses ReportWarning, and Audit
                // uses the Auditing group with NoAction.
                _inputColumnDefinitions = new DimensionMergeSCDConfiguration.InputColumnDefinitionList();
                _lastSourceSystemInputLineages = new List<int>();
                _lastSpecialMembersInputLineages = new List<int>();

                _outputColumnDefinitionList_Unchanged = new DimensionMergeSCDConfiguration.OutputColumnDefinitionList(SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.NoAction);
                _outputColumnDefinitionList_New = new DimensionMergeSCDConfiguration.OutputColumnDefinitionList(SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportError);
                _outputColumnDefinitionList_Deleted = new DimensionMergeSCDConfiguration.OutputColumnDefinitionList(SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportWarning);
                _outputColumnDefinitionList_UpdatedSCD1 = new DimensionMergeSCDConfiguration.OutputColumnDefinitionList(SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportError);
                _outputColumnDefinitionList_ExpiredSCD2 = new DimensionMergeSCDConfiguration.OutputColumnDefinitionList(SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportError);
                _outputColumnDefinitionList_NewSCD2 = new DimensionMergeSCDConfiguration.OutputColumnDefinitionList(SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportWarning);
                _outputColumnDefinitionList_InvalidInput = new DimensionMergeSCDConfiguration.OutputColumnDefinitionList(SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportWarning);
                _outputColumnDefinitionList_Audit = new DimensionMergeSCDConfiguration.OutputColumnDefinitionList(SCDColumnTypeGroup.Auditing, OutputColumnDefinitionList.ActionIfNotAttachedType.NoAction);

                // The new handlers start from their defaults. The surrogate key handler is filled
                // from properties further down, while the date handler gets only its variable name
                // in this block.
                _scd2DateHandler = new DimensionMergeSCDConfiguration.SCD2DateHandler();
                _surrogateKeyHandler = new DimensionMergeSCDConfiguration.SurrogateKeyHandler();


                // Entries are separated by '|', and each holds six '*'-separated parts: name,
                // lineage ID, SCD column type text, data type name, length and AllowNulls. For
                // example, 'Region*57*Audit Key for Add*DT_I4*0*True' gives column Region with
                // lineage 57, type AuditColumnRowAdded, DT_I4, length 0 and AllowNulls true.
                // Parsing only happens when the string is non-empty and the flag is still clear.
                string mapping = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_EXISTINGDIMENSION, "", ref somethingNotFound);
                if (mapping.Length > 0 && somethingNotFound == false)
                {
                    // The virtual input of the Existing Dimension input supplies the columns from
                    // which precision, scale, code page and sort key position are taken.
                    IDTSVirtualInputColumnCollection100 columns = _input_ExistingDimension.GetVirtualInput().VirtualInputColumnCollection;

                    // Existing Dimension Input
                    foreach (string column in mapping.Split(new char[] { '|', }))
                    {
                        // The entry name is kept in columnName as soon as it is read, so an error
                        // on any later part reports which column failed.
                        string[] columnParts = column.Split(new char[] { '*', });
                        string columnName = "<unknown>";
                        try
                        {
                            columnName = columnParts[0];
                            int lineageID = Convert.ToInt32(columnParts[1]);
                            SCDColumnType scdColumnType;
                            // Four audit labels are mapped to their column types explicitly, and
                            // any other text is resolved through SCDColumnType.GetItem.
                            if (columnParts[2] == "Audit Key for Last Change")
                                scdColumnType = SCDColumnType.AuditColumnLastChanged;
                            else if (columnParts[2] == "Audit Key for Add")
                                scdColumnType = SCDColumnType.AuditColumnRowAdded;
                            else if (columnParts[2] == "Audit Key for Last SCD1 Change")
                                scdColumnType = SCDColumnType.AuditColumnSCD1Update;
                            else if (columnParts[2] == "Audit Key for Last SCD2 Change")
                                scdColumnType = SCDColumnType.AuditColumnSCD2Change;
                            else
                                scdColumnType = SCDColumnType.GetItem(columnParts[2]);
                            // The data type part must be a name of the DataType enumeration, such
                            // as DT_I4, and the length part must be an integer.
                            DataType dataType = (DataType)SSISUtility.EnumEx.Parse(typeof(DataType), columnParts[3]);
                            int length = Convert.ToInt32(columnParts[4]);

                            // The column is first looked up by lineage ID. If that throws or
                            // returns nothing, the name is tried against the component's name
                            // instead. Exceptions from both lookups are swallowed here.
                            IDTSVirtualInputColumn100 virtInCol = null;
                            try
                            {
                                virtInCol = columns.GetVirtualInputColumnByLineageID(lineageID);
                            }
                            catch
                            {
                            }
                            if (virtInCol == null)
                            {
                                try
                                {
                                    virtInCol = columns.GetVirtualInputColumnByName(columnName, _componentMetaData.Name);
                                }
                                catch
                                {
                                }
                            }

                            // Precision, scale, code page and sort key position come from the
                            // matched virtual column, not from the stored string. Name, lineage,
                            // type, data type and length come from the string.
                            InputColumnDefinition icd = new InputColumnDefinition(columnName, lineageID, scdColumnType, dataType, length, virtInCol.Precision, virtInCol.Scale, virtInCol.CodePage, virtInCol.SortKeyPosition);
                            // AllowNulls comes from the sixth part and must parse as a boolean,
                            // such as True or False.
                            icd.AllowNulls = Convert.ToBoolean(columnParts[5]);
                            _inputColumnDefinitions.Add(icd);
                        }
                        catch (Exception ex)
                        {
                            // Any failure on one entry aborts the whole upgrade, with the column
                            // name in the message. Examples are too few parts, a non-numeric
                            // lineage or length, or an unknown type name.
                            throw new ApplicationException("Unable to upgrade Existing Dimension column metadata for " + columnName + " column: " + ex.Message, ex);
                        }
                    }
                } // End of Existing Dimension Input

                // Source System Input
                mapping = SSISUtility.CustomProperty.Load(_componentMetaData, "Source System Columns", "", ref somethingNotFound);
                // Source System entries hold name, source lineage ID and the Existing Dimension
                // lineage they map to. For example, 'CustName*88*57' attaches source column
                // CustName, lineage 88, to the definition that GetItemByExistingDimension returns
                // for 57.
                if (mapping.Length > 0 && somethingNotFound == false)
                {
                    foreach (string column in mapping.Split(new char[] { '|', }))
                    {
                        string[] columnParts = column.Split(new char[] { '*', });
                        string columnName = "<unknown>";
                        try
                        {
                            columnName = columnParts[0];
                            InputColumnDefinition sc = _inputColumnDefinitions.GetItemByExistingDimension(Convert.ToInt32(columnParts[2]));
                            // An entry with no matching definition raises a warning and is
                            // skipped, so the upgrade goes on without that mapping instead of
                            // failing.
                            if (sc == null)
                            {
                                _componentMetaData.FireWarning(0, "", "Automatic upgrade of " + _componentMetaData.Name + " was unable to upgrade mapping of Source System column " + columnName, "", 0);
                            }
                            else
                            {
                                // The name is both stored on the definition and passed, with the
                                // source lineage, to MapSourceSystemColumn.
                                sc.SourceSystemColumnName = columnName;
                                sc.MapSourceSystemColumn(columnName, Convert.ToInt32(columnParts[1]));
                            }
                        }
                        catch (Exception ex)
                        {
                            throw new ApplicationException("Unable to upgrade Source System mapping metadata for " + columnName + " column: " + ex.Message, ex);
                        }
                    }
                    // The old property is removed only after every entry is applied. If an entry
                    // throws, the exception leaves this line unreached and the property stays in
                    // place.
                    SSISUtility.CustomProperty.Remove(_componentMetaData, "Source System Columns");
                } // End of Source System Input

                // Special Members Input
                mapping = SSISUtility.CustomProperty.Load(_componentMetaData, "Special Members Columns", "", ref somethingNotFound);
                if (mapping.Length > 0 && somethingNotFound == false)
                {
                    foreach (string column in mapping.Split(new char[] { '|', }))
                    {
                        string[] columnParts = column.Split(new char[] { '*', });
                        string columnName = "<unknown>";
                        try
                        {
                            columnName = columnParts[0];
                            // Special Members entries use the same
                            // "name*lineage*existingDimensionLineage" layout as Source System
                            // entries.
                            InputColumnDefinition sm = _inputColumnDefinitions.GetItemByExistingDimension(Convert.ToInt32(columnParts[2]));
                            // As with Source System, a missing match only warns and continues, and
                            // the old Special Members property is removed after the loop.
                            if (sm == null)
                            {
                                _componentMetaData.FireWarning(0, "", "Automatic upgrade of " + _componentMetaData.Name + " was unable to upgrade mapping of Special Members column " + columnName, "", 0);
                            }
                            else
                            {
                                sm.SpecialMembersColumnName = columnName;
                                sm.MapSpecialMembersColumn(columnName, Convert.ToInt32(columnParts[1]));
                            }
                        }
                        catch (Exception ex)
                        {
                            throw new ApplicationException("Unable to upgrade Special Members mapping metadata for " + columnName + " column: " + ex.Message, ex);
                        }
                    }
                    SSISUtility.CustomProperty.Remove(_componentMetaData, "Special Members Columns");
                } // End of Special Members Input

                // Unchanged Output
                mapping = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_UNCHANGED_OUT, "", ref somethingNotFound);
                // Output entries are separated by '|' and hold three '-'-separated parts, of which
                // the first is ignored. For 'x-42-CustomerName', i1 is 1 and i2 is 4, so
                // Substring(2, 2) gives lineage 42 and the name is 'CustomerName'. Only the first
                // two dashes split the entry, so a name containing '-' stays whole.
                if (mapping.Length > 0  &&  somethingNotFound == false)
                {
                    foreach (string column in mapping.Split(new char[] {'|',}))
                    {
                        try
                        {
                            int i1 = column.IndexOf('-');
                            int i2 = column.IndexOf('-',i1+1);
                            // Each parsed column is added with source type FromInput and true as
                            // its last argument.
                            _outputColumnDefinitionList_Unchanged.Add(new OutputColumnDefinition(OutputColumnDefinition.OutputColumnDefinitionSourceType.FromInput, Convert.ToInt32(column.Substring(i1+1,i2-i1-1)), column.Substring(i2+1), true));
                        }
                        catch (Exception ex)
                        {
                            throw new ApplicationException("Unable to upgrade Unchanged Output mapping metadata: " + ex.Message, ex);
                        }
                    }
                } // End of Unchanged Output

                // New Output
                mapping = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_NEW_OUT, "", ref somethingNotFound);
                // The same dash format is parsed into the New list, whose unattached columns
                // report an error.
                if (mapping.Length > 0 && somethingNotFound == false)
                {
                    foreach (string column in mapping.Split(new char[] { '|', }))
                    {
                        try
                        {
                            int i1 = column.IndexOf('-');
                            int i2 = column.IndexOf('-',i1+1);
                            _outputColumnDefinitionList_New.Add(new OutputColumnDefinition(OutputColumnDefinition.OutputColumnDefinitionSourceType.FromInput, Convert.ToInt32(column.Substring(i1+1,i2-i1-1)), column.Substring(i2+1), true));
                        }
                        catch (Exception ex)
                        {
                            throw new ApplicationException("Unable to upgrade New Output mapping metadata: " + ex.Message, ex);
                        }
                    }
                } // End of New Output

                // Updated SCD1 Output
                mapping = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_UPDATEDSCD1_OUT, "", ref somethingNotFound);
                // The same dash format is parsed into the Updated SCD1 list.
                if (mapping.Length > 0 && somethingNotFound == false)
                {
                    foreach (string column in mapping.Split(new char[] { '|', }))
                    {
                        try
                        {
                            int i1 = column.IndexOf('-');
                            int i2 = column.IndexOf('-', i1 + 1);
                            _outputColumnDefinitionList_UpdatedSCD1.Add(new OutputColumnDefinition(OutputColumnDefinition.OutputColumnDefinitionSourceType.FromInput, Convert.ToInt32(column.Substring(i1 + 1, i2 - i1 - 1)), column.Substring(i2 + 1), true));
                        }
                        catch (Exception ex)
                        {
                            throw new ApplicationException("Unable to upgrade Update SCD1 Output mapping metadata: " + ex.Message, ex);
                        }
                    }
                } // End of Updated SCD1 Output

                // Expired SCD2 Output
                mapping = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_EXPIREDSCD2_OUT, "", ref somethingNotFound);
                // The same dash format is parsed into the Expired SCD2 list.
                if (mapping.Length > 0 && somethingNotFound == false)
                {
                    foreach (string column in mapping.Split(new char[] { '|', }))
                    {
                        try
                        {
                            int i1 = column.IndexOf('-');
                            int i2 = column.IndexOf('-', i1 + 1);
                            _outputColumnDefinitionList_ExpiredSCD2.Add(new OutputColumnDefinition(OutputColumnDefinition.OutputColumnDefinitionSourceType.FromInput, Convert.ToInt32(column.Substring(i1 + 1, i2 - i1 - 1)), column.Substring(i2 + 1), true));
                        }
                        catch (Exception ex)
                        {
                            throw new ApplicationException("Unable to upgrade Expired SCD2 Output mapping metadata: " + ex.Message, ex);
                        }
                    }
                } // End of Expired SCD2 Output

                // Invalid Input Output
                mapping = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_INVALIDINPUT_OUT, "", ref somethingNotFound);
                // The same dash format is parsed into the Invalid Input list, which reports only a
                // warning for unattached columns.
                if (mapping.Length > 0 && somethingNotFound == false)
                {
                    foreach (string column in mapping.Split(new char[] { '|', }))
                    {
                        try
                        {
                            int i1 = column.IndexOf('-');
                            int i2 = column.IndexOf('-',i1+1);
                            _outputColumnDefinitionList_InvalidInput.Add(new OutputColumnDefinition(OutputColumnDefinition.OutputColumnDefinitionSourceType.FromInput, Convert.ToInt32(column.Substring(i1+1,i2-i1-1)), column.Substring(i2+1), true));
                        }
                        catch (Exception ex)
                        {
                            throw new ApplicationException("Unable to upgrade Invalid Input mapping metadata: " + ex.Message, ex);
                        }
                    }
                } // End of Invalid Input Output

                // Auditing Output
                mapping = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_AUDIT_OUT, "", ref somethingNotFound);
                // The same dash format is parsed into the Audit list. The Deleted and New SCD2
                // lists are not parsed in this block and stay empty here.
                if (mapping.Length > 0 && somethingNotFound == false)
                {
                    foreach (string column in mapping.Split(new char[] { '|', }))
                    {
                        try
                        {
                            int i1 = column.IndexOf('-');
                            int i2 = column.IndexOf('-',i1+1);
                            _outputColumnDefinitionList_Audit.Add(new OutputColumnDefinition(OutputColumnDefinition.OutputColumnDefinitionSourceType.FromInput, Convert.ToInt32(column.Substring(i1+1,i2-i1-1)), column.Substring(i2+1), true));
                        }
                        catch (Exception ex)
                        {
                            throw new ApplicationException("Unable to upgrade Auditing Output mapping metadata: " + ex.Message, ex);
                        }
                    }
                } // End of Auditing Output

                // Variables/expressions
                _scd2DateHandler.NowVariableName = SSISUtility.CustomProperty.Load(_componentMetaData, "SCD2 Today Variable", "", ref somethingNotFound);

                // Parallelism
                _numProcessingThreads = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_NUMPROCS, 0, ref somethingNotFound);

                // Surrogate key handling
                _surrogateKeyHandler.ManageKeys = _inputColumnDefinitions.Contains(SCDColumnType.SurrogateKey);
                // Key management is switched on by whether the input definitions contain a
                // surrogate key column. The seed defaults to 0 and the increment to 1. Each also
                // has a by-variable flag and a variable name stored alongside its manual value.
                Boolean bVal = SSISUtility.CustomProperty.Load(_componentMetaData, "Surrogate Key Seed By Variable?", false, ref somethingNotFound);
                _surrogateKeyHandler.SeedByVariable = bVal;
                decimal dVal = SSISUtility.CustomProperty.Load(_componentMetaData, "Surrogate Key Seed", (decimal)0.0, ref somethingNotFound);
                _surrogateKeyHandler.SeedManual = dVal;
                mapping = SSISUtility.CustomProperty.Load(_componentMetaData, "Surrogate Key Seed Variable", "", ref somethingNotFound);
                _surrogateKeyHandler.SeedVariable = mapping;
                bVal = SSISUtility.CustomProperty.Load(_componentMetaData, "Surrogate Key Seed Variable Guaranteed", false, ref somethingNotFound);
                _surrogateKeyHandler.SeedVariableGuaranteed = bVal;
                bVal = SSISUtility.CustomProperty.Load(_componentMetaData, "Surrogate Key Increment By Variable?", false, ref somethingNotFound);
                _surrogateKeyHandler.IncrementByVariable = bVal;
                dVal = SSISUtility.CustomProperty.Load(_componentMetaData, "Surrogate Key Increment", (decimal)1.0, ref somethingNotFound);
                _surrogateKeyHandler.IncrementManual = dVal;
                mapping = SSISUtility.CustomProperty.Load(_componentMetaData, "Surrogate Key Increment Variable", "", ref somethingNotFound);
                _surrogateKeyHandler.IncrementVariable = mapping;

                // The three warning-suppression flags default to false.
                _suppressWarningForUnspecifiedSK = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_SUPPRESSWARNING_UNSPECIFIEDSK, false, ref somethingNotFound);
                _suppressWarningForSortOptimizing = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_SUPPRESSWARNING_SORTOPTIMIZED, false, ref somethingNotFound);
                _suppressWarningForSKOptimizing = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_SUPPRESSWARNING_SKOPTIMIZED, false, ref somethingNotFound);

                // The culture ID defaults to the current culture's LCID. A positive value is
                // copied to every input column definition, after which the component-wide property
                // is removed.
                int iVal = SSISUtility.CustomProperty.Load(_componentMetaData, "Culture ID For Comparing Strings", System.Globalization.CultureInfo.CurrentCulture.LCID, ref somethingNotFound);
                if (iVal > 0 && somethingNotFound == false)
                {
                    foreach (InputColumnDefinition icd in _inputColumnDefinitions)
                    {
                        icd.StringComparisonCultureID = iVal;
                    }
                    SSISUtility.CustomProperty.Remove(_componentMetaData, "Culture ID For Comparing Strings");
                }

                // Defaults to true. Only business-key definitions take this value, and the
                // property is removed afterwards. The next five steps do the same for SCD1 and
                // SCD2 case handling and for the three space-trimming flags.
                bVal = SSISUtility.CustomProperty.Load(_componentMetaData, "Ignore Case When Comparing Business Keys", true, ref somethingNotFound);
                if (somethingNotFound == false)
                {
                    foreach (InputColumnDefinition icd in _inputColumnDefinitions)
                    {
                        if (icd.SCDColumnType == SCDColumnType.BusinessKey)
                        {
                            icd.StringComparisonIgnoresCase = bVal;
                        }
                    }
                    SSISUtility.CustomProperty.Remove(_componentMetaData, "Ignore Case When Comparing Business Keys");
                }

                bVal = SSISUtility.CustomProperty.Load(_componentMetaData, "Ignore Case When Comparing SCD1 Fields", true, ref somethingNotFound);
                if (somethingNotFound == false)
                {
                    foreach (InputColumnDefinition icd in _inputColumnDefinitions)
                    {
                        if (icd.SCDColumnType == SCDColumnType.SCD1)
                        {
                            icd.StringComparisonIgnoresCase = bVal;
                        }
                    }
                    SSISUtility.CustomProperty.Remove(_componentMetaData, "Ignore Case When Comparing SCD1 Fields");
                }

                bVal = SSISUtility.CustomProperty.Load(_componentMetaData, "Ignore Case When Comparing SCD2 Fields", true, ref somethingNotFound);
                if (somethingNotFound == false)
                {
                    foreach (InputColumnDefinition icd in _inputColumnDefinitions)
                    {
                        if (icd.SCDColumnType == SCDColumnType.SCD2)
                        {
                            icd.StringComparisonIgnoresCase = bVal;
                        }
                    }
                    SSISUtility.CustomProperty.Remove(_componentMetaData, "Ignore Case When Comparing SCD2 Fields");
                }

                // The space-trimming flags follow the same pattern per column type but set
                // StringComparisonIgnoresLeadingAndTrailingSpaces instead of the case flag.
                bVal = SSISUtility.CustomProperty.Load(_componentMetaData, "Ignore Leading and Trailing Spaces When Comparing BKs", true, ref somethingNotFound);
                if (somethingNotFound == false)
                {
                    foreach (InputColumnDefinition icd in _inputColumnDefinitions)
                    {
                        if (icd.SCDColumnType == SCDColumnType.BusinessKey)
                        {
                            icd.StringComparisonIgnoresLeadingAndTrailingSpaces = bVal;
                        }
                    }
                    SSISUtility.CustomProperty.Remove(_componentMetaData, "Ignore Leading and Trailing Spaces When Comparing BKs");
                }

                bVal = SSISUtility.CustomProperty.Load(_componentMetaData, "Ignore Leading and Trailing Spaces When Comparing SCD1", true, ref somethingNotFound);
                if (somethingNotFound == false)
                {
                    foreach (InputColumnDefinition icd in _inputColumnDefinitions)
                    {
                        if (icd.SCDColumnType == SCDColumnType.SCD1)
                        {
                            icd.StringComparisonIgnoresLeadingAndTrailingSpaces = bVal;
                        }
                    }
                    SSISUtility.CustomProperty.Remove(_componentMetaData, "Ignore Leading and Trailing Spaces When Comparing SCD1");
                }

                bVal = SSISUtility.CustomProperty.Load(_componentMetaData, "Ignore Leading and Trailing Spaces When Comparing SCD2", true, ref somethingNotFound);
                if (somethingNotFound == false)
                {
                    foreach (InputColumnDefinition icd in _inputColumnDefinitions)
                    {
                        if (icd.SCDColumnType == SCDColumnType.SCD2)
                        {
                            icd.StringComparisonIgnoresLeadingAndTrailingSpaces = bVal;
                        }
                    }
                    SSISUtility.CustomProperty.Remove(_componentMetaData, "Ignore Leading and Trailing Spaces When Comparing SCD2");
                }

                // The audit key variable is copied to each auditing-group definition only when it
                // is non-empty. An empty value leaves the property in place.
                mapping = SSISUtility.CustomProperty.Load(_componentMetaData, "Audit Key Variable", "", ref somethingNotFound);
                if (somethingNotFound == false && String.IsNullOrEmpty(mapping) == false)
                {
                    foreach (InputColumnDefinition icd in _inputColumnDefinitions.GetItems(SCDColumnTypeGroup.Auditing))
                    {
                        icd.AuditValueVariable = mapping;
                    }
                    SSISUtility.CustomProperty.Remove(_componentMetaData, "Audit Key Variable");
                }

                // The unspecified audit value is copied to every auditing-group definition, and
                // the property is then removed.
                iVal = SSISUtility.CustomProperty.Load(_componentMetaData, "Audit Key Unspecified Value", 0, ref somethingNotFound);
                if (somethingNotFound == false)
                {
                    foreach (InputColumnDefinition icd in _inputColumnDefinitions.GetItems(SCDColumnTypeGroup.Auditing))
                    {
                        icd.AuditValueUnspecifiedInteger = iVal;
                    }
                    SSISUtility.CustomProperty.Remove(_componentMetaData, "Audit Key Unspecified Value");
                }

                // The window size defaults to 0 by 0.
                _lastWindowSize = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LASTWINDOWSIZE, new Size(0, 0), ref somethingNotFound);
                mapping = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_DEBUG_MESSAGES, "", ref somethingNotFound);
                _debugMessageTypes = new List<DebugMessageType>();
                // A DebugMessageType is enabled when its name appears anywhere in the stored
                // string, tested with Contains. Any other text in the string is ignored, whatever
                // separator it uses.
                foreach (string messageType in Enum.GetNames(typeof(DebugMessageType)))
                {
                    if (mapping.Contains(messageType))
                    {
                        try
                        {
                            _debugMessageTypes.Add((DebugMessageType)Enum.Parse(typeof(DebugMessageType), messageType));
                        }
                        catch
                        {
                        }
                    }
                }

                // The stored counter values are copied into the _counter fields.
                _counterInputExistingDimension = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_COUNT_INPUT_EXISTINGDIMENSION, "", ref somethingNotFound);
                _counterInputSourceSystem = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_COUNT_INPUT_SOURCESYSTEM, "", ref somethingNotFound);
                _counterInputSpecialMembers = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_COUNT_INPUT_SPECIALMEMBERS, "", ref somethingNotFound);
                _counterOutputUnchanged = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_COUNT_OUTPUT_UNCHANGED, "", ref somethingNotFound);
                _counterOutputNew = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_COUNT_OUTPUT_NEW, "", ref somethingNotFound);
                _counterOutputSCD1Update = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_COUNT_OUTPUT_SCD1UPDATE, "", ref somethingNotFound);
                _counterOutputSCD2Expired = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_COUNT_OUTPUT_SCD2EXPIRED, "", ref somethingNotFound);
                _counterOutputInvalidInput = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_COUNT_OUTPUT_INVALIDINPUT, "", ref somethingNotFound);

                // These lists of unused SCD column type values are read now, before
                // ReinitializeMetaData, and applied to the output lists only after it.
                string unusedNew = SSISUtility.CustomProperty.Load(_componentMetaData, "New Output Column Types Unused", "", ref somethingNotFound);
                string unusedUnchanged = SSISUtility.CustomProperty.Load(_componentMetaData, "Unchanged Output Column Types Unused", "", ref somethingNotFound);
                string unusedSCD1Updated = SSISUtility.CustomProperty.Load(_componentMetaData, "SCD1 Updated Output Column Types Unused", "", ref somethingNotFound);
                string unusedSCD2Expired = SSISUtility.CustomProperty.Load(_componentMetaData, "SCD2 Expired Output Column Types Unused", "", ref somethingNotFound);
                string unusedInvalidInput = SSISUtility.CustomProperty.Load(_componentMetaData, "Invalid Input Output Column Types Unused", "", ref somethingNotFound);

                #endregion GetMetaData

                // The validation status is cleared and marked dirty before metadata is
                // reinitialized from the lists built above.
                ValidationStatusReset();
                ValidationStatusSet(DTSValidationStatus.VS_ISDIRTY);
                ReinitializeMetaData(variableDispenser);

                #region Proceess Unused Columns Lists
                // Entries are '|'-separated SCD column type values. Each New output column is
                // matched by name to an Existing Dimension definition, and if that definition's
                // SCDColumnTypeValue.ToString() is in the list, IsWantedOnOutput becomes false.
                // For example, with 'A|B', a column whose definition prints 'B' is switched off,
                // while unmatched names are left alone.
                if (unusedNew.Length > 0  &&  somethingNotFound == false)
                {
                    try
                    {
                        List<string> scdColumnTypeValuesUnused = new List<string>(unusedNew.Split(new char[] { '|', }));
                        foreach (OutputColumnDefinition ocd in _outputColumnDefinitionList_New)
                        {
                            InputColumnDefinition icd = _inputColumnDefinitions.GetItemByExistingDimension(ocd.Name);
                            if (icd != null  &&  scdColumnTypeValuesUnused.Contains(icd.SCDColumnTypeValue.ToString()))
                            {
                                ocd.IsWantedOnOutput = false;
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        throw new ApplicationException("Unable to upgrade New output unused column metadata: " + ex.Message, ex);
                    }
                }

                // The same rule is applied to the Unchanged output list.
                if (unusedUnchanged.Length > 0  &&  somethingNotFound == false)
                {
                    try
                    {
                        List<string> scdColumnTypeValuesUnused = new List<string>(unusedUnchanged.Split(new char[] { '|', }));
                        foreach (OutputColumnDefinition ocd in _outputColumnDefinitionList_Unchanged)
                        {
                            InputColumnDefinition icd = _inputColumnDefinitions.GetItemByExistingDimension(ocd.Name);
                            if (icd != null  &&  scdColumnTypeValuesUnused.Contains(icd.SCDColumnTypeValue.ToString()))
                            {
                                ocd.IsWantedOnOutput = false;
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        throw new ApplicationException("Unable to upgrade Unchanged output unused column metadata: " + ex.Message, ex);
                    }
                }

                // The same rule is applied to the Updated SCD1 output list.
                if (unusedSCD1Updated.Length > 0  &&  somethingNotFound == false)
                {
                    try
                    {
                        List<string> scdColumnTypeValuesUnused = new List<string>(unusedSCD1Updated.Split(new char[] { '|', }));
                        foreach (OutputColumnDefinition ocd in _outputColumnDefinitionList_UpdatedSCD1)
                        {
                            InputColumnDefinition icd = _inputColumnDefinitions.GetItemByExistingDimension(ocd.Name);
                            if (icd != null  &&  scdColumnTypeValuesUnused.Contains(icd.SCDColumnTypeValue.ToString()))
                            {
                                ocd.IsWantedOnOutput = false;
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        throw new ApplicationException("Unable to upgrade SCD1 Updated output unused column metadata: " + ex.Message, ex);
                    }
                }

                // The same rule is applied to the Expired SCD2 output list.
                if (unusedSCD2Expired.Length > 0  &&  somethingNotFound == false)
                {
                    try
                    {
                        List<string> scdColumnTypeValuesUnused = new List<string>(unusedSCD2Expired.Split(new char[] { '|', }));
                        foreach (OutputColumnDefinition ocd in _outputColumnDefinitionList_ExpiredSCD2)
                        {
                            InputColumnDefinition icd = _inputColumnDefinitions.GetItemByExistingDimension(ocd.Name);
                            if (icd != null  &&  scdColumnTypeValuesUnused.Contains(icd.SCDColumnTypeValue.ToString()))
                            {
                                ocd.IsWantedOnOutput = false;
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        throw new ApplicationException("Unable to upgrade SCD2 Expired output unused column metadata: " + ex.Message, ex);
                    }
                }

                // The same rule is applied to the Invalid Input output list, and any failure is
                // rethrown with that output named.
                if (unusedInvalidInput.Length > 0  &&  somethingNotFound == false)
                {
                    try
                    {
                        List<string> scdColumnTypeValuesUnused = new List<string>(unusedInvalidInput.Split(new char[] { '|', }));
                        foreach (OutputColumnDefinition ocd in _outputColumnDefinitionList_InvalidInput)
                        {
                            InputColumnDefinition icd = _inputColumnDefinitions.GetItemByExistingDimension(ocd.Name);
                            if (icd != null  &&  scdColumnTypeValuesUnused.Contains(icd.SCDColumnTypeValue.ToString()))
                            {
                                ocd.IsWantedOnOutput = false;
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        throw new ApplicationException("Unable to upgrade Invalid Input output unused column metadata: " + ex.Message, ex);
                    }
                }
                #endregion Proceess Unused Columns Lists

                // Final pass for this block: reset the status, mark it dirty, reinitialize, then
                // validate with the updated definitions.
                ValidationStatusReset();
                ValidationStatusSet(DTSValidationStatus.VS_ISDIRTY);
                ReinitializeMetaData(variableDispenser);
                Validate(variableDispenser);
            }

            // Creates the statistics lineage property, loads it back, appends one definition for
            // each statistics special column and saves the list.
            if (fromVersion<=6)
            {
                // Upgrade from beta as-of version 2008.3.15.0.0.34474
                
                bool somethingNotThere = false;

                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_LINEAGE_STATISTICS_OUT, new OutputColumnDefinitionList(SCDColumnTypeGroup.None, OutputColumnDefinitionList.ActionIfNotAttachedType.NoAction), "", true, SSISUtility.CustomProperty.CPEx.Log);

                // somethingNotThere is local to this block, and the loaded value is cast to
                // OutputColumnDefinitionList before columns are appended to it.
                OutputColumnDefinitionList unifiedStatisticsOutput = (OutputColumnDefinitionList)SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_STATISTICS_OUT, new OutputColumnDefinitionList(SCDColumnTypeGroup.None, OutputColumnDefinitionList.ActionIfNotAttachedType.NoAction), ref somethingNotThere);
                foreach (OutputSpecialColumn osc in OutputSpecialColumn.GetColumns(Output_Type.Statistics))
                {
                    OutputColumnDefinition ocd = new OutputColumnDefinition(osc);
                    ocd.IsWantedOnOutput = false;   // Default this off because the performance hit may be significant
                    unifiedStatisticsOutput.Add(ocd);
                }
                // Saving writes the appended statistics columns back into the property.
                SSISUtility.CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_STATISTICS_OUT, unifiedStatisticsOutput);
            }
            
            // Rebuilds the SCD2 date handler from the older separate date properties, removes
            // those properties, and lets the handler save its own.
            if (fromVersion <= 7)
            {
                bool somethingNotThere = false;

                // Upgrade to SCD2 Date Handling v. 2008.5.5.1, which was installed simultaneously with v. 2008.3.15.0.0.34474
                _scd2DateHandler = new SCD2DateHandler();

                // The variable name must be read before the property is removed on the next line.
                _scd2DateHandler.NowVariableName = SSISUtility.CustomProperty.Load(_componentMetaData, "SCD2 Today Variable", "", ref somethingNotThere);
                SSISUtility.CustomProperty.Remove(_componentMetaData, "SCD2 Today Variable");

                // Gap granularity is fixed at Day, and the old handling code picks the gap offset.
                // A missing property defaults to 1, and any value other than 0, 1 or 2 falls back
                // to the same offset as 1.
                _scd2DateHandler.GapGranularityUnit = SCD2DateHandler.GapGranularityUnitType.Day;
                int iVal = SSISUtility.CustomProperty.Load(_componentMetaData, "SCD2 Handling", 1, ref somethingNotThere);
                switch (iVal)
                {
                    case 0:
                        _scd2DateHandler.GapOffset = SCD2DateHandler.GapOffsetType.Old_Ends_Two_Units_Ago_New_Starts_One_Unit_Ago;
                        break;
                    case 1:
                        _scd2DateHandler.GapOffset = SCD2DateHandler.GapOffsetType.Old_Ends_One_Unit_Ago_New_Starts_Now;
                        break;
                    case 2:
                        _scd2DateHandler.GapOffset = SCD2DateHandler.GapOffsetType.Old_Ends_Now_New_Starts_One_Unit_From_Now;
                        break;
                    default:
                        _scd2DateHandler.GapOffset = SCD2DateHandler.GapOffsetType.Old_Ends_One_Unit_Ago_New_Starts_Now;
                        break;
                }
                SSISUtility.CustomProperty.Remove(_componentMetaData, "SCD2 Handling");
                
                // Code 0, a missing property and any unknown value all select the DateTime maximum
                // setting. Code 3 also loads an explicit expiry date, defaulting to
                // DateTime.MaxValue, which must happen before that property is removed below.
                iVal = SSISUtility.CustomProperty.Load(_componentMetaData, "SCD2 Bound Expiry", 0, ref somethingNotThere);
                switch (iVal)
                {
                    case 0:
                        _scd2DateHandler.DesiredExpirySettingForCurrentRecord = SCD2DateHandler.DesiredExpirySettingForCurrentRecordType.MS_SQL_DateTime_Max;
                        break;
                    case 1:
                        _scd2DateHandler.DesiredExpirySettingForCurrentRecord = SCD2DateHandler.DesiredExpirySettingForCurrentRecordType.MS_SQL_SmallDateTime_Max;
                        break;
                    case 2:
                        _scd2DateHandler.DesiredExpirySettingForCurrentRecord = SCD2DateHandler.DesiredExpirySettingForCurrentRecordType.Null_Value;
                        break;
                    case 3:
                        _scd2DateHandler.DesiredExpirySettingForCurrentRecord = SCD2DateHandler.DesiredExpirySettingForCurrentRecordType.Specified_Date;
                        _scd2DateHandler.SpecifiedExpiryDateForCurrentRecords = SSISUtility.CustomProperty.Load(_componentMetaData, "SCD2 Explicit Expiry Date", DateTime.MaxValue, ref somethingNotThere);
                        break;
                    default:
                        _scd2DateHandler.DesiredExpirySettingForCurrentRecord = SCD2DateHandler.DesiredExpirySettingForCurrentRecordType.MS_SQL_DateTime_Max;
                        break;
                }

                // All old bound and explicit date properties are removed whatever code was found,
                // including the effective-date ones, which are not read here.
                SSISUtility.CustomProperty.Remove(_componentMetaData, "SCD2 Bound Effective");
                
                SSISUtility.CustomProperty.Remove(_componentMetaData, "SCD2 Bound Expiry");
                SSISUtility.CustomProperty.Remove(_componentMetaData, "SCD2 Explicit Effective Date");
                SSISUtility.CustomProperty.Remove(_componentMetaData, "SCD2 Explicit Expiry Date");

                // The rebuilt handler writes its settings to the metadata.
                _scd2DateHandler.SaveProperties(_componentMetaData);
            }


            if (fromVersion <= 8)
            {
                // Upgrade from beta as-of version 2008.5.30
                // Renamed output "Expired SCD2" to "Expired SCD2 with SCD1 Changes", and renamed its corresponding property
                foreach (IDTSOutput100 output in _componentMetaData.OutputCollection)
                {
                    // Only the first output with the old name is renamed; the break stops the loop
                    // there. If no output has that name, nothing changes.
                    if (output.Name == "Expired SCD2")
                    {
                        output.Name = "Expired SCD2 with SCD1 Changes";
                        break;
                    }
                }
                
                // We don't want to change the name (and thus "type") of the PROPNAME_LINEAGE_EXPIREDSCD2_OUT
                // property, as there may be a lot of column assignments upstream of it would be a pain to
                // rebind, especially if they used this for reject handling.
            }


            // Replaces the input list and all nine output lists with versions rebuilt from their
            // stored values, then saves every list back to its property.
            if (fromVersion <= 9)
            {
                // Upgrade from 2008.7.15/2008.07.22/2008.08.04 beta

                // Something not found will always by "true" here because we offer no strategy to divine default values from SCD column types, so we can just ignore this
                somethingNotFound = false;

                // The new input list is saved, together with the output lists, at the end of this
                // block.
                _inputColumnDefinitions = UpgradeInputColumnDefinitions();

                // Unchanged Output
                string mapping = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_UNCHANGED_OUT, "", ref somethingNotFound);
                // Each output property is loaded as its stored string and passed to
                // UpgradeOutputDefinitions with the column group and unattached-column action
                // given on that line.
                _outputColumnDefinitionList_Unchanged = UpgradeOutputDefinitions(mapping, SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.NoAction);

                // New Output
                mapping = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_NEW_OUT, "", ref somethingNotFound);
                _outputColumnDefinitionList_New = UpgradeOutputDefinitions(mapping, SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportError);

                // Deleted Output
                mapping = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_DELETED_OUT, "", ref somethingNotFound);
                _outputColumnDefinitionList_Deleted = UpgradeOutputDefinitions(mapping, SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportError);

                // Updated SCD1 Output
                mapping = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_UPDATEDSCD1_OUT, "", ref somethingNotFound);
                _outputColumnDefinitionList_UpdatedSCD1 = UpgradeOutputDefinitions(mapping, SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportError);

                // Expired SCD2 Output
                mapping = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_EXPIREDSCD2_OUT, "", ref somethingNotFound);
                _outputColumnDefinitionList_ExpiredSCD2 = UpgradeOutputDefinitions(mapping, SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportError);

                // New SCD2 Output
                mapping = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_NEWSCD2_OUT, "", ref somethingNotFound);
                _outputColumnDefinitionList_NewSCD2 = UpgradeOutputDefinitions(mapping, SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportError);

                // Invalid Input Output
                mapping = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_INVALIDINPUT_OUT, "", ref somethingNotFound);
                _outputColumnDefinitionList_InvalidInput = UpgradeOutputDefinitions(mapping, SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportWarning);

                // Auditing Output
                mapping = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_AUDIT_OUT, "", ref somethingNotFound);
                _outputColumnDefinitionList_Audit = UpgradeOutputDefinitions(mapping, SCDColumnTypeGroup.Auditing, OutputColumnDefinitionList.ActionIfNotAttachedType.NoAction);

                // Statistics Output
                mapping = SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_STATISTICS_OUT, "", ref somethingNotFound);
                _outputColumnDefinitionList_Statistics = this.UpgradeOutputDefinitions(mapping, SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.NoAction);
                
                // Save all the properties that contain a DimensionOutputColumnDefinitionList or DimensionInputColumnDefinitionList
                SSISUtility.CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_EXISTINGDIMENSION, _inputColumnDefinitions);
                
                // These saves, with the input list saved just above, write the rebuilt lists back
                // over the values loaded earlier in this block.
                SSISUtility.CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_UNCHANGED_OUT, _outputColumnDefinitionList_Unchanged);
                SSISUtility.CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_NEW_OUT, _outputColumnDefinitionList_New);
                SSISUtility.CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_DELETED_OUT, _outputColumnDefinitionList_Deleted);
                SSISUtility.CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_UPDATEDSCD1_OUT, _outputColumnDefinitionList_UpdatedSCD1);
                SSISUtility.CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_EXPIREDSCD2_OUT, _outputColumnDefinitionList_ExpiredSCD2);
                SSISUtility.CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_NEWSCD2_OUT, _outputColumnDefinitionList_NewSCD2);
                SSISUtility.CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_INVALIDINPUT_OUT, _outputColumnDefinitionList_InvalidInput);
                SSISUtility.CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_AUDIT_OUT, _outputColumnDefinitionList_Audit);
                SSISUtility.CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_STATISTICS_OUT, _outputColumnDefinitionList_Statistics);
            }

            // Sets millisecond precision to 3, then converts the Source System and Special Members
            // lineage lists from integers to '#'-prefixed strings.
            if (fromVersion <= 10)
            {
                // Upgrade to support milliseconds on the 2008.7.14 or 2008.12.14 beta
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_SCD2_DATE_MILLISECOND_PRECISION, 3, "The precision level of milliseconds that are used in the source / existing dimension data");
                // The explicit Save after Create makes the property hold 3.
                SSISUtility.CustomProperty.Save(_componentMetaData, PROPNAME_SCD2_DATE_MILLISECOND_PRECISION, 3);
                // Upgrade to support string special members still from the 2008.7.14 beta
                bool foundSourceSystem = false;
                // Each integer lineage becomes a string with a '#' prefix, so 57 becomes '#57'.
                // The Load default is an empty list, which converts to an empty string list.
                List<int> sourceSystemSpecialMembersMapping = (List<int>)SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_SOURCESYSTEM, new List<int>(), ref foundSourceSystem);
                List<string> newSpecialMemberList = new List<string>();
                foreach (int ssLin in sourceSystemSpecialMembersMapping)
                {
                    newSpecialMemberList.Add(String.Format("#{0}", ssLin.ToString()));
                }
                SSISUtility.CustomProperty.Save(_componentMetaData,PROPNAME_LINEAGE_SOURCESYSTEM, newSpecialMemberList);

                // The same flag variable is reused for this load, and the same '#' conversion is
                // applied to the Special Members lineages.
                List<int> specialMembersMapping = (List<int>)SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_SPECIALMEMBERS, new List<int>(), ref foundSourceSystem);
                List<string> newSpecialMembersInputList = new List<string>();
                foreach (int smLin in specialMembersMapping)
                {
                    newSpecialMembersInputList.Add(String.Format("#{0}", smLin.ToString()));
                }
                SSISUtility.CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_SPECIALMEMBERS, newSpecialMembersInputList);
            }
            if (fromVersion <= 11)
            {
                // Upgrade to 2009.7.15
                bool somethingNotThere = false;
                // Each definition list property is loaded as its typed list and saved straight
                // back, with an empty list of the matching group and action as the Load default.
                // The values are not changed, only written again through Save.
                SSISUtility.CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_EXISTINGDIMENSION, (InputColumnDefinitionList)SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_EXISTINGDIMENSION, new InputColumnDefinitionList(), ref somethingNotThere));
                
                SSISUtility.CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_UNCHANGED_OUT, (OutputColumnDefinitionList)SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_UNCHANGED_OUT, new OutputColumnDefinitionList(SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.NoAction), ref somethingNotThere));
                SSISUtility.CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_NEW_OUT, (OutputColumnDefinitionList)SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_NEW_OUT, new OutputColumnDefinitionList(SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportError), ref somethingNotThere));
                SSISUtility.CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_DELETED_OUT, (OutputColumnDefinitionList)SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_DELETED_OUT, new OutputColumnDefinitionList(SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportError), ref somethingNotThere));
                SSISUtility.CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_UPDATEDSCD1_OUT, (OutputColumnDefinitionList)SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_UPDATEDSCD1_OUT, new OutputColumnDefinitionList(SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportError), ref somethingNotThere));
                SSISUtility.CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_EXPIREDSCD2_OUT, (OutputColumnDefinitionList)SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_EXPIREDSCD2_OUT, new OutputColumnDefinitionList(SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportError), ref somethingNotThere));
                SSISUtility.CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_NEWSCD2_OUT, (OutputColumnDefinitionList)SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_NEWSCD2_OUT, new OutputColumnDefinitionList(SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportError), ref somethingNotThere));
                SSISUtility.CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_INVALIDINPUT_OUT, (OutputColumnDefinitionList)SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_INVALIDINPUT_OUT, new OutputColumnDefinitionList(SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportWarning), ref somethingNotThere));
                SSISUtility.CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_AUDIT_OUT, (OutputColumnDefinitionList)SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_AUDIT_OUT, new OutputColumnDefinitionList(SCDColumnTypeGroup.Auditing, OutputColumnDefinitionList.ActionIfNotAttachedType.NoAction), ref somethingNotThere));
                SSISUtility.CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_STATISTICS_OUT, (OutputColumnDefinitionList)SSISUtility.CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_STATISTICS_OUT, new OutputColumnDefinitionList(SCDColumnTypeGroup.None, OutputColumnDefinitionList.ActionIfNotAttachedType.NoAction), ref somethingNotThere));
            }
            if (fromVersion <= 12)
            {
                // In 2010.07.28, I needed a stateful yes/no flag about the data being optimized.
                // Even though it presently is stateless, I thought it would be wise to store it.
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_MEMORY_OPTIMIZED, false, "Use the memory optimized model for sorted inputs");
            }
            // Created as false, matching the property description's choice of not using SqlGuid
            // for GUID keys until it is changed.
            if (fromVersion <= 13)
            {
                // Optimized Dimension Merge: Treat GUIDs as SQLGuids as of 2010.08.04. Earlier refrained.
                SSISUtility.CustomProperty.Create(_componentMetaData, PROPNAME_TREAT_GUIDS_AS_SQLGUIDS, false, "When guids are used as keys, use the SqlGuid type to match the sorting from sql server");
            }
        }
    }
}
