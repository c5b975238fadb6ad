using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Config = ZENMEFEN.TaskFactory.DimensionMerge.DimensionMergeSCDConfiguration;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
  /// <summary>
  /// The editor's tabs: each is filled from the configuration being edited (LoadTab), written
  /// back to it (SaveTab) and brought up to date with it (RefreshTab).
  /// </summary>
  partial class DimensionMergeSCDEditor
  {
    /// <summary>The tabs, named as their captions.</summary>
    private enum KSCDTab
    {
      Existing_Dimension_Input_Column_Definitions,
      Column_Mapping,
      Row_Change_Detection,
      [Description("SCD 2 Date Handling")]
      SCD_2_Date_Handling,
      Surrogate_Key_Handling,
      [Description("Inferred Member Behavior")]
      Inferred_Member_Behaviour,
      Output_Column_Selection,
      Auditing,
      Logging,
      Performance,
      About
    }

    const string COL_ED_ALLOWNULLS = "AllowNulls";
    const string COL_RCD_LINEAGE = "RcdLineage";
    const string COL_RCD_NAME = "RcdColumnName";
    const string COL_RCD_IGNORECASE = "IgnoreCase";
    const string COL_RCD_TRIM = "IgnoreSpaces";
    const string COL_RCD_CULTURE = "CultureID";
    const string COL_OCS_INDEX = "Index";
    const string COL_OCS_INCLUDE = "Include";
    const string COL_OCS_NAME = "OutputColumnName";
    const string COL_OCS_GUIDANCE = "Guidance";
    const string COL_AUD_LINEAGE = "AuditLineage";
    const string COL_AUD_NAME = "AuditColumnName";
    const string COL_AUD_VARIABLE = "AuditVariable";
    const string COL_AUD_UNSPECIFIED = "AuditUnspecified";

    #region Helpers
    /// <summary>The package's variables of the given types (all when none is given), "" first.</summary>
    private List<string> VariableNames(params TypeCode[] types)
    {
      var names = new List<string> { "" };
      if (_variables != null)
      {
        foreach (Variable variable in _variables)
        {
          if (types.Length == 0 || types.Contains(variable.DataType))
            names.Add(variable.QualifiedName);
        }
      }
      return names;
    }

    private void FillVariableCombo(ComboBox combo, string selected, params TypeCode[] types)
    {
      combo.Items.Clear();
      foreach (string name in VariableNames(types))
        combo.Items.Add(name);
      if (!string.IsNullOrEmpty(selected) && !combo.Items.Contains(selected))
        combo.Items.Add(selected);
      combo.SelectedItem = selected ?? "";
    }

    private static string ComboText(ComboBox combo)
    {
      return combo.SelectedItem as string ?? combo.Text ?? "";
    }

    private static void FillEnumCombo(ComboBox combo, Type enumType, Enum selected)
    {
      combo.Items.Clear();
      foreach (Enum value in Enum.GetValues(enumType))
        combo.Items.Add(SSISUtility.EnumEx.GetName(value));
      combo.SelectedItem = SSISUtility.EnumEx.GetName(selected);
    }

    private static T EnumFromCombo<T>(ComboBox combo, T fallback)
    {
      string text = combo.SelectedItem as string;
      return string.IsNullOrEmpty(text) ? fallback : (T)SSISUtility.EnumEx.Parse(typeof(T), text);
    }

    private static DataGridViewTextBoxColumn TextColumn(string name, string header, bool readOnly, bool visible = true)
    {
      return new DataGridViewTextBoxColumn { Name = name, HeaderText = header, ReadOnly = readOnly, Visible = visible, AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells };
    }

    private static DataGridViewCheckBoxColumn CheckColumn(string name, string header)
    {
      return new DataGridViewCheckBoxColumn { Name = name, HeaderText = header, AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells };
    }

    private KSCDTab CurrentTab
    {
      get { return (KSCDTab)SSISUtility.EnumEx.Parse(typeof(KSCDTab), tabSCDConfig.SelectedTab.Text); }
    }
    #endregion

    #region Tab: Existing Dimension Input Column Definitions
    private void LoadTab_ExistingDimensionInputColumnDefinitions()
    {
      bndExistingDimensionInputAllSCDColumnTypes.DataSource = Config.SCDColumnType.GetAll();
      dgvExistingDimensionInputColumnDefinitions.AutoGenerateColumns = false;
      dgvExistingDimensionInputColumnDefinitions.AllowUserToAddRows = false;
      dgvExistingDimensionInputColumnDefinitions.AllowUserToDeleteRows = false;
      dgvExistingDimensionInputColumnDefinitions.Columns.Clear();
      dgvExistingDimensionInputColumnDefinitions.Columns.Add(TextColumn(COL_ED_LINEAGE, "Lineage ID", true, false));
      dgvExistingDimensionInputColumnDefinitions.Columns.Add(TextColumn(COL_ED_NAME, "Existing Dimension Column", true));
      var typeColumn = new DataGridViewComboBoxColumn
      {
        Name = COL_ED_SCDCOLUMNTYPE,
        HeaderText = "SCD Column Type",
        DataSource = bndExistingDimensionInputAllSCDColumnTypes,
        ValueMember = "Value",
        DisplayMember = "Name",
        ValueType = typeof(int),
        AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
      };
      dgvExistingDimensionInputColumnDefinitions.Columns.Add(typeColumn);
      dgvExistingDimensionInputColumnDefinitions.Columns.Add(CheckColumn(COL_ED_ALLOWNULLS, "Allow Nulls"));
      dgvExistingDimensionInputColumnDefinitions.DataError += ignoreDataGridViewDataError;

      dgvExistingDimensionInputColumnDefinitions.Rows.Clear();
      foreach (Config.InputColumnDefinition icd in _configurationBeingEdited.InputColumnDefinitions)
      {
        dgvExistingDimensionInputColumnDefinitions.Rows.Add(icd.ExistingDimensionLineageID, icd.ExistingDimensionColumnName, icd.SCDColumnType.Value, icd.AllowNulls);
      }
    }

    private void SaveTab_ExistingDimensionInputColumnDefinitions()
    {
      dgvExistingDimensionInputColumnDefinitions.EndEdit();
      foreach (DataGridViewRow row in dgvExistingDimensionInputColumnDefinitions.Rows)
      {
        Config.InputColumnDefinition icd = _configurationBeingEdited.InputColumnDefinitions.GetItemByExistingDimension((int)row.Cells[COL_ED_LINEAGE].Value);
        if (icd == null)
          continue;
        icd.SCDColumnType = Config.SCDColumnType.GetItem(Convert.ToInt32(row.Cells[COL_ED_SCDCOLUMNTYPE].Value, CultureInfo.InvariantCulture));
        icd.AllowNulls = Convert.ToBoolean(row.Cells[COL_ED_ALLOWNULLS].Value);
      }
      _configurationBeingEdited.SurrogateKeyHandling.ManageKeys = _configurationBeingEdited.InputColumnDefinitions.Contains(Config.SCDColumnType.SurrogateKey);
    }

    /// <summary>Shows each column's current type and nullability.</summary>
    private void RefreshTab_ExistingDimensionInputColumnDefinitions()
    {
      foreach (DataGridViewRow row in dgvExistingDimensionInputColumnDefinitions.Rows)
      {
        Config.InputColumnDefinition icd = _configurationBeingEdited.InputColumnDefinitions.GetItemByExistingDimension((int)row.Cells[COL_ED_LINEAGE].Value);
        if (icd == null)
          continue;
        row.Cells[COL_ED_SCDCOLUMNTYPE].Value = icd.SCDColumnType.Value;
        row.Cells[COL_ED_ALLOWNULLS].Value = icd.AllowNulls;
      }
    }

    /// <summary>A click on a column type cell opens its list at once.</summary>
    private void dgvExistingDimensionInputColumnDefinitions_CellEnter(object sender, DataGridViewCellEventArgs e)
    {
      DataGridView dgv = (DataGridView)sender;
      if (e.RowIndex >= 0 && dgv.Columns[e.ColumnIndex].Name == COL_ED_SCDCOLUMNTYPE)
        dgv.BeginEdit(true);
    }

    private void bndExistingDimensionInputColumnDefinitionRowset_ListChanged(object sender, ListChangedEventArgs e)
    {
      if (!_loading && _validationThread != null)
        _validationThread.ValidateAsynchronously();
    }

    private void bndExistingDimensionInputColumnDefinitionRowset_BindingComplete(object sender, BindingCompleteEventArgs e)
    {
      // A value that could not be pushed to the data source is put back from it.
      if (e.BindingCompleteState != BindingCompleteState.Success)
        e.Binding.ReadValue();
    }
    #endregion

    #region Tab: Column Mapping
    private void LoadTab_ColumnMapping()
    {
      _sourceMappingSurfaceControlWrapper = CreateMappingWrapper(dmsColumnMap_Source, _configurationBeingEdited.Input_SourceSystem, Config.Input_Type.Source_System, Config.SCDColumnTypeGroup.SourceSystemCanMapTo);
      _specialMappingSurfaceControlWrapper = CreateMappingWrapper(dmsColumnMap_Special, _configurationBeingEdited.Input_SpecialMembers, Config.Input_Type.Special_Members, Config.SCDColumnTypeGroup.SpecialMembersCanMapTo);
    }

    /// <summary>The existing dimension columns on the left, the input's columns on the right, joined as mapped.</summary>
    private DtsMappingSurfaceControlWrapper CreateMappingWrapper(Microsoft.DataTransformationServices.Design.DtsMappingSurfaceControl surface, IDTSInput100 input, Config.Input_Type inputType, Config.SCDColumnTypeGroup canMapTo)
    {
      ColumnInformationList existingColumns = new ColumnInformationList();
      foreach (Config.InputColumnDefinition icd in _configurationBeingEdited.InputColumnDefinitions)
      {
        if (icd.SCDColumnType == Config.SCDColumnType.NotUsed || icd.SCDColumnType.IsMemberOf(canMapTo))
          existingColumns.Add(icd.ExistingDimensionColumnInformation);
      }
      ColumnInformationList inputColumns = input != null && input.IsAttached ? new ColumnInformationList(input.GetVirtualInput().VirtualInputColumnCollection) : new ColumnInformationList();
      var mappings = new DtsMappingSurfaceControlWrapper.MappingList();
      foreach (Config.InputColumnDefinition icd in _configurationBeingEdited.InputColumnDefinitions.GetItemsMappedTo(inputType))
      {
        int lineageID = inputType == Config.Input_Type.Source_System ? icd.SourceSystemLineageID : icd.SpecialMembersLineageID;
        ColumnInformation inputColumn = inputColumns.FirstOrDefault(c => c.LineageID == lineageID);
        if (inputColumn != null && existingColumns.Contains(icd.ExistingDimensionLineageID))
          mappings.AddMapping(icd.ExistingDimensionColumnInformation, inputColumn);
      }
      var wrapper = new DtsMappingSurfaceControlWrapper(surface, ttpTip, _configurationBeingEdited.Input_ExistingDimension.Name, existingColumns,
          input == null ? inputType.ToString() : input.Name, inputColumns, mappings);
      wrapper.AfterMappingCreated += (s, e) => tpgColumnMapping_ControlValueChanged(s, EventArgs.Empty);
      wrapper.AfterMappingDeleted += (s, e) => tpgColumnMapping_ControlValueChanged(s, EventArgs.Empty);
      return wrapper;
    }

    private void SaveTab_ColumnMapping()
    {
      SaveMappings(_sourceMappingSurfaceControlWrapper, Config.Input_Type.Source_System);
      SaveMappings(_specialMappingSurfaceControlWrapper, Config.Input_Type.Special_Members);
      if (!_loading && _validationThread != null)
        _validationThread.ValidateAsynchronously();
    }

    private void SaveMappings(DtsMappingSurfaceControlWrapper wrapper, Config.Input_Type inputType)
    {
      if (wrapper == null)
        return;
      var mappings = wrapper.GetMappingList();
      foreach (Config.InputColumnDefinition icd in _configurationBeingEdited.InputColumnDefinitions)
      {
        var mapping = mappings.Where(m => m.FirstColumnName == icd.ExistingDimensionColumnName).Select(m => (DtsMappingSurfaceControlWrapper.Mapping?)m).FirstOrDefault();
        string name = mapping.HasValue ? mapping.Value.SecondColumnName : null;
        int lineageID = mapping.HasValue ? mapping.Value.SecondColumnInformation.LineageID : -1;
        if (inputType == Config.Input_Type.Source_System)
          icd.MapSourceSystemColumn(name, lineageID);
        else
          icd.MapSpecialMembersColumn(name, lineageID);
      }
    }
    #endregion

    #region Tab: Row Change Detection
    private void LoadTab_RowChangeDetection()
    {
      dgvRowChangeDetection.AutoGenerateColumns = false;
      dgvRowChangeDetection.AllowUserToAddRows = false;
      dgvRowChangeDetection.AllowUserToDeleteRows = false;
      dgvRowChangeDetection.Columns.Clear();
      dgvRowChangeDetection.Columns.Add(TextColumn(COL_RCD_LINEAGE, "Lineage ID", true, false));
      dgvRowChangeDetection.Columns.Add(TextColumn(COL_RCD_NAME, "Column", true));
      dgvRowChangeDetection.Columns.Add(CheckColumn(COL_RCD_IGNORECASE, "Ignore Case"));
      dgvRowChangeDetection.Columns.Add(CheckColumn(COL_RCD_TRIM, "Ignore Leading/Trailing Spaces"));
      dgvRowChangeDetection.Columns.Add(TextColumn(COL_RCD_CULTURE, "Culture ID", false));
      dgvRowChangeDetection.DataError += ignoreDataGridViewDataError;
      dgvRowChangeDetection.CellEndEdit += (s, e) => { if (!_loading) SaveTab_RowChangeDetection(); };
      RefreshTab_RowChangeDetection();
    }

    /// <summary>One row per string column that takes part in comparing rows.</summary>
    private void RefreshTab_RowChangeDetection()
    {
      dgvRowChangeDetection.Rows.Clear();
      foreach (Config.InputColumnDefinition icd in _configurationBeingEdited.InputColumnDefinitions)
      {
        bool compared = icd.SCDColumnType == Config.SCDColumnType.BusinessKey || icd.SCDColumnType == Config.SCDColumnType.SCD1 || icd.SCDColumnType == Config.SCDColumnType.SCD2;
        if (compared && SSISUtility.DataTypeList.StringValued.Contains(icd.DataType))
          dgvRowChangeDetection.Rows.Add(icd.ExistingDimensionLineageID, icd.ExistingDimensionColumnName, icd.StringComparisonIgnoresCase, icd.StringComparisonIgnoresLeadingAndTrailingSpaces, icd.StringComparisonCultureID);
      }
    }

    private void SaveTab_RowChangeDetection()
    {
      dgvRowChangeDetection.EndEdit();
      foreach (DataGridViewRow row in dgvRowChangeDetection.Rows)
      {
        Config.InputColumnDefinition icd = _configurationBeingEdited.InputColumnDefinitions.GetItemByExistingDimension(Convert.ToInt32(row.Cells[COL_RCD_LINEAGE].Value, CultureInfo.InvariantCulture));
        if (icd == null)
          continue;
        icd.StringComparisonIgnoresCase = Convert.ToBoolean(row.Cells[COL_RCD_IGNORECASE].Value);
        icd.StringComparisonIgnoresLeadingAndTrailingSpaces = Convert.ToBoolean(row.Cells[COL_RCD_TRIM].Value);
        int cultureID;
        if (int.TryParse(Convert.ToString(row.Cells[COL_RCD_CULTURE].Value, CultureInfo.InvariantCulture), NumberStyles.Integer, CultureInfo.InvariantCulture, out cultureID))
          icd.StringComparisonCultureID = cultureID;
      }
    }
    #endregion

    #region Tab: SCD 2 Date Handling
    private void LoadTab_SCD2DateHandling()
    {
      Config.SCD2DateHandler handler = _configurationBeingEdited.SCD2DateHandling;
      FillVariableCombo(cboSCD2NowDateVar, handler.NowVariableName, TypeCode.DateTime);
      FillEnumCombo(cboSCD2GapGranularityUnit, typeof(Config.SCD2DateHandler.GapGranularityUnitType), handler.GapGranularityUnit);
      FillEnumCombo(cboSCD2GapOffset, typeof(Config.SCD2DateHandler.GapOffsetType), handler.GapOffset);
      FillEnumCombo(cboSCD2LastExpiry, typeof(Config.SCD2DateHandler.DesiredExpirySettingForCurrentRecordType), handler.DesiredExpirySettingForCurrentRecord);
      FillVariableCombo(cboSCD2SpecificExpiry, handler.SpecifiedExpiryVariableForCurrentRecords, TypeCode.DateTime);
      expiryDatePicker.EditValue = handler.SpecifiedExpiryDateForCurrentRecords;
      RefreshTab_SCD2DateHandling();
    }

    private void SaveTab_SCD2DateHandling()
    {
      Config.SCD2DateHandler handler = _configurationBeingEdited.SCD2DateHandling;
      handler.NowVariableName = ComboText(cboSCD2NowDateVar);
      handler.GapGranularityUnit = EnumFromCombo(cboSCD2GapGranularityUnit, handler.GapGranularityUnit);
      handler.GapOffset = EnumFromCombo(cboSCD2GapOffset, handler.GapOffset);
      handler.DesiredExpirySettingForCurrentRecord = EnumFromCombo(cboSCD2LastExpiry, handler.DesiredExpirySettingForCurrentRecord);
      handler.SpecifiedExpiryVariableForCurrentRecords = ComboText(cboSCD2SpecificExpiry);
      DateTime expiry;
      if (expiryDatePicker.EditValue != null && DateTime.TryParse(Convert.ToString(expiryDatePicker.EditValue, CultureInfo.CurrentCulture), out expiry))
        handler.SpecifiedExpiryDateForCurrentRecords = expiry;
      if (!_loading && _validationThread != null)
        _validationThread.ValidateAsynchronously();
    }

    /// <summary>Only the expiry input the chosen setting reads is enabled; the preview shows the dates a change made now gets.</summary>
    private void RefreshTab_SCD2DateHandling()
    {
      Config.SCD2DateHandler handler = _configurationBeingEdited.SCD2DateHandling;
      expiryDatePicker.Enabled = handler.DesiredExpirySettingForCurrentRecord == Config.SCD2DateHandler.DesiredExpirySettingForCurrentRecordType.Specified_Date;
      cboSCD2SpecificExpiry.Enabled = handler.DesiredExpirySettingForCurrentRecord == Config.SCD2DateHandler.DesiredExpirySettingForCurrentRecordType.Variable;
      DateTime? currentExpiry = handler.GetExpiry(true);
      DatePreviewLabel.Text = "Changed now: old version expires " + handler.GetExpiry(false).Value.ToString("g", CultureInfo.CurrentCulture)
          + ", new version starts " + handler.GetEffective().ToString("g", CultureInfo.CurrentCulture)
          + " and expires " + (currentExpiry.HasValue ? currentExpiry.Value.ToString("g", CultureInfo.CurrentCulture) : "(null)") + ".";
    }
    #endregion

    #region Tab: Surrogate Key Handling
    private void LoadTab_SurrogateKeyHandling()
    {
      Config.SurrogateKeyHandler handler = _configurationBeingEdited.SurrogateKeyHandling;
      rbtSurrogateKeyMaintained.Checked = handler.ManageKeys;
      rbtSurrogateKeyNotMaintained.Checked = !handler.ManageKeys;
      rbtSurrogateKeySeedVariable.Checked = handler.SeedByVariable;
      rbtSurrogateKeySeedManual.Checked = !handler.SeedByVariable;
      nudSurrogateKeySeed.Value = Math.Max(nudSurrogateKeySeed.Minimum, Math.Min(nudSurrogateKeySeed.Maximum, handler.SeedManual));
      FillVariableCombo(cboSurrogateKeySeedVars, handler.SeedVariable, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64);
      chkSurrogateKeySeedVariableGuarantee.Checked = handler.SeedVariableGuaranteed;
      rbtSurrogateKeyIncrementVariable.Checked = handler.IncrementByVariable;
      rbtSurrogateKeyIncrementManual.Checked = !handler.IncrementByVariable;
      nudSurrogateKeyIncrement.Value = Math.Max(nudSurrogateKeyIncrement.Minimum, Math.Min(nudSurrogateKeyIncrement.Maximum, handler.IncrementManual));
      FillVariableCombo(cboSurrogateKeyIncrementVars, handler.IncrementVariable, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64);
      RefreshTab_SurrogateKeyHandling();
    }

    private void SaveTab_SurrogateKeyHandling()
    {
      Config.SurrogateKeyHandler handler = _configurationBeingEdited.SurrogateKeyHandling;
      handler.ManageKeys = rbtSurrogateKeyMaintained.Checked;
      handler.SeedByVariable = rbtSurrogateKeySeedVariable.Checked;
      handler.SeedManual = nudSurrogateKeySeed.Value;
      handler.SeedVariable = ComboText(cboSurrogateKeySeedVars);
      handler.SeedVariableGuaranteed = chkSurrogateKeySeedVariableGuarantee.Checked;
      handler.IncrementByVariable = rbtSurrogateKeyIncrementVariable.Checked;
      handler.IncrementManual = nudSurrogateKeyIncrement.Value;
      handler.IncrementVariable = ComboText(cboSurrogateKeyIncrementVars);
    }

    /// <summary>Seed and increment inputs apply only while keys are maintained, each by its chosen source.</summary>
    private void RefreshTab_SurrogateKeyHandling()
    {
      bool manage = rbtSurrogateKeyMaintained.Checked;
      pnlSurrogateKeySeed.Enabled = manage;
      pnlSurrogateKeyIncrement.Enabled = manage;
      nudSurrogateKeySeed.Enabled = rbtSurrogateKeySeedManual.Checked;
      cboSurrogateKeySeedVars.Enabled = rbtSurrogateKeySeedVariable.Checked;
      chkSurrogateKeySeedVariableGuarantee.Enabled = rbtSurrogateKeySeedVariable.Checked;
      nudSurrogateKeyIncrement.Enabled = rbtSurrogateKeyIncrementManual.Checked;
      cboSurrogateKeyIncrementVars.Enabled = rbtSurrogateKeyIncrementVariable.Checked;
    }
    #endregion

    #region Tab: Inferred Member Behavior
    private bool IsIntegral(Config.SCDColumnType type)
    {
      Config.InputColumnDefinition icd = _configurationBeingEdited.InputColumnDefinitions.GetItem(type);
      return icd != null && SSISUtility.DataTypeList.IntegralValued.Contains(icd.DataType);
    }

    private void LoadTab_InferredMember()
    {
      RefreshTab_InferredMemberBehaviour();
    }

    /// <summary>The flag values are shown as the flag column's type takes them: numbers for an integer column, text otherwise.</summary>
    private void RefreshTab_InferredMemberBehaviour()
    {
      bool wasLoading = _loading;
      _loading = true;
      bool inferredIntegral = IsIntegral(Config.SCDColumnType.InferredMemberIndicator);
      bool currentIntegral = IsIntegral(Config.SCDColumnType.SCD2CurrentRecord);
      txtInferredValueTrue.Text = inferredIntegral ? _configurationBeingEdited.InferredMemberTrueValueForIntegers.ToString(CultureInfo.CurrentCulture) : _configurationBeingEdited.InferredMemberTrueValueForStrings;
      txtInferredValueFalse.Text = inferredIntegral ? _configurationBeingEdited.InferredMemberFalseValueForIntegers.ToString(CultureInfo.CurrentCulture) : _configurationBeingEdited.InferredMemberFalseValueForStrings;
      txtCurrentMemberTrue.Text = currentIntegral ? _configurationBeingEdited.SCD2CurrentMemberTrueValueForIntegers.ToString(CultureInfo.CurrentCulture) : _configurationBeingEdited.SCD2CurrentMemberTrueValueForStrings;
      txtCurrentMemberFalse.Text = currentIntegral ? _configurationBeingEdited.SCD2CurrentMemberFalseValueForIntegers.ToString(CultureInfo.CurrentCulture) : _configurationBeingEdited.SCD2CurrentMemberFalseValueForStrings;
      bool hasInferred = _configurationBeingEdited.InputColumnDefinitions.Contains(Config.SCDColumnType.InferredMemberIndicator);
      bool hasCurrent = _configurationBeingEdited.InputColumnDefinitions.Contains(Config.SCDColumnType.SCD2CurrentRecord);
      txtInferredValueTrue.Enabled = txtInferredValueFalse.Enabled = hasInferred && !SSISUtility.DataTypeList.BooleanValued.Contains(_configurationBeingEdited.InputColumnDefinitions.GetItem(Config.SCDColumnType.InferredMemberIndicator).DataType);
      txtCurrentMemberTrue.Enabled = txtCurrentMemberFalse.Enabled = hasCurrent && !SSISUtility.DataTypeList.BooleanValued.Contains(_configurationBeingEdited.InputColumnDefinitions.GetItem(Config.SCDColumnType.SCD2CurrentRecord).DataType);
      _loading = wasLoading;
    }

    private void SaveTab_InferredMemberBehaviour()
    {
      decimal number;
      if (IsIntegral(Config.SCDColumnType.InferredMemberIndicator))
      {
        if (decimal.TryParse(txtInferredValueTrue.Text, out number)) _configurationBeingEdited.InferredMemberTrueValueForIntegers = number;
        if (decimal.TryParse(txtInferredValueFalse.Text, out number)) _configurationBeingEdited.InferredMemberFalseValueForIntegers = number;
      }
      else
      {
        _configurationBeingEdited.InferredMemberTrueValueForStrings = txtInferredValueTrue.Text;
        _configurationBeingEdited.InferredMemberFalseValueForStrings = txtInferredValueFalse.Text;
      }
      if (IsIntegral(Config.SCDColumnType.SCD2CurrentRecord))
      {
        if (decimal.TryParse(txtCurrentMemberTrue.Text, out number)) _configurationBeingEdited.SCD2CurrentMemberTrueValueForIntegers = number;
        if (decimal.TryParse(txtCurrentMemberFalse.Text, out number)) _configurationBeingEdited.SCD2CurrentMemberFalseValueForIntegers = number;
      }
      else
      {
        _configurationBeingEdited.SCD2CurrentMemberTrueValueForStrings = txtCurrentMemberTrue.Text;
        _configurationBeingEdited.SCD2CurrentMemberFalseValueForStrings = txtCurrentMemberFalse.Text;
      }
    }
    #endregion

    #region Tab: Output Column Selection
    private void LoadTab_OutputColumnSelection()
    {
      dgvOutputColumnSelection.AutoGenerateColumns = false;
      dgvOutputColumnSelection.AllowUserToAddRows = false;
      dgvOutputColumnSelection.AllowUserToDeleteRows = false;
      dgvOutputColumnSelection.Columns.Clear();
      dgvOutputColumnSelection.Columns.Add(TextColumn(COL_OCS_INDEX, "Index", true, false));
      dgvOutputColumnSelection.Columns.Add(CheckColumn(COL_OCS_INCLUDE, "Include"));
      dgvOutputColumnSelection.Columns.Add(TextColumn(COL_OCS_NAME, "Column", true));
      dgvOutputColumnSelection.Columns.Add(TextColumn(COL_OCS_GUIDANCE, "Guidance", true));
      cboOutputName.Items.Clear();
      foreach (Config.Output_Type outputType in Enum.GetValues(typeof(Config.Output_Type)))
        cboOutputName.Items.Add(SSISUtility.EnumEx.GetName(outputType));
      cboOutputName.SelectedIndex = 0;
      _tpgOutputColumnSelection_PriorOutputType = Config.Output_Type.Unchanged;
      RefreshTab_OutputColumnSelection();
    }

    private Config.Output_Type SelectedOutputType
    {
      get { return (Config.Output_Type)SSISUtility.EnumEx.Parse(typeof(Config.Output_Type), (string)cboOutputName.SelectedItem); }
    }

    /// <summary>Key, surrogate key and tracked columns are recommended on an output; the rest are optional.</summary>
    private string Guidance(Config.OutputColumnDefinition definition)
    {
      if (definition.SourceType != Config.OutputColumnDefinition.OutputColumnDefinitionSourceType.FromInput)
        return "Optional (component)";
      Config.InputColumnDefinition icd = _configurationBeingEdited.InputColumnDefinitions.GetItemByExistingDimension(definition.MappedToExistingDimensionLineageID);
      if (icd == null || icd.SCDColumnType.IsMemberOf(Config.SCDColumnTypeGroup.Auditing))
        return "Optional";
      return "Recommended (" + icd.SCDColumnType.Name + ")";
    }

    /// <summary>The selected output's columns with their include flags, and whether its rows go elsewhere.</summary>
    private void RefreshTab_OutputColumnSelection()
    {
      Config.Output_Type outputType = SelectedOutputType;
      Config.OutputColumnDefinitionList definitions = _configurationBeingEdited.GetOutputColumnDefinitionList(outputType);
      dgvOutputColumnSelection.Rows.Clear();
      for (int index = 0; index < definitions.Count; index++)
        dgvOutputColumnSelection.Rows.Add(index, definitions[index].IsWantedOnOutput, definitions[index].Name, Guidance(definitions[index]));

      bool wasLoading = _loading;
      _loading = true;
      chkRouteRowsToAnotherOutput.Enabled = outputType == Config.Output_Type.New_SCD2 || outputType == Config.Output_Type.Deleted;
      chkRouteRowsToAnotherOutput.Checked = outputType == Config.Output_Type.New_SCD2 ? _configurationBeingEdited.ObsoleteRouteSCD2NewRowsToNew
          : outputType == Config.Output_Type.Deleted && _configurationBeingEdited.ObsoleteRouteDeletedRowsToSCD2Expired;
      _loading = wasLoading;

      IDTSOutput100 output = _configurationBeingEdited.GetOutput(outputType);
      lblOutputNotAttached.Visible = output == null || !output.IsAttached;
      _tpgOutputColumnSelection_PriorOutputType = outputType;
    }

    private void SaveTab_OutputColumnSelection(Config.Output_Type outputType)
    {
      dgvOutputColumnSelection.EndEdit();
      Config.OutputColumnDefinitionList definitions = _configurationBeingEdited.GetOutputColumnDefinitionList(outputType);
      foreach (DataGridViewRow row in dgvOutputColumnSelection.Rows)
      {
        int index = Convert.ToInt32(row.Cells[COL_OCS_INDEX].Value, CultureInfo.InvariantCulture);
        if (index < definitions.Count)
          definitions[index].IsWantedOnOutput = Convert.ToBoolean(row.Cells[COL_OCS_INCLUDE].Value);
      }
      if (outputType == Config.Output_Type.New_SCD2 && chkRouteRowsToAnotherOutput.Enabled)
        _configurationBeingEdited.ObsoleteRouteSCD2NewRowsToNew = chkRouteRowsToAnotherOutput.Checked;
      else if (outputType == Config.Output_Type.Deleted && chkRouteRowsToAnotherOutput.Enabled)
        _configurationBeingEdited.ObsoleteRouteDeletedRowsToSCD2Expired = chkRouteRowsToAnotherOutput.Checked;
    }
    #endregion

    #region Tab: Auditing
    private void LoadTab_Auditing()
    {
      dgvAuditingColumnSetup.AutoGenerateColumns = false;
      dgvAuditingColumnSetup.AllowUserToAddRows = false;
      dgvAuditingColumnSetup.AllowUserToDeleteRows = false;
      dgvAuditingColumnSetup.Columns.Clear();
      dgvAuditingColumnSetup.Columns.Add(TextColumn(COL_AUD_LINEAGE, "Lineage ID", true, false));
      dgvAuditingColumnSetup.Columns.Add(TextColumn(COL_AUD_NAME, "Audit Column", true));
      var variableColumn = new DataGridViewComboBoxColumn { Name = COL_AUD_VARIABLE, HeaderText = "Variable", AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill };
      variableColumn.Items.AddRange(VariableNames().Cast<object>().ToArray());
      dgvAuditingColumnSetup.Columns.Add(variableColumn);
      dgvAuditingColumnSetup.Columns.Add(TextColumn(COL_AUD_UNSPECIFIED, "Value When Not Applicable", false));
      dgvAuditingColumnSetup.DataError += ignoreDataGridViewDataError;

      var counters = new[]
      {
        Tuple.Create(cboCounterInput_ExistingDimension, _configurationBeingEdited.CounterInputExistingDimension),
        Tuple.Create(cboCounterInput_SourceSystem, _configurationBeingEdited.CounterInputSourceSystem),
        Tuple.Create(cboCounterInput_SpecialMembers, _configurationBeingEdited.CounterInputSpecialMembers),
        Tuple.Create(cboCounterOutput_Unchanged, _configurationBeingEdited.CounterOutputUnchanged),
        Tuple.Create(cboCounterOutput_New, _configurationBeingEdited.CounterOutputNew),
        Tuple.Create(cboCounterOutput_Deleted, _configurationBeingEdited.CounterOutputDeleted),
        Tuple.Create(cboCounterOutput_SCD1Update, _configurationBeingEdited.CounterOutputSCD1Update),
        Tuple.Create(cboCounterOutput_SCD2Expired, _configurationBeingEdited.CounterOutputSCD2Expired),
        Tuple.Create(cboCounterOutput_SCD2New, _configurationBeingEdited.CounterOutputSCD2New),
        Tuple.Create(cboCounterOutput_InvalidInput, _configurationBeingEdited.CounterOutputInvalidInput),
      };
      foreach (var counter in counters)
        FillVariableCombo(counter.Item1, counter.Item2, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64);
      RefreshTab_Auditing();
    }

    private static string UnspecifiedText(Config.InputColumnDefinition icd)
    {
      if (SSISUtility.DataTypeList.IntegralValued.Contains(icd.DataType))
        return icd.AuditValueUnspecifiedInteger.ToString(CultureInfo.CurrentCulture);
      if (SSISUtility.DataTypeList.DateValued.Contains(icd.DataType))
        return icd.AuditValueUnspecifiedDateTime.ToString(CultureInfo.CurrentCulture);
      return icd.AuditValueUnspecifiedString;
    }

    /// <summary>One row per audit column (column types may have changed).</summary>
    private void RefreshTab_Auditing()
    {
      bool wasLoading = _loading;
      _loading = true;
      dgvAuditingColumnSetup.Rows.Clear();
      var variableColumn = (DataGridViewComboBoxColumn)dgvAuditingColumnSetup.Columns[COL_AUD_VARIABLE];
      foreach (Config.InputColumnDefinition icd in _configurationBeingEdited.InputColumnDefinitions.GetItems(Config.SCDColumnTypeGroup.Auditing))
      {
        if (!string.IsNullOrEmpty(icd.AuditValueVariable) && !variableColumn.Items.Contains(icd.AuditValueVariable))
          variableColumn.Items.Add(icd.AuditValueVariable);
        dgvAuditingColumnSetup.Rows.Add(icd.ExistingDimensionLineageID, icd.ExistingDimensionColumnName + " (" + icd.SCDColumnType.Name + ")", icd.AuditValueVariable ?? "", UnspecifiedText(icd));
      }
      _loading = wasLoading;
    }

    private void SaveTab_Auditing()
    {
      foreach (DataGridViewRow row in dgvAuditingColumnSetup.Rows)
      {
        Config.InputColumnDefinition icd = _configurationBeingEdited.InputColumnDefinitions.GetItemByExistingDimension(Convert.ToInt32(row.Cells[COL_AUD_LINEAGE].Value, CultureInfo.InvariantCulture));
        if (icd == null)
          continue;
        icd.AuditValueVariable = Convert.ToString(row.Cells[COL_AUD_VARIABLE].Value, CultureInfo.InvariantCulture);
        string unspecified = Convert.ToString(row.Cells[COL_AUD_UNSPECIFIED].Value, CultureInfo.CurrentCulture);
        decimal number;
        DateTime date;
        if (SSISUtility.DataTypeList.IntegralValued.Contains(icd.DataType) && decimal.TryParse(unspecified, out number))
          icd.AuditValueUnspecifiedInteger = number;
        else if (SSISUtility.DataTypeList.DateValued.Contains(icd.DataType) && DateTime.TryParse(unspecified, out date))
          icd.AuditValueUnspecifiedDateTime = date;
        else if (SSISUtility.DataTypeList.StringValued.Contains(icd.DataType))
          icd.AuditValueUnspecifiedString = unspecified;
      }
      _configurationBeingEdited.CounterInputExistingDimension = ComboText(cboCounterInput_ExistingDimension);
      _configurationBeingEdited.CounterInputSourceSystem = ComboText(cboCounterInput_SourceSystem);
      _configurationBeingEdited.CounterInputSpecialMembers = ComboText(cboCounterInput_SpecialMembers);
      _configurationBeingEdited.CounterOutputUnchanged = ComboText(cboCounterOutput_Unchanged);
      _configurationBeingEdited.CounterOutputNew = ComboText(cboCounterOutput_New);
      _configurationBeingEdited.CounterOutputDeleted = ComboText(cboCounterOutput_Deleted);
      _configurationBeingEdited.CounterOutputSCD1Update = ComboText(cboCounterOutput_SCD1Update);
      _configurationBeingEdited.CounterOutputSCD2Expired = ComboText(cboCounterOutput_SCD2Expired);
      _configurationBeingEdited.CounterOutputSCD2New = ComboText(cboCounterOutput_SCD2New);
      _configurationBeingEdited.CounterOutputInvalidInput = ComboText(cboCounterOutput_InvalidInput);
    }
    #endregion

    #region Tab: Logging
    private IEnumerable<Tuple<CheckBox, Config.DebugMessageType>> DebugCheckBoxes()
    {
      yield return Tuple.Create(chkDebugAPI, Config.DebugMessageType.API);
      yield return Tuple.Create(chkDebugStatus, Config.DebugMessageType.Status);
      yield return Tuple.Create(chkDebugThreading, Config.DebugMessageType.Threading);
      yield return Tuple.Create(chkDebugBKMatching, Config.DebugMessageType.BKMatching);
      yield return Tuple.Create(chkDebugBKInput, Config.DebugMessageType.BKInput);
      yield return Tuple.Create(chkDebugSCDProcessing, Config.DebugMessageType.SCDProcessing);
      yield return Tuple.Create(chkDebugOutput, Config.DebugMessageType.Output);
    }

    private void LoadTab_Logging()
    {
      foreach (var item in DebugCheckBoxes())
        item.Item1.Checked = _configurationBeingEdited.GetDebugShow(item.Item2);
    }

    private void SaveTab_Logging()
    {
      foreach (var item in DebugCheckBoxes())
        _configurationBeingEdited.SetDebugShow(item.Item2, item.Item1.Checked);
    }
    #endregion

    #region Tab: Performance
    private void LoadTab_Performance()
    {
      rbtThreadingDisabled.Checked = _configurationBeingEdited.DebugDisableThreading;
      rbtThreadingAutomatic.Checked = !_configurationBeingEdited.DebugDisableThreading && _configurationBeingEdited.NumProcessingThreads == 0;
      rbtThreadingManual.Checked = !_configurationBeingEdited.DebugDisableThreading && _configurationBeingEdited.NumProcessingThreads > 0;
      nudThreadingManualCount.Value = Math.Max(nudThreadingManualCount.Minimum, Math.Min(nudThreadingManualCount.Maximum, Math.Max(1, _configurationBeingEdited.NumProcessingThreads)));
      FillEnumCombo(cboHashingAlgorithm, typeof(SSISUtility.Hashing.HashAlgorithm), _configurationBeingEdited.HashingAlgorithm);
      chkSuppressWarningSKOptimized.Checked = _configurationBeingEdited.SuppressWarningForSurrogateKeyOptimizing;
      chkSuppressWarningSurrogateKey.Checked = _configurationBeingEdited.SuppressWarningForUnspecifiedSurrogateKey;
      chkSuppressWarningSortOptimized.Checked = _configurationBeingEdited.SuppressWarningForSortOptimizing;
      nudTimeout.Value = Math.Max(nudTimeout.Minimum, Math.Min(nudTimeout.Maximum, _configurationBeingEdited.ProcessingTimeout));
      chkUseMemoryOptimizedMode.Checked = _configurationBeingEdited.MemoryOptimized;
      chkTreatGuidsAsSqlGuids.Checked = _configurationBeingEdited.TreatGuidsAsSqlGuids;
      RefreshTab_Performance();
    }

    private void SaveTab_Performance()
    {
      _configurationBeingEdited.DebugDisableThreading = rbtThreadingDisabled.Checked;
      _configurationBeingEdited.NumProcessingThreads = rbtThreadingManual.Checked ? (int)nudThreadingManualCount.Value : rbtThreadingDisabled.Checked ? 1 : 0;
      _configurationBeingEdited.HashingAlgorithm = EnumFromCombo(cboHashingAlgorithm, _configurationBeingEdited.HashingAlgorithm);
      _configurationBeingEdited.SuppressWarningForSurrogateKeyOptimizing = chkSuppressWarningSKOptimized.Checked;
      _configurationBeingEdited.SuppressWarningForUnspecifiedSurrogateKey = chkSuppressWarningSurrogateKey.Checked;
      _configurationBeingEdited.SuppressWarningForSortOptimizing = chkSuppressWarningSortOptimized.Checked;
      _configurationBeingEdited.ProcessingTimeout = (int)nudTimeout.Value;
      _configurationBeingEdited.MemoryOptimized = chkUseMemoryOptimizedMode.Checked;
      _configurationBeingEdited.TreatGuidsAsSqlGuids = chkTreatGuidsAsSqlGuids.Checked;
    }

    private void RefreshTab_Performance()
    {
      nudThreadingManualCount.Enabled = rbtThreadingManual.Checked;
    }
    #endregion

    #region Validation results
    /// <summary>Refreshes what the selected tab shows from the configuration.</summary>
    private void RefreshTab()
    {
      switch (CurrentTab)
      {
        case KSCDTab.Existing_Dimension_Input_Column_Definitions: RefreshTab_ExistingDimensionInputColumnDefinitions(); break;
        case KSCDTab.Row_Change_Detection: RefreshTab_RowChangeDetection(); break;
        case KSCDTab.SCD_2_Date_Handling: RefreshTab_SCD2DateHandling(); break;
        case KSCDTab.Surrogate_Key_Handling: RefreshTab_SurrogateKeyHandling(); break;
        case KSCDTab.Inferred_Member_Behaviour: RefreshTab_InferredMemberBehaviour(); break;
        case KSCDTab.Output_Column_Selection: RefreshTab_OutputColumnSelection(); break;
        case KSCDTab.Auditing: RefreshTab_Auditing(); break;
        case KSCDTab.Performance: RefreshTab_Performance(); break;
      }
    }

    /// <summary>Lists the last validation's errors and warnings.</summary>
    private void ShowValidationResults()
    {
      if (dgvWarningsAndErrors.Columns.Count == 0)
      {
        dgvWarningsAndErrors.AllowUserToAddRows = false;
        dgvWarningsAndErrors.Columns.Add(TextColumn("Kind", "", true));
        var message = TextColumn("Message", "Message", true);
        message.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
        dgvWarningsAndErrors.Columns.Add(message);
      }
      dgvWarningsAndErrors.Rows.Clear();
      foreach (WarningOrError item in _configurationBeingEdited.WarningsAndErrors.ToList())
      {
        int index = dgvWarningsAndErrors.Rows.Add(item.IsError ? "Error" : "Warning", item.Message);
        dgvWarningsAndErrors.Rows[index].DefaultCellStyle.ForeColor = item.IsError ? Color.DarkRed : Color.DarkGoldenrod;
      }
    }

    /// <summary>Shows the whole text of a message that the grid cuts off.</summary>
    private void dgvWarningsAndErrors_CellContentClick(object sender, DataGridViewCellEventArgs e)
    {
      if (e.RowIndex >= 0)
        ttpTip.Show(Convert.ToString(dgvWarningsAndErrors.Rows[e.RowIndex].Cells["Message"].Value, CultureInfo.CurrentCulture), dgvWarningsAndErrors, 3000);
    }
    #endregion
  }
}
