using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using SSISUtility;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    /// <summary>
    /// The configuration's life cycle on the component metadata: properties created, read and
    /// saved, metadata rebuilt from the inputs, and the validation summary.
    /// </summary>
    public partial class DimensionMergeSCDConfiguration
    {
        internal const string PROPNAME_LINEAGE_EXISTINGDIMENSION = "Existing Dimension Columns";
        internal const string PROPNAME_LINEAGE_SOURCESYSTEM = "Source System Columns Mapped";
        internal const string PROPNAME_LINEAGE_SPECIALMEMBERS = "Special Members Columns Mapped";
        internal const string PROPNAME_LINEAGE_UNCHANGED_OUT = "Unchanged Output Columns";
        internal const string PROPNAME_LINEAGE_NEW_OUT = "New Output Columns";
        internal const string PROPNAME_LINEAGE_DELETED_OUT = "Deleted Output Columns";
        internal const string PROPNAME_LINEAGE_UPDATEDSCD1_OUT = "Updated SCD1 Output Columns";
        internal const string PROPNAME_LINEAGE_EXPIREDSCD2_OUT = "Expired SCD2 Output Columns";
        internal const string PROPNAME_LINEAGE_NEWSCD2_OUT = "New SCD2 Output Columns";
        internal const string PROPNAME_LINEAGE_INVALIDINPUT_OUT = "Invalid Input Output Columns";
        internal const string PROPNAME_LINEAGE_AUDIT_OUT = "Auditing Output Columns";
        internal const string PROPNAME_LINEAGE_STATISTICS_OUT = "Statistics Output Columns";
        internal const string PROPNAME_COUNT_INPUT_EXISTINGDIMENSION = "Counter Existing Dimension Input";
        internal const string PROPNAME_COUNT_INPUT_SOURCESYSTEM = "Counter Source System Input";
        internal const string PROPNAME_COUNT_INPUT_SPECIALMEMBERS = "Counter Special Members Input";
        internal const string PROPNAME_COUNT_OUTPUT_UNCHANGED = "Counter Unchanged Output";
        internal const string PROPNAME_COUNT_OUTPUT_NEW = "Counter New Output";
        internal const string PROPNAME_COUNT_OUTPUT_DELETED = "Counter Deleted Output";
        internal const string PROPNAME_COUNT_OUTPUT_SCD1UPDATE = "Counter Updated SCD1 Output";
        internal const string PROPNAME_COUNT_OUTPUT_SCD2EXPIRED = "Counter Expired SCD2 Output";
        internal const string PROPNAME_COUNT_OUTPUT_SCD2NEW = "Counter New SCD2 Output";
        internal const string PROPNAME_COUNT_OUTPUT_INVALIDINPUT = "Counter Invalid Input Output";
        internal const string PROPNAME_NUMPROCS = "Number of Processing Threads";
        internal const string PROPNAME_HASHING_ALGORITHM = "Hashing Algorithm";
        internal const string PROPNAME_SCD2CURRENT_MEMBER_STRING_TRUE = "SCD2 Current Member String True";
        internal const string PROPNAME_SCD2CURRENT_MEMBER_STRING_FALSE = "SCD2 Current Member String False";
        internal const string PROPNAME_SCD2CURRENT_MEMBER_INTEGER_TRUE = "SCD2 Current Member Integer True";
        internal const string PROPNAME_SCD2CURRENT_MEMBER_INTEGER_FALSE = "SCD2 Current Member Integer False";
        internal const string PROPNAME_INFERRED_MEMBER_STRING_TRUE = "Inferred Member String True";
        internal const string PROPNAME_INFERRED_MEMBER_STRING_FALSE = "Inferred Member String False";
        internal const string PROPNAME_INFERRED_MEMBER_INTEGER_TRUE = "Inferred Member Integer True";
        internal const string PROPNAME_INFERRED_MEMBER_INTEGER_FALSE = "Inferred Member Integer False";
        internal const string PROPNAME_SUPPRESSWARNING_UNSPECIFIEDSK = "Suppress Warning Unspecified Surrogate Key";
        internal const string PROPNAME_SUPPRESSWARNING_SORTOPTIMIZED = "Suppress Warning Sort Optimizing";
        internal const string PROPNAME_SUPPRESSWARNING_SKOPTIMIZED = "Suppress Warning Surrogate Key Optimizing";
        internal const string PROPNAME_DEBUG_MESSAGES = "Debug Messages";
        internal const string PROPNAME_DEBUG_DISABLE_THREADING = "Debug Disable Threading";
        internal const string PROPNAME_LASTWINDOWSIZE = "Last Window Size";
        internal const string PROPNAME_SCD2_DATE_MILLISECOND_PRECISION = "SCD2 Date Millisecond Precision";
        internal const string PROPNAME_MEMORY_OPTIMIZED = "Memory Optimized";
        internal const string PROPNAME_TREAT_GUIDS_AS_SQLGUIDS = "Treat Guids As SqlGuids";
        internal const string PROPNAME_PROCESSING_TIMEOUT = "Processing Timeout";

        private List<int> _lastSourceSystemInputLineages;
        private List<int> _lastSpecialMembersInputLineages;
        private DTSValidationStatus _lastValidationStatus;

        public DimensionMergeSCDConfiguration(IDTSComponentMetaData100 componentMetaData)
        {
            _componentMetaData = componentMetaData;
            _inputColumnDefinitions = new InputColumnDefinitionList();
            _lastSourceSystemInputLineages = new List<int>();
            _lastSpecialMembersInputLineages = new List<int>();
            _outputColumnDefinitionList_Unchanged = new OutputColumnDefinitionList(SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.NoAction);
            _outputColumnDefinitionList_New = new OutputColumnDefinitionList(SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportError);
            _outputColumnDefinitionList_Deleted = new OutputColumnDefinitionList(SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportWarning);
            _outputColumnDefinitionList_UpdatedSCD1 = new OutputColumnDefinitionList(SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportError);
            _outputColumnDefinitionList_ExpiredSCD2 = new OutputColumnDefinitionList(SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportError);
            _outputColumnDefinitionList_NewSCD2 = new OutputColumnDefinitionList(SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportWarning);
            _outputColumnDefinitionList_InvalidInput = new OutputColumnDefinitionList(SCDColumnTypeGroup.Used, OutputColumnDefinitionList.ActionIfNotAttachedType.ReportWarning);
            _outputColumnDefinitionList_Audit = new OutputColumnDefinitionList(SCDColumnTypeGroup.Auditing, OutputColumnDefinitionList.ActionIfNotAttachedType.NoAction);
            _outputColumnDefinitionList_Statistics = new OutputColumnDefinitionList(SCDColumnTypeGroup.None, OutputColumnDefinitionList.ActionIfNotAttachedType.NoAction);
            _scd2DateHandler = new SCD2DateHandler();
            _surrogateKeyHandler = new SurrogateKeyHandler();
            _validationWarningsOrErrors = new List<WarningOrError>();
            _debugMessageTypes = new List<DebugMessageType>();
            _scd2CurrentMemberStringTrue = "Y";
            _scd2CurrentMemberStringFalse = "N";
            _scd2CurrentMemberIntegerTrue = 1;
            _scd2CurrentMemberIntegerFalse = 0;
            _inferredMemberStringTrue = "Y";
            _inferredMemberStringFalse = "N";
            _inferredMemberIntegerTrue = 1;
            _inferredMemberIntegerFalse = 0;
            _lastValidationStatus = DTSValidationStatus.VS_ISVALID;
            // Until the editor has been resized once, it opens at its minimum size.
            _lastWindowSize = new System.Drawing.Size(882, 713);
        }

        /// <summary>The three inputs, every output, and all properties at their defaults.</summary>
        internal void ProvideComponentProperties()
        {
            DefineAnInput(Input_Type.Existing_Dimension);
            DefineAnInput(Input_Type.Source_System);
            DefineAnInput(Input_Type.Special_Members);
            foreach (Output_Type outputType in Enum.GetValues(typeof(Output_Type)))
            {
                if (outputType != Output_Type.Statistics)
                    DefineAnOutput(outputType);
            }
            FindInputsAndOutputs();
            SaveProperties();
        }

        private void FindInputsAndOutputs()
        {
            _input_ExistingDimension = RetrieveAnInputByType(Input_Type.Existing_Dimension);
            _input_SourceSystem = RetrieveAnInputByType(Input_Type.Source_System);
            _input_SpecialMembers = RetrieveAnInputByType(Input_Type.Special_Members);
            _output_Unchanged = RetrieveAnOutputByType(Output_Type.Unchanged);
            _output_New = RetrieveAnOutputByType(Output_Type.New);
            _output_Deleted = RetrieveAnOutputByType(Output_Type.Deleted);
            _output_UpdatedSCD1 = RetrieveAnOutputByType(Output_Type.Updated_SCD1);
            _output_ExpiredSCD2 = RetrieveAnOutputByType(Output_Type.Expired_SCD2_with_SCD1_Changes);
            _output_NewSCD2 = RetrieveAnOutputByType(Output_Type.New_SCD2);
            _output_InvalidInput = RetrieveAnOutputByType(Output_Type.Invalid_Input);
            _output_Auditing = RetrieveAnOutputByType(Output_Type.Auditing);
            _output_Statistics = RetrieveAnOutputByType(Output_Type.Statistics);
        }

        internal void ReadProperties(Microsoft.SqlServer.Dts.Runtime.Variables variables)
        {
            ReadProperties();
        }

        internal void ReadProperties(IDTSVariableDispenser100 variableDispenser)
        {
            ReadProperties();
        }

        /// <summary>Reads every setting from the component's custom properties; a missing one keeps its default.</summary>
        private void ReadProperties()
        {
            bool notFound = false;
            FindInputsAndOutputs();

            _inputColumnDefinitions = CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_EXISTINGDIMENSION, new InputColumnDefinitionList(), ref notFound);
            _lastSourceSystemInputLineages = CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_SOURCESYSTEM, new List<int>(), ref notFound);
            _lastSpecialMembersInputLineages = CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_SPECIALMEMBERS, new List<int>(), ref notFound);
            _outputColumnDefinitionList_Unchanged = CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_UNCHANGED_OUT, _outputColumnDefinitionList_Unchanged, ref notFound);
            _outputColumnDefinitionList_New = CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_NEW_OUT, _outputColumnDefinitionList_New, ref notFound);
            _outputColumnDefinitionList_Deleted = CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_DELETED_OUT, _outputColumnDefinitionList_Deleted, ref notFound);
            _outputColumnDefinitionList_UpdatedSCD1 = CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_UPDATEDSCD1_OUT, _outputColumnDefinitionList_UpdatedSCD1, ref notFound);
            _outputColumnDefinitionList_ExpiredSCD2 = CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_EXPIREDSCD2_OUT, _outputColumnDefinitionList_ExpiredSCD2, ref notFound);
            _outputColumnDefinitionList_NewSCD2 = CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_NEWSCD2_OUT, _outputColumnDefinitionList_NewSCD2, ref notFound);
            _outputColumnDefinitionList_InvalidInput = CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_INVALIDINPUT_OUT, _outputColumnDefinitionList_InvalidInput, ref notFound);
            _outputColumnDefinitionList_Audit = CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_AUDIT_OUT, _outputColumnDefinitionList_Audit, ref notFound);
            _outputColumnDefinitionList_Statistics = CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_STATISTICS_OUT, _outputColumnDefinitionList_Statistics, ref notFound);

            _counterInputExistingDimension = CustomProperty.Load(_componentMetaData, PROPNAME_COUNT_INPUT_EXISTINGDIMENSION, "", ref notFound);
            _counterInputSourceSystem = CustomProperty.Load(_componentMetaData, PROPNAME_COUNT_INPUT_SOURCESYSTEM, "", ref notFound);
            _counterInputSpecialMembers = CustomProperty.Load(_componentMetaData, PROPNAME_COUNT_INPUT_SPECIALMEMBERS, "", ref notFound);
            _counterOutputUnchanged = CustomProperty.Load(_componentMetaData, PROPNAME_COUNT_OUTPUT_UNCHANGED, "", ref notFound);
            _counterOutputNew = CustomProperty.Load(_componentMetaData, PROPNAME_COUNT_OUTPUT_NEW, "", ref notFound);
            _counterOutputDeleted = CustomProperty.Load(_componentMetaData, PROPNAME_COUNT_OUTPUT_DELETED, "", ref notFound);
            _counterOutputSCD1Update = CustomProperty.Load(_componentMetaData, PROPNAME_COUNT_OUTPUT_SCD1UPDATE, "", ref notFound);
            _counterOutputSCD2Expired = CustomProperty.Load(_componentMetaData, PROPNAME_COUNT_OUTPUT_SCD2EXPIRED, "", ref notFound);
            _counterOutputSCD2New = CustomProperty.Load(_componentMetaData, PROPNAME_COUNT_OUTPUT_SCD2NEW, "", ref notFound);
            _counterOutputInvalidInput = CustomProperty.Load(_componentMetaData, PROPNAME_COUNT_OUTPUT_INVALIDINPUT, "", ref notFound);

            _numProcessingThreads = CustomProperty.Load(_componentMetaData, PROPNAME_NUMPROCS, 0, ref notFound);
            _hashingAlgorithm = (Hashing.HashAlgorithm)CustomProperty.Load(_componentMetaData, PROPNAME_HASHING_ALGORITHM, (int)Hashing.HashAlgorithm.None, ref notFound);
            _scd2CurrentMemberStringTrue = CustomProperty.Load(_componentMetaData, PROPNAME_SCD2CURRENT_MEMBER_STRING_TRUE, _scd2CurrentMemberStringTrue, ref notFound);
            _scd2CurrentMemberStringFalse = CustomProperty.Load(_componentMetaData, PROPNAME_SCD2CURRENT_MEMBER_STRING_FALSE, _scd2CurrentMemberStringFalse, ref notFound);
            _scd2CurrentMemberIntegerTrue = CustomProperty.Load(_componentMetaData, PROPNAME_SCD2CURRENT_MEMBER_INTEGER_TRUE, _scd2CurrentMemberIntegerTrue, ref notFound);
            _scd2CurrentMemberIntegerFalse = CustomProperty.Load(_componentMetaData, PROPNAME_SCD2CURRENT_MEMBER_INTEGER_FALSE, _scd2CurrentMemberIntegerFalse, ref notFound);
            _inferredMemberStringTrue = CustomProperty.Load(_componentMetaData, PROPNAME_INFERRED_MEMBER_STRING_TRUE, _inferredMemberStringTrue, ref notFound);
            _inferredMemberStringFalse = CustomProperty.Load(_componentMetaData, PROPNAME_INFERRED_MEMBER_STRING_FALSE, _inferredMemberStringFalse, ref notFound);
            _inferredMemberIntegerTrue = CustomProperty.Load(_componentMetaData, PROPNAME_INFERRED_MEMBER_INTEGER_TRUE, _inferredMemberIntegerTrue, ref notFound);
            _inferredMemberIntegerFalse = CustomProperty.Load(_componentMetaData, PROPNAME_INFERRED_MEMBER_INTEGER_FALSE, _inferredMemberIntegerFalse, ref notFound);
            _suppressWarningForUnspecifiedSK = CustomProperty.Load(_componentMetaData, PROPNAME_SUPPRESSWARNING_UNSPECIFIEDSK, false, ref notFound);
            _suppressWarningForSortOptimizing = CustomProperty.Load(_componentMetaData, PROPNAME_SUPPRESSWARNING_SORTOPTIMIZED, false, ref notFound);
            _suppressWarningForSKOptimizing = CustomProperty.Load(_componentMetaData, PROPNAME_SUPPRESSWARNING_SKOPTIMIZED, false, ref notFound);
            _debugDisableThreading = CustomProperty.Load(_componentMetaData, PROPNAME_DEBUG_DISABLE_THREADING, false, ref notFound);
            _lastWindowSize = CustomProperty.Load(_componentMetaData, PROPNAME_LASTWINDOWSIZE, _lastWindowSize, ref notFound);
            _memoryOptimized = CustomProperty.Load(_componentMetaData, PROPNAME_MEMORY_OPTIMIZED, false, ref notFound);
            _treatGuidsAsSqlGuids = CustomProperty.Load(_componentMetaData, PROPNAME_TREAT_GUIDS_AS_SQLGUIDS, false, ref notFound);
            _processingTimeout = CustomProperty.Load(_componentMetaData, PROPNAME_PROCESSING_TIMEOUT, 0, ref notFound);

            string debugMessages = CustomProperty.Load(_componentMetaData, PROPNAME_DEBUG_MESSAGES, "", ref notFound);
            _debugMessageTypes = new List<DebugMessageType>();
            foreach (string messageType in debugMessages.Split(new[] { '|' }, StringSplitOptions.RemoveEmptyEntries))
            {
                DebugMessageType parsed;
                if (Enum.TryParse(messageType, out parsed) && !_debugMessageTypes.Contains(parsed))
                    _debugMessageTypes.Add(parsed);
            }

            _scd2DateHandler = new SCD2DateHandler();
            _scd2DateHandler.ReadProperties(_componentMetaData, ref notFound);
            _surrogateKeyHandler = new SurrogateKeyHandler();
            _surrogateKeyHandler.ReadProperties(_componentMetaData, ref notFound);
            _surrogateKeyHandler.ManageKeys = _inputColumnDefinitions.Contains(SCDColumnType.SurrogateKey);
        }

        /// <summary>The editor's Finish: applies the configuration to the metadata and stores it.</summary>
        internal void Save()
        {
            ConfigureComponent();
        }

        /// <summary>Writes every setting into the component's custom properties.</summary>
        private void SaveProperties()
        {
            CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_EXISTINGDIMENSION, _inputColumnDefinitions);
            CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_SOURCESYSTEM, _lastSourceSystemInputLineages);
            CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_SPECIALMEMBERS, _lastSpecialMembersInputLineages);
            CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_UNCHANGED_OUT, _outputColumnDefinitionList_Unchanged);
            CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_NEW_OUT, _outputColumnDefinitionList_New);
            CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_DELETED_OUT, _outputColumnDefinitionList_Deleted);
            CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_UPDATEDSCD1_OUT, _outputColumnDefinitionList_UpdatedSCD1);
            CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_EXPIREDSCD2_OUT, _outputColumnDefinitionList_ExpiredSCD2);
            CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_NEWSCD2_OUT, _outputColumnDefinitionList_NewSCD2);
            CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_INVALIDINPUT_OUT, _outputColumnDefinitionList_InvalidInput);
            CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_AUDIT_OUT, _outputColumnDefinitionList_Audit);
            CustomProperty.Save(_componentMetaData, PROPNAME_LINEAGE_STATISTICS_OUT, _outputColumnDefinitionList_Statistics);

            CustomProperty.Save(_componentMetaData, PROPNAME_COUNT_INPUT_EXISTINGDIMENSION, _counterInputExistingDimension ?? "");
            CustomProperty.Save(_componentMetaData, PROPNAME_COUNT_INPUT_SOURCESYSTEM, _counterInputSourceSystem ?? "");
            CustomProperty.Save(_componentMetaData, PROPNAME_COUNT_INPUT_SPECIALMEMBERS, _counterInputSpecialMembers ?? "");
            CustomProperty.Save(_componentMetaData, PROPNAME_COUNT_OUTPUT_UNCHANGED, _counterOutputUnchanged ?? "");
            CustomProperty.Save(_componentMetaData, PROPNAME_COUNT_OUTPUT_NEW, _counterOutputNew ?? "");
            CustomProperty.Save(_componentMetaData, PROPNAME_COUNT_OUTPUT_DELETED, _counterOutputDeleted ?? "");
            CustomProperty.Save(_componentMetaData, PROPNAME_COUNT_OUTPUT_SCD1UPDATE, _counterOutputSCD1Update ?? "");
            CustomProperty.Save(_componentMetaData, PROPNAME_COUNT_OUTPUT_SCD2EXPIRED, _counterOutputSCD2Expired ?? "");
            CustomProperty.Save(_componentMetaData, PROPNAME_COUNT_OUTPUT_SCD2NEW, _counterOutputSCD2New ?? "");
            CustomProperty.Save(_componentMetaData, PROPNAME_COUNT_OUTPUT_INVALIDINPUT, _counterOutputInvalidInput ?? "");

            CustomProperty.Save(_componentMetaData, PROPNAME_NUMPROCS, _numProcessingThreads);
            CustomProperty.Save(_componentMetaData, PROPNAME_HASHING_ALGORITHM, (int)_hashingAlgorithm);
            CustomProperty.Save(_componentMetaData, PROPNAME_SCD2CURRENT_MEMBER_STRING_TRUE, _scd2CurrentMemberStringTrue ?? "");
            CustomProperty.Save(_componentMetaData, PROPNAME_SCD2CURRENT_MEMBER_STRING_FALSE, _scd2CurrentMemberStringFalse ?? "");
            CustomProperty.Save(_componentMetaData, PROPNAME_SCD2CURRENT_MEMBER_INTEGER_TRUE, _scd2CurrentMemberIntegerTrue);
            CustomProperty.Save(_componentMetaData, PROPNAME_SCD2CURRENT_MEMBER_INTEGER_FALSE, _scd2CurrentMemberIntegerFalse);
            CustomProperty.Save(_componentMetaData, PROPNAME_INFERRED_MEMBER_STRING_TRUE, _inferredMemberStringTrue ?? "");
            CustomProperty.Save(_componentMetaData, PROPNAME_INFERRED_MEMBER_STRING_FALSE, _inferredMemberStringFalse ?? "");
            CustomProperty.Save(_componentMetaData, PROPNAME_INFERRED_MEMBER_INTEGER_TRUE, _inferredMemberIntegerTrue);
            CustomProperty.Save(_componentMetaData, PROPNAME_INFERRED_MEMBER_INTEGER_FALSE, _inferredMemberIntegerFalse);
            CustomProperty.Save(_componentMetaData, PROPNAME_SUPPRESSWARNING_UNSPECIFIEDSK, _suppressWarningForUnspecifiedSK);
            CustomProperty.Save(_componentMetaData, PROPNAME_SUPPRESSWARNING_SORTOPTIMIZED, _suppressWarningForSortOptimizing);
            CustomProperty.Save(_componentMetaData, PROPNAME_SUPPRESSWARNING_SKOPTIMIZED, _suppressWarningForSKOptimizing);
            CustomProperty.Save(_componentMetaData, PROPNAME_DEBUG_DISABLE_THREADING, _debugDisableThreading);
            CustomProperty.Save(_componentMetaData, PROPNAME_DEBUG_MESSAGES, string.Join("|", _debugMessageTypes.Select(t => t.ToString())));
            CustomProperty.Save(_componentMetaData, PROPNAME_LASTWINDOWSIZE, _lastWindowSize);
            CustomProperty.Save(_componentMetaData, PROPNAME_MEMORY_OPTIMIZED, _memoryOptimized);
            CustomProperty.Save(_componentMetaData, PROPNAME_TREAT_GUIDS_AS_SQLGUIDS, _treatGuidsAsSqlGuids);
            CustomProperty.Save(_componentMetaData, PROPNAME_PROCESSING_TIMEOUT, _processingTimeout);
            _scd2DateHandler.SaveProperties(_componentMetaData);
            _surrogateKeyHandler.SaveProperties(_componentMetaData);
        }

        /// <summary>
        /// Rebuilds the column definitions from the existing dimension's upstream columns (kept by
        /// lineage, then by name), keeps or renews the source system and special members mappings,
        /// and then applies the result to the metadata.
        /// </summary>
        internal void ReinitializeMetaData(IDTSVariableDispenser100 variableDispenser)
        {
            FindInputsAndOutputs();
            if (_input_ExistingDimension == null)
                return;

            var rebuilt = new InputColumnDefinitionList();
            foreach (IDTSVirtualInputColumn100 column in _input_ExistingDimension.GetVirtualInput().VirtualInputColumnCollection)
            {
                InputColumnDefinition icd = _inputColumnDefinitions.GetItemByExistingDimension(column.LineageID)
                    ?? _inputColumnDefinitions.GetItemByExistingDimension(column.Name);
                if (icd == null)
                {
                    icd = new InputColumnDefinition(column.Name, column.LineageID, SCDColumnType.NotUsed, column.DataType, column.Length, column.Precision, column.Scale, column.CodePage, column.SortKeyPosition);
                }
                else
                {
                    icd.ExistingDimensionColumnName = column.Name;
                    icd.ExistingDimensionLineageID = column.LineageID;
                    icd.ExistingDimensionSortKeyPosition = column.SortKeyPosition;
                    icd.SetDataType(column.DataType, column.Length, column.Precision, column.Scale, column.CodePage);
                }
                rebuilt.Add(icd);
            }
            _inputColumnDefinitions = rebuilt;

            RemapInput(_input_SourceSystem, Input_Type.Source_System, SCDColumnTypeGroup.SourceSystemCanMapTo, _lastSourceSystemInputLineages);
            RemapInput(_input_SpecialMembers, Input_Type.Special_Members, SCDColumnTypeGroup.SpecialMembersCanMapTo, _lastSpecialMembersInputLineages);
            _surrogateKeyHandler.ManageKeys = _inputColumnDefinitions.Contains(SCDColumnType.SurrogateKey);

            ConfigureComponent();
        }

        /// <summary>
        /// Keeps mappings whose column is still upstream (by lineage, then by name). A column that
        /// has newly appeared upstream is mapped to the unmapped existing dimension column of the
        /// same name, so the user's removal of a mapping stays.
        /// </summary>
        private void RemapInput(IDTSInput100 input, Input_Type inputType, SCDColumnTypeGroup canMapTo, List<int> lastLineages)
        {
            if (input == null)
                return;
            var virtualColumns = input.GetVirtualInput().VirtualInputColumnCollection.Cast<IDTSVirtualInputColumn100>().ToList();
            foreach (InputColumnDefinition icd in _inputColumnDefinitions)
            {
                if (!icd.GetIsMapped(inputType))
                    continue;
                int lineage = inputType == Input_Type.Source_System ? icd.SourceSystemLineageID : icd.SpecialMembersLineageID;
                string name = inputType == Input_Type.Source_System ? icd.SourceSystemColumnName : icd.SpecialMembersColumnName;
                var found = virtualColumns.FirstOrDefault(c => c.LineageID == lineage) ?? virtualColumns.FirstOrDefault(c => c.Name == name);
                if (found == null || !icd.SCDColumnType.IsMemberOf(canMapTo) && icd.SCDColumnType != SCDColumnType.NotUsed)
                    Map(icd, inputType, null, -1);
                else
                    Map(icd, inputType, found.Name, found.LineageID);
            }
            foreach (var column in virtualColumns.Where(c => !lastLineages.Contains(c.LineageID)))
            {
                InputColumnDefinition icd = _inputColumnDefinitions.GetItemByExistingDimension(column.Name);
                if (icd != null && !icd.GetIsMapped(inputType))
                    Map(icd, inputType, column.Name, column.LineageID);
            }
            lastLineages.Clear();
            lastLineages.AddRange(virtualColumns.Select(c => c.LineageID));
        }

        private static void Map(InputColumnDefinition icd, Input_Type inputType, string name, int lineageID)
        {
            if (inputType == Input_Type.Source_System)
                icd.MapSourceSystemColumn(name, lineageID);
            else
                icd.MapSpecialMembersColumn(name, lineageID);
        }

        /// <summary>
        /// Applies the configuration to the metadata: the input columns read are those the
        /// definitions use or map, and each output carries its wanted columns. Saves the result.
        /// </summary>
        internal void ConfigureComponent()
        {
            FindInputsAndOutputs();
            if (_input_ExistingDimension == null)
                return;

            SelectInputColumns(_input_ExistingDimension, _inputColumnDefinitions.GetItems(SCDColumnTypeGroup.Used).Select(icd => icd.ExistingDimensionLineageID));
            if (_input_SourceSystem != null)
                SelectInputColumns(_input_SourceSystem, _inputColumnDefinitions.GetItemsMappedToSourceSystem().Select(icd => icd.SourceSystemLineageID));
            if (_input_SpecialMembers != null)
                SelectInputColumns(_input_SpecialMembers, _inputColumnDefinitions.GetItemsMappedToSpecialMembers().Select(icd => icd.SpecialMembersLineageID));

            ReinitializeMetaDataOfOutput(Output_Type.Unchanged, ref _outputColumnDefinitionList_Unchanged, ref _output_Unchanged);
            ReinitializeMetaDataOfOutput(Output_Type.New, ref _outputColumnDefinitionList_New, ref _output_New);
            ReinitializeMetaDataOfOutput(Output_Type.Deleted, ref _outputColumnDefinitionList_Deleted, ref _output_Deleted);
            ReinitializeMetaDataOfOutput(Output_Type.Updated_SCD1, ref _outputColumnDefinitionList_UpdatedSCD1, ref _output_UpdatedSCD1);
            ReinitializeMetaDataOfOutput(Output_Type.Expired_SCD2_with_SCD1_Changes, ref _outputColumnDefinitionList_ExpiredSCD2, ref _output_ExpiredSCD2);
            ReinitializeMetaDataOfOutput(Output_Type.New_SCD2, ref _outputColumnDefinitionList_NewSCD2, ref _output_NewSCD2);
            ReinitializeMetaDataOfOutput(Output_Type.Invalid_Input, ref _outputColumnDefinitionList_InvalidInput, ref _output_InvalidInput);
            ReinitializeMetaDataOfOutput(Output_Type.Auditing, ref _outputColumnDefinitionList_Audit, ref _output_Auditing);
            ReinitializeMetaDataOfOutput(Output_Type.Statistics, ref _outputColumnDefinitionList_Statistics, ref _output_Statistics);
            SaveProperties();
        }

        private static void SelectInputColumns(IDTSInput100 input, IEnumerable<int> lineageIDs)
        {
            var wanted = new HashSet<int>(lineageIDs);
            IDTSVirtualInput100 virtualInput = input.GetVirtualInput();
            foreach (IDTSVirtualInputColumn100 column in virtualInput.VirtualInputColumnCollection)
            {
                bool selected = column.UsageType != DTSUsageType.UT_IGNORED;
                if (wanted.Contains(column.LineageID) != selected)
                    virtualInput.SetUsageType(column.LineageID, wanted.Contains(column.LineageID) ? DTSUsageType.UT_READONLY : DTSUsageType.UT_IGNORED);
            }
        }

        /// <summary>
        /// Runs every check and returns the worst status found; the messages are in WarningsAndErrors.
        /// </summary>
        internal DTSValidationStatus Validate(IDTSVariableDispenser100 variableDispenser)
        {
            return Validate(variableDispenser, null);
        }

        /// <summary>The editor's validation: variables are looked up in the package's variables.</summary>
        internal DTSValidationStatus Validate(Microsoft.SqlServer.Dts.Runtime.Variables availableVariables)
        {
            return Validate(null, availableVariables);
        }

        private DTSValidationStatus Validate(IDTSVariableDispenser100 variableDispenser, Microsoft.SqlServer.Dts.Runtime.Variables availableVariables)
        {
            ValidationStatusReset();
            FindInputsAndOutputs();
            if (_input_ExistingDimension == null || _input_SourceSystem == null || _input_SpecialMembers == null)
            {
                _validationWarningsOrErrors.Add(new WarningOrError(true, "The component's inputs are missing."));
                ValidationStatusSet(DTSValidationStatus.VS_ISCORRUPT);
                return _lastValidationStatus;
            }
            if (!_input_ExistingDimension.IsAttached)
            {
                _validationWarningsOrErrors.Add(new WarningOrError(true, _input_ExistingDimension.Name + " is not attached."));
                ValidationStatusSet(DTSValidationStatus.VS_ISBROKEN);
            }
            if (!_input_SourceSystem.IsAttached)
            {
                _validationWarningsOrErrors.Add(new WarningOrError(true, _input_SourceSystem.Name + " is not attached."));
                ValidationStatusSet(DTSValidationStatus.VS_ISBROKEN);
            }

            bool checkSpecialMembers = true;
            bool checkSourceSystem = true;
            ValidateExistingDimension(ref checkSpecialMembers, ref checkSourceSystem);
            if (checkSourceSystem)
                ValidateSourceSystem();
            if (checkSpecialMembers)
                ValidateSpecialMembers();
            ValidateSCD2Setup(variableDispenser, availableVariables);
            ValidateOutputs();
            return _lastValidationStatus;
        }

        /// <summary>Outputs that must be attached (or should be) when their rows can occur.</summary>
        private void ValidateOutputs()
        {
            foreach (Output_Type outputType in Enum.GetValues(typeof(Output_Type)))
            {
                IDTSOutput100 output = GetOutput(outputType);
                OutputColumnDefinitionList list = GetOutputColumnDefinitionList(outputType);
                if (output == null || output.IsAttached || list.ActionIfNotAttached == OutputColumnDefinitionList.ActionIfNotAttachedType.NoAction)
                    continue;
                bool isError = list.ActionIfNotAttached == OutputColumnDefinitionList.ActionIfNotAttachedType.ReportError;
                _validationWarningsOrErrors.Add(new WarningOrError(isError, "Rows sent to the " + output.Name + " output will be lost: it is not attached."));
                if (isError)
                    ValidationStatusSet(DTSValidationStatus.VS_ISBROKEN);
            }
        }

        /// <summary>Is the variable given, known and of one of the expected types? Reports what is wrong.</summary>
        private bool ValidateVariable(string variableName, string description, IDTSVariableDispenser100 variableDispenser, Microsoft.SqlServer.Dts.Runtime.Variables availableVariables, List<TypeCode> allowedTypes, string allowedTypesDescription, bool required)
        {
            if (string.IsNullOrEmpty(variableName))
            {
                if (required)
                    _validationWarningsOrErrors.Add(new WarningOrError(true, "No " + description + " is specified."));
                return !required;
            }
            if (availableVariables != null)
            {
                if (!availableVariables.Contains(variableName))
                {
                    _validationWarningsOrErrors.Add(new WarningOrError(true, "The " + description + " '" + variableName + "' does not exist."));
                    return false;
                }
                if (!allowedTypes.Contains(availableVariables[variableName].DataType))
                {
                    _validationWarningsOrErrors.Add(new WarningOrError(true, "The " + description + " '" + variableName + "' is not " + allowedTypesDescription + "."));
                    return false;
                }
                return true;
            }
            IDTSVariables100 variables = null;
            try
            {
                if (variableDispenser == null || !variableDispenser.Contains(variableName))
                {
                    _validationWarningsOrErrors.Add(new WarningOrError(true, "The " + description + " '" + variableName + "' does not exist."));
                    return false;
                }
                variableDispenser.LockOneForRead(variableName, ref variables);
                if (variables != null && variables.Count > 0 && !allowedTypes.Contains(variables[0].DataType))
                {
                    _validationWarningsOrErrors.Add(new WarningOrError(true, "The " + description + " '" + variableName + "' is not " + allowedTypesDescription + "."));
                    return false;
                }
                return true;
            }
            finally
            {
                if (variables != null) variables.Unlock();
            }
        }

        /// <summary>
        /// Can the sorted-input optimisations be used: all attached inputs sorted on the business
        /// keys in the same order. Optionally reports why not.
        /// </summary>
        internal bool ValidateIsSortingOptimized(bool reportWarnings)
        {
            var businessKeys = _inputColumnDefinitions.GetItems(SCDColumnType.BusinessKey);
            bool optimized = businessKeys.Count > 0
                && _input_ExistingDimension != null && _input_ExistingDimension.IsSorted
                && _input_SourceSystem != null && _input_SourceSystem.IsSorted
                && businessKeys.All(icd => icd.ExistingDimensionSortKeyPosition != 0)
                && (_input_SpecialMembers == null || !_input_SpecialMembers.IsAttached || _input_SpecialMembers.IsSorted);
            if (!optimized && reportWarnings && !_suppressWarningForSortOptimizing)
                _validationWarningsOrErrors.Add(new WarningOrError(false, "The inputs are not all sorted on the business keys: all rows are cached before they are matched."));
            return optimized;
        }

        internal void ValidationStatusReset()
        {
            _lastValidationStatus = DTSValidationStatus.VS_ISVALID;
            _validationWarningsOrErrors = new List<WarningOrError>();
        }

        /// <summary>Keeps the worst status: valid, broken, needs new metadata, corrupt.</summary>
        internal void ValidationStatusSet(DTSValidationStatus status)
        {
            if (Severity(status) > Severity(_lastValidationStatus))
                _lastValidationStatus = status;
        }

        private static int Severity(DTSValidationStatus status)
        {
            switch (status)
            {
                case DTSValidationStatus.VS_ISBROKEN: return 1;
                case DTSValidationStatus.VS_NEEDSNEWMETADATA: return 2;
                case DTSValidationStatus.VS_ISCORRUPT: return 3;
                case DTSValidationStatus.VS_ERROR: return 4;
                default: return 0;
            }
        }

        internal bool WantDebugInformationEvents(DebugMessageType messageType)
        {
            return _debugMessageTypes != null && _debugMessageTypes.Contains(messageType);
        }

        internal void PostDebugInformation(string message, DebugMessageType messageType)
        {
            bool fireAgain = true;
            _componentMetaData.FireInformation(0, _componentMetaData.Name, "[" + messageType + "] " + message, string.Empty, 0, ref fireAgain);
        }

        /// <summary>Reads the existing dimension definitions stored in the older XML layout.</summary>
        private InputColumnDefinitionList UpgradeInputColumnDefinitions()
        {
            bool notFound = false;
            var list = new InputColumnDefinitionList();
            string xml = CustomProperty.Load(_componentMetaData, PROPNAME_LINEAGE_EXISTINGDIMENSION, "", ref notFound);
            if (string.IsNullOrEmpty(xml))
                return list;
            using (XmlReader reader = XmlReader.Create(new StringReader(xml)))
            {
                while (reader.ReadToFollowing(typeof(InputColumnDefinition).Name))
                {
                    var icd = new InputColumnDefinition();
                    icd.LoadFromXmlForUpgrade(reader);
                    list.Add(icd);
                }
            }
            return list;
        }

        /// <summary>Reads an output's stored column list into a list with the given settings.</summary>
        private OutputColumnDefinitionList UpgradeOutputDefinitions(string mapping, SCDColumnTypeGroup group, OutputColumnDefinitionList.ActionIfNotAttachedType action)
        {
            var list = new OutputColumnDefinitionList(group, action);
            if (string.IsNullOrEmpty(mapping))
                return list;
            using (var reader = new StringReader(mapping))
                list.AddRange((OutputColumnDefinitionList)new XmlSerializer(typeof(OutputColumnDefinitionList)).Deserialize(reader));
            return list;
        }
    }
}
