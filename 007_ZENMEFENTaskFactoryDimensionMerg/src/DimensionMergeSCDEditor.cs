/*
 * Hosts a tabbed editor dialog that lets the user configure the dimension merge component: the
 * constructor reads the component's properties into two separate configuration objects, one edited
 * and one kept unchanged for Cancel. Load fills every tab with the _loading flag set, so the
 * change handlers don't write while controls are being populated. It then starts a background
 * ValidationThread on the edited configuration and a timer that polls it. Leaving a tab, or
 * changing a control on most tabs, saves that tab's controls into the edited configuration. Finish
 * saves the open tab, validates synchronously, warns if problems remain, and writes the
 * configuration back; Cancel reapplies the unchanged copy and closes.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Collections.Generic;
using System.Drawing;
using System.Threading;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.DataTransformationServices.Design;
using System.Diagnostics;
using System.Security.Principal;
using ZENMEFEN.TaskFactory;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
  partial class DimensionMergeSCDEditor : BaseForm
  {
    /// <summary>
    /// Column names in the column-mapping grid: existing dimension name and lineage, source system
    /// name and special members name.
    /// </summary>
    const string DGV_COLUMNMAPPING_EDNAME = "EDColumnName";
    const string DGV_COLUMNMAPPING_EDLINEAGE = "EDLineage";
    const string DGV_COLUMNMAPPING_SSNAME = "SSColumnName";
    const string DGV_COLUMNMAPPING_SMNAME = "SMColumnName";


    /// <summary>
    /// Package variables, passed to each configuration's ReadProperties and to the validation
    /// thread.
    /// </summary>
    private Variables _variables;

    /// <summary>
    /// Both configurations are read from the same component metadata in the constructor; only
    /// _configurationBeingEdited is changed by the tabs and saved by Finish.
    /// </summary>
    private DimensionMergeSCDConfiguration _configurationBeforeEditing;
    private DimensionMergeSCDConfiguration _configurationBeingEdited;
    /// <summary>
    /// True while Load fills the tabs; every ControlValueChanged handler checks it and skips
    /// saving, so populating a control isn't mistaken for a user edit.
    /// </summary>
    private bool _loading;
    /// <summary>
    /// Background validator of _configurationBeingEdited; the form asks it for async or sync
    /// validation and polls its status from tmrValidate_Tick.
    /// </summary>
    private ValidationThread _validationThread;
    /// <summary>
    /// Time of the last validation result shown in the UI; tmrValidate_Tick compares it with the
    /// thread's LastStatusChange so each finished validation is displayed only once.
    /// </summary>
    private DateTime _lastUpdatedErrorsAndWarnings;
    private int _currentRowTopIndex;
    private int _newRowIndex;
    private int _newCellIndex;

    /// <summary>
    /// Wrappers around the source system and special members mapping surfaces; the auto-map and
    /// remove-all buttons change mappings through them.
    /// </summary>
    private DtsMappingSurfaceControlWrapper _sourceMappingSurfaceControlWrapper;
    private DtsMappingSurfaceControlWrapper _specialMappingSurfaceControlWrapper;

    /// <summary>
    /// Grid column names in the existing dimension grid, looked up by name in its CellBeginEdit and
    /// CellEndEdit handlers.
    /// </summary>
    const string COL_ED_LINEAGE = "ExistingDimensionLineageID";
    const string COL_ED_NAME = "ExistingDimensionColumnName";
    const string COL_ED_SCDCOLUMNTYPE = "SCDColumnType";

    /// <summary>
    /// Output type selected when the output drop-down was last opened, so the grid contents can be
    /// saved to that output rather than to the one just picked.
    /// </summary>
    private DimensionMergeSCDConfiguration.Output_Type _tpgOutputColumnSelection_PriorOutputType;

    // Used to name the special output column rather than concurrent name collision to pipeline column in question
    const string AuditVariableColumnName = "Audit Variable";

    // grid constants
    const int ExistingDimensionCellIndex = 0;
    const int ColumnNameIndex = 1;
    const int VariableCellIndex = 2;

    #region Controls
    private System.Windows.Forms.CheckBox headerCheckBox;
    private System.ComponentModel.IContainer components;
    private System.Windows.Forms.Button btnFinish;
    private System.Windows.Forms.Button btnCancel;
    private System.Windows.Forms.ToolTip ttpTip;
    private System.Windows.Forms.TabControl tabSCDConfig;
    private System.Windows.Forms.TabPage tpgExistingDimensionInputColumnDefinition;
    private System.Windows.Forms.TabPage tpgColumnMapping;
    private System.Windows.Forms.DataGridView dgvExistingDimensionInputColumnDefinitions;
    private System.Windows.Forms.TabPage tpgPerformance;
    private System.Windows.Forms.Label lblExistingDimensionInputColumnDefinitionInstructions;
    private System.Windows.Forms.Button btnNext;
    private System.Windows.Forms.Button btnBack;
    private System.Windows.Forms.BindingSource bndExistingDimensionInputColumnDefinitionRowset;
    private System.Windows.Forms.BindingSource bndExistingDimensionInputAllSCDColumnTypes;
    private System.Windows.Forms.BindingSource bndExistingDimensionAvailableSCDColumnTypes;
    private System.Windows.Forms.DataGridView dgvWarningsAndErrors;
    private System.Windows.Forms.TabPage tpgLogging;
    private System.Windows.Forms.CheckBox chkDebugStatus;
    private System.Windows.Forms.TabPage tpgAuditing;
    private System.Windows.Forms.Panel pnlIOCounters;
    private System.Windows.Forms.ComboBox cboCounterInput_ExistingDimension;
    private System.Windows.Forms.Label lblCounterInput_ExistingDimension;
    private System.Windows.Forms.ComboBox cboCounterOutput_Unchanged;
    private System.Windows.Forms.Label lblCounterOutput_Unchanged;
    private System.Windows.Forms.ComboBox cboCounterInput_SpecialMembers;
    private System.Windows.Forms.Label lblCounterInput_SpecialMembers;
    private System.Windows.Forms.ComboBox cboCounterInput_SourceSystem;
    private System.Windows.Forms.Label lblCounterInput_SourceSystem;
    private System.Windows.Forms.ComboBox cboCounterOutput_InvalidInput;
    private System.Windows.Forms.Label lblCounterOutput_InvalidInput;
    private System.Windows.Forms.ComboBox cboCounterOutput_SCD2Expired;
    private System.Windows.Forms.Label lblCounterOutput_SCD2Expired;
    private System.Windows.Forms.ComboBox cboCounterOutput_SCD1Update;
    private System.Windows.Forms.Label lblCounterOutput_SCD1Update;
    private System.Windows.Forms.ComboBox cboCounterOutput_New;
    private System.Windows.Forms.Label lblCounterOutput_New;
    private System.Windows.Forms.TabPage tpgAbout;
    private System.Windows.Forms.RichTextBox rtbAbout;
    private System.Windows.Forms.Timer tmrValidate;
    private System.Windows.Forms.TabPage tpgOutputColumnSelection;
    private System.Windows.Forms.CheckBox chkDebugBKMatching;
    private System.Windows.Forms.CheckBox chkDebugBKInput;
    private System.Windows.Forms.CheckBox chkDebugAPI;
    private System.Windows.Forms.CheckBox chkDebugSCDProcessing;
    private System.Windows.Forms.CheckBox chkDebugOutput;
    private System.Windows.Forms.CheckBox chkDebugThreading;
    private System.Windows.Forms.TabPage tpgRowChangeDetection;
    private System.Windows.Forms.DataGridView dgvRowChangeDetection;
    private Microsoft.DataTransformationServices.Design.DtsMappingSurfaceControl dmsColumnMap_Special;
    private Microsoft.DataTransformationServices.Design.Controls.MessageList messageList1;
    private Microsoft.DataTransformationServices.Design.DtsMappingSurfaceControl dmsColumnMap_Source;
    private System.Windows.Forms.SplitContainer spcColumnMapping;
    private System.Windows.Forms.Label lblRowChangeDetectionInstructions;
    private System.Windows.Forms.BindingSource bndRowChangeDetectionRowset;
    private System.Windows.Forms.TabPage tpgSCD2DateHandling;
    private System.Windows.Forms.Label lblSCD2NowDateVar;
    private System.Windows.Forms.ComboBox cboSCD2NowDateVar;
    private System.Windows.Forms.ComboBox cboSCD2GapOffset;
    private System.Windows.Forms.Label lblSCD2GapOffset;
    private System.Windows.Forms.ComboBox cboSCD2LastExpiry;
    private System.Windows.Forms.Label lblSCD2LastExpiry;
    private System.Windows.Forms.TabPage tpgSurrogateKeyHandling;
    private System.Windows.Forms.Panel pnlSurrogateKeySeed;
    private System.Windows.Forms.CheckBox chkSurrogateKeySeedVariableGuarantee;
    private System.Windows.Forms.Label lblSurrogateKeySeed;
    private System.Windows.Forms.NumericUpDown nudSurrogateKeySeed;
    private System.Windows.Forms.ComboBox cboSurrogateKeySeedVars;
    private System.Windows.Forms.RadioButton rbtSurrogateKeySeedManual;
    private System.Windows.Forms.RadioButton rbtSurrogateKeySeedVariable;
    private System.Windows.Forms.Panel pnlSurrogateKeyIncrement;
    private System.Windows.Forms.NumericUpDown nudSurrogateKeyIncrement;
    private System.Windows.Forms.Label lblSurrogateKeyIncrement;
    private System.Windows.Forms.ComboBox cboSurrogateKeyIncrementVars;
    private System.Windows.Forms.RadioButton rbtSurrogateKeyIncrementManual;
    private System.Windows.Forms.RadioButton rbtSurrogateKeyIncrementVariable;
    private System.Windows.Forms.GroupBox grpThreading;
    private System.Windows.Forms.NumericUpDown nudThreadingManualCount;
    private System.Windows.Forms.RadioButton rbtThreadingManual;
    private System.Windows.Forms.RadioButton rbtThreadingAutomatic;
    private System.Windows.Forms.GroupBox gbxWarningSuppression;
    private System.Windows.Forms.CheckBox chkSuppressWarningSKOptimized;
    private System.Windows.Forms.CheckBox chkSuppressWarningSurrogateKey;
    private System.Windows.Forms.CheckBox chkSuppressWarningSortOptimized;
    private System.Windows.Forms.Button btnAutoMapSpecialMembersColumns;
    private System.Windows.Forms.Button btnRemoveAllSpecialMembersColumnMappings;
    private System.Windows.Forms.Button btnAutoMapSourceSystemColumns;
    private System.Windows.Forms.Button btnRemoveAllSourceSystemColumnMappings;
    private System.Windows.Forms.RadioButton rbtThreadingDisabled;
    private System.Windows.Forms.GroupBox grpHashing;
    private System.Windows.Forms.Label lblHashingAlgorithm;
    private System.Windows.Forms.ComboBox cboHashingAlgorithm;
    private System.Windows.Forms.TabPage tpgInferredMember;
    private System.Windows.Forms.Label label2;
    private System.Windows.Forms.Label lblInferredMemberTrue;
    private System.Windows.Forms.Label lblInferredMemberBehaviour;
    private System.Windows.Forms.TextBox txtInferredValueTrue;
    private System.Windows.Forms.TextBox txtInferredValueFalse;
    private System.Windows.Forms.Label lblInferredMemberFalse;
    private System.Windows.Forms.TextBox txtCurrentMemberFalse;
    private System.Windows.Forms.Label lblCurrentMemberFalse;
    private System.Windows.Forms.TextBox txtCurrentMemberTrue;
    private System.Windows.Forms.Label lblCurrentMemberTrue;
    private System.Windows.Forms.Label lblSCD2CurrentMemberIndicator;
    private System.Windows.Forms.DataGridView dgvAuditingColumnSetup;
    private System.Windows.Forms.BindingSource bndAuditColumnRowset;
    private System.Windows.Forms.LinkLabel llbHashLink;
    private System.Windows.Forms.DataGridView dgvOutputColumnSelection;
    private System.Windows.Forms.Label lblOutputName;
    private System.Windows.Forms.ComboBox cboOutputName;
    private System.Windows.Forms.BindingSource bndOutputColumnDefinitionRowset;
    private System.Windows.Forms.RadioButton rbtSurrogateKeyMaintained;
    private System.Windows.Forms.RadioButton rbtSurrogateKeyNotMaintained;
    private System.Windows.Forms.CheckBox chkSuppressOutputNotAttachedWarning;
    private System.Windows.Forms.Label lblOutputNotAttached;
    private System.Windows.Forms.ComboBox cboCounterOutput_SCD2New;
    private System.Windows.Forms.Label lblCounterOutput_SCD2New;
    private System.Windows.Forms.Button btnIncludeAllColumns;
    private System.Windows.Forms.Button btnExcludeAllColumns;
    private System.Windows.Forms.GroupBox grpTimeout;
    private System.Windows.Forms.NumericUpDown nudTimeout;
    private System.Windows.Forms.Label lblTimeout;
    private System.Windows.Forms.Button btnExcludeOptionalColumns;
    private System.Windows.Forms.Button btnIncludeRecommendedColumns;
    private System.Windows.Forms.CheckBox chkRouteRowsToAnotherOutput;
    private System.Windows.Forms.ComboBox cboCounterOutput_Deleted;
    private System.Windows.Forms.Label lblCounterOutput_Deleted;
    private System.Windows.Forms.Label lblValidationStatus;
    private System.Windows.Forms.Label lblSCD2GapGranularityUnit;
    private System.Windows.Forms.ComboBox cboSCD2GapGranularityUnit;
    private System.Windows.Forms.ComboBox cboSCD2SpecificExpiry;
    private DevExpress.XtraEditors.SplitContainerControl splitContainerControl1;
    private DevExpress.XtraEditors.DateEdit expiryDatePicker;
    private System.Windows.Forms.TextBox MillisecondPrecisionTextbox;
    private System.Windows.Forms.Label MillisecondPrecisionLabel;
    private System.Windows.Forms.Label DatePreviewLabel;
    private System.Windows.Forms.GroupBox groupBox1;
    private System.Windows.Forms.CheckBox chkUseMemoryOptimizedMode;
    private System.Windows.Forms.CheckBox chkTreatGuidsAsSqlGuids;
    private System.Windows.Forms.Panel SpecialInputColumnMappingBottom;
    private System.Windows.Forms.Panel panel1;
    private System.Windows.Forms.Panel SourceColumnMappingsPanel;
    private System.Windows.Forms.Panel SourceMappingsBottomButtonsPanel;
    private System.Windows.Forms.Panel WarningsPanel;
    private System.Windows.Forms.Panel PerformancePanel;
    #endregion

    /// <summary>
    /// Returns a fixed help key; the setter discards any value assigned.
    /// </summary>
    protected override string HelpLinkURL { get => "taskfactory-help-mergedestination"; set { } }
    public DimensionMergeSCDEditor(Connections connections, Variables variables, IDTSComponentMetaData100 componentMetaData)
    {
      //
      // Required designer variable.
      //
      InitializeComponent();

      // Kept for the validation thread, which Load creates once the tabs are filled.
      _variables = variables;

      // configuration before editing is used to cancel editing if necessary
      _configurationBeforeEditing = new DimensionMergeSCDConfiguration(componentMetaData);
      // Both copies read the same metadata with the same variables, so until the user edits, the
      // two configurations hold the same values.
      _configurationBeforeEditing.ReadProperties(variables);

      _configurationBeingEdited = new DimensionMergeSCDConfiguration(componentMetaData);
      _configurationBeingEdited.ReadProperties(variables);
    }

    #region General stuff
    #region Event handlers
    /// <summary>
    /// Runs the loading steps in order: every tab is loaded while _loading is true, the window is
    /// restored and centred, and only then is validation started, so the first validation sees the
    /// loaded configuration.
    /// </summary>
    void DimensionMergeSCDEditor_Load(object sender, EventArgs e)
    {
      // Any failure during loading is reported. The finally block still hides the loading
      // indicator, and the catch block ends loading and starts the validation thread if needed.
      try
      {
        BaseForm.ShowLoading("DevExpress.XtraGrid", string.Empty);
        // Suppresses the tab ControlValueChanged handlers until all tabs have been filled.
        _loading = true;
        LoadTab_ExistingDimensionInputColumnDefinitions();
        // Column mapping is loaded second, ahead of the tabs that follow it.
        LoadTab_ColumnMapping(); // no changes to display because all overwritten, but triggers the mapping surface control initialization that needs to happen before we do other tabs.
        LoadTab_RowChangeDetection();
        LoadTab_SCD2DateHandling();
        LoadTab_SurrogateKeyHandling();
        LoadTab_InferredMember();
        LoadTab_OutputColumnSelection();
        LoadTab_Auditing();
        LoadTab_Logging();
        LoadTab_Performance();
        tabSCDConfig.TabPages.Remove(tpgAbout); // don't want users editing the "about" tab

        // Restores the size recorded by ResizeEnd and stored in the configuration, then centres on
        // that size.
        Size = _configurationBeingEdited.LastWindowSize;
        CenterToParent();
        _loading = false;

        // we want to know if the user's Windows account has administrator rights, but only once because it's an expensive query.
        System.AppDomain.CurrentDomain.SetPrincipalPolicy(PrincipalPolicy.WindowsPrincipal);

        // now that the UI is filled with data, we can set up the validation thread that will monitor our environment
        _validationThread = new ValidationThread(_configurationBeingEdited, _variables);
        // The thread is started before the first asynchronous request, and the timer is enabled so
        // its results reach the UI.
        _validationThread.StartThread();
        _validationThread.ValidateAsynchronously();
        tmrValidate.Enabled = true;

        // Refreshed after validation is requested, so the first tab is redrawn with the edited
        // configuration.
        RefreshTab_ExistingDimensionInputColumnDefinitions();

        // The first tab is selected after loading, so there is no earlier tab to go back to.
        btnBack.Enabled = false;

        TaskNameLabel.Text = "Dimension Merge SCD";
        TaskDescriptionLabel.Text = "Configure the Dimension Merge SCD to perform slowly changing dimensions";

        IconPictureBox.Image = (Image)global::ZENMEFEN.TaskFactory.DimensionMerge.Properties.Resources.ResourceManager.GetObject("SCDMergeTransform_small");

      }
      catch (Exception ex)
      {
        _loading = false;
        // The thread may already exist if the failure came after it was created; creating it only
        // when null keeps a second thread from being started, and validation still runs even
        // though some tabs failed to load.
        if (_validationThread == null)
        {
          _validationThread = new ValidationThread(_configurationBeingEdited, _variables);
          _validationThread.StartThread();
          _validationThread.ValidateAsynchronously();
          tmrValidate.Enabled = true;
        }
        MessageBox.Show("Error: " + ex.Message, "DimensionMergeSCD - Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
      }
      finally
      {
        BaseForm.HideLoading();

      }
    }

    void DimensionMergeSCDEditor_FormClosing(object sender, FormClosingEventArgs e)
    {
      // Stopping the timer first keeps tmrValidate_Tick from polling the validation thread while
      // or after it stops.
      tmrValidate.Enabled = false;
      // Load creates _validationThread, in its catch block too when a loading step failed.
      _validationThread.StopThread();
    }

    void DimensionMergeSCDEditor_ResizeEnd(object sender, EventArgs e)
    {
      // Recorded in the edited configuration only, so the size is persisted when Finish saves it.
      _configurationBeingEdited.LastWindowSize = Size;
    }

    void tabSCDConfig_Deselecting(object sender, TabControlCancelEventArgs e)
    {
      // The visible tab text is parsed into a KSCDTab value, so each tab caption has to match a
      // KSCDTab member for its Save method to run; the removed About tab has no case.
      KSCDTab thisTab = ((KSCDTab)SSISUtility.EnumEx.Parse(typeof(KSCDTab), e.TabPage.Text));
      switch (thisTab)
      {
        case KSCDTab.Existing_Dimension_Input_Column_Definitions:
          SaveTab_ExistingDimensionInputColumnDefinitions();
          break;
        case KSCDTab.Column_Mapping:
          SaveTab_ColumnMapping();
          break;

        case KSCDTab.Row_Change_Detection:
          SaveTab_RowChangeDetection();
          break;

        case KSCDTab.SCD_2_Date_Handling:
          SaveTab_SCD2DateHandling();
          break;
        case KSCDTab.Surrogate_Key_Handling:
          SaveTab_SurrogateKeyHandling();
          break;
        case KSCDTab.Inferred_Member_Behaviour:
          SaveTab_InferredMemberBehaviour();
          break;

        case KSCDTab.Output_Column_Selection:
          // The output type comes from the combo box as it is now, because the grid still shows
          // the columns of the output currently selected.
          SaveTab_OutputColumnSelection((DimensionMergeSCDConfiguration.Output_Type)SSISUtility.EnumEx.Parse(typeof(DimensionMergeSCDConfiguration.Output_Type), (string)cboOutputName.SelectedItem));
          break;

        case KSCDTab.Auditing:
          SaveTab_Auditing();
          break;

        case KSCDTab.Logging:
          SaveTab_Logging();
          break;

        case KSCDTab.Performance:
          SaveTab_Performance();
          break;

      }
    }

    /// <summary>
    /// Runs after Deselecting has saved the tab being left, so RefreshTab draws the newly selected
    /// tab from the updated configuration; Back is disabled on the first tab and Next on the last.
    /// </summary>
    void tabSCDConfig_Selecting(object sender, TabControlCancelEventArgs e)
    {
      btnBack.Enabled = tabSCDConfig.SelectedIndex > 0;
      btnNext.Enabled = tabSCDConfig.SelectedIndex < tabSCDConfig.TabCount - 1;

      RefreshTab();
    }

    void btnBack_Click(object sender, EventArgs e)
    {
      // Changing SelectedIndex raises the tab control's Deselecting and Selecting events, so the
      // tab being left is saved and the new tab refreshed as on a click.
      tabSCDConfig.SelectedIndex--;
    }

    void btnNext_Click(object sender, EventArgs e)
    {
      tabSCDConfig.SelectedIndex++;
    }

    void btnFinish_Click(object sender, EventArgs e)
    {
      try
      {
        // Finish changes no tab, so Deselecting is raised by hand to save the open tab's controls
        // before validating and saving.
        tabSCDConfig_Deselecting(sender, new TabControlCancelEventArgs(tabSCDConfig.SelectedTab, tabSCDConfig.SelectedIndex, false, TabControlAction.Deselecting));

        // Make sure the validation is up-to-date.
        _validationThread.ValidateSynchronously();

        // With no warnings or errors the prompt is skipped and the result stays Yes, so the
        // configuration is saved straight away.
        DialogResult result = DialogResult.Yes;
        if (_configurationBeingEdited.WarningsAndErrors.Count > 0)
        {
          // notify the user of problems that the validation process identified, but let them make changes anyway.
          result = MessageBox.Show("There are problems with this component that you can fix in this editor.  Do you still want to save any changes you've made and close the editor?", "Dimension Merge SCD Configured Incorrectly", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
        }
        // No and Cancel both keep the editor open; only Yes stops validation and writes the
        // configuration.
        if (result == DialogResult.Yes)
        {
          _validationThread.StopThread();
          _configurationBeingEdited.Save();
        }
        else
        {
          // not ready to leave this form yet, do not close down
          DialogResult = DialogResult.None;
        }
      }
      catch (Exception ex)
      {
        // When a debugger is attached it breaks here before the error is shown; the form's
        // DialogResult is then reset so the dialog stays open.
        if (Debugger.IsAttached)
        {
          Debugger.Break();
        }
        MessageBox.Show("Error: " + ex.Message, "DimensionMergeSCD - Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
        DialogResult = DialogResult.None;
      }
    }

    void btnCancel_Click(object sender, EventArgs e)
    {
      // Restoring the old configuration is odd; reason being that, to write it, we will need to overwrite the properties yet again with the
      // edited configuration.  The net effect of that is probably going to be invisible.
      _configurationBeforeEditing.ConfigureComponent();
      // The edited configuration is never saved on this path.
      Close();
    }

    #endregion

    /// <summary>
    /// When attached to a grid's DataError event, doing nothing here suppresses the grid's default
    /// error dialog for cell values it cannot display or parse.
    /// </summary>
    private void ignoreDataGridViewDataError(object sender, DataGridViewDataErrorEventArgs e)
    {
    }

    #endregion

    #region Tab: _tpgExistingDimensionInputColumnDefinition

    /// <summary>
    /// Narrows the SCD column type drop-down to types valid for this row's current type and its
    /// column's data type while the cell is edited. The row's definition is found through the
    /// lineage ID in the same row, and both cell values are cast to int.
    /// </summary>
    void dgvExistingDimensionInputColumnDefinition_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
    {
      DataGridView dgv = sender as DataGridView;
      DataGridViewTextBoxCell edLineageCell = dgv.Rows[e.RowIndex].Cells[COL_ED_LINEAGE] as DataGridViewTextBoxCell;
      DataGridViewComboBoxCell scdColumnTypeComboBoxCell = dgv.Rows[e.RowIndex].Cells[COL_ED_SCDCOLUMNTYPE] as DataGridViewComboBoxCell;

      // Make sure that the SCDColumnType options are valid for the selected data type.
      if (dgv.Columns[e.ColumnIndex].Name == COL_ED_SCDCOLUMNTYPE)
      {
        DimensionMergeSCDConfiguration.SCDColumnType scdColumnType = DimensionMergeSCDConfiguration.SCDColumnType.GetItem((int)scdColumnTypeComboBoxCell.Value);
        DimensionMergeSCDConfiguration.InputColumnDefinition icd = _configurationBeingEdited.InputColumnDefinitions.GetItemByExistingDimension((int)edLineageCell.Value);

        // One shared binding source serves whichever type cell is being edited; it is refilled
        // with the narrowed list each time an edit begins.
        bndExistingDimensionAvailableSCDColumnTypes.DataSource = _configurationBeingEdited.InputColumnDefinitions.GetAvailableSCDColumnTypes(scdColumnType, icd.DataType);
        bndExistingDimensionAvailableSCDColumnTypes.ResetBindings(false);
        scdColumnTypeComboBoxCell.DataSource = bndExistingDimensionAvailableSCDColumnTypes;
      }
    }

    /// <summary>
    /// Puts the full type list back on the cell after editing, so the value it shows still resolves
    /// against the list of every type.
    /// </summary>
    void dgvExistingDimensionInputColumnDefinition_CellEndEdit(object sender, DataGridViewCellEventArgs e)
    {
      DataGridView dgv = sender as DataGridView;
      // Reset the column type options to the full list (now that the user is done with this column.)
      if (dgv.Columns[e.ColumnIndex].Name == COL_ED_SCDCOLUMNTYPE)
      {
        (dgv.Rows[e.RowIndex].Cells[e.ColumnIndex] as DataGridViewComboBoxCell).DataSource = bndExistingDimensionInputAllSCDColumnTypes;
        // A changed column type can alter validation results and the auditing setup, so validation
        // is requested and the auditing tab redrawn.
        _validationThread.ValidateAsynchronously();
        RefreshTab_Auditing();
      }
    }
    #endregion

    #region Tab: _tpgColumnMapping

    /// <summary>
    /// Saves the mappings on every change except while Load fills the tab; the bulk buttons below
    /// call this once after their changes.
    /// </summary>
    private void tpgColumnMapping_ControlValueChanged(object sender, EventArgs e)
    {
      if (!_loading)
      {
        SaveTab_ColumnMapping();
      }
    }

    private void btnRemoveAllSpecialMembersColumnMappings_Click(object sender, EventArgs e)
    {
      // Events are suspended around the bulk removal, and the tab is then saved once through the
      // change handler.
      _specialMappingSurfaceControlWrapper.SuspendEvents();
      _specialMappingSurfaceControlWrapper.RemoveAllMappings();
      _specialMappingSurfaceControlWrapper.ResumeEvents();
      tpgColumnMapping_ControlValueChanged(sender, e);
    }

    /// <summary>
    /// Maps each existing dimension column not yet mapped to a special members input column with
    /// the same normalized name. Lineage IDs already mapped are collected first so no input column
    /// is given to two definitions.
    /// </summary>
    private void btnAutoMapSpecialMembersColumns_Click(object sender, EventArgs e)
    {
      List<int> mappedLineageIds = new List<int>();
      foreach (DimensionMergeSCDConfiguration.InputColumnDefinition icd in _configurationBeingEdited.InputColumnDefinitions.GetItemsMappedToSpecialMembers())
      {
        mappedLineageIds.Add(icd.SpecialMembersLineageID);
      }

      _specialMappingSurfaceControlWrapper.SuspendEvents();

      Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSVirtualInputColumnCollection100 virtualColumns = _configurationBeingEdited.Input_SpecialMembers.GetVirtualInput().VirtualInputColumnCollection;
      // focus on the unmapped items, map each item to a useable field in the Special Members input.
      foreach (DimensionMergeSCDConfiguration.InputColumnDefinition icd in _configurationBeingEdited.InputColumnDefinitions.GetItemsNotMappedToSpecialMembers())
      {
        // Names are upper-cased with spaces and underscores removed, so "Customer_Name" and
        // "customer name" both become "CUSTOMERNAME" and match.
        string computedEDName = icd.ExistingDimensionColumnName.ToUpper().Replace(" ", "").Replace("_", "");

        foreach (Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSVirtualInputColumn100 col in virtualColumns)
        {
          // don't bother with columns that are already mapped
          // don't bother with columns whose Name does not match the Existing Dimension Name
          if (!mappedLineageIds.Contains(col.LineageID) && col.Name.ToUpper().Replace(" ", "").Replace("_", "") == computedEDName)
          {
            _specialMappingSurfaceControlWrapper.AddMapping(icd.ExistingDimensionColumnName, col.Name);
            // Recording the lineage ID at once stops a later definition in this loop from taking
            // the same input column.
            mappedLineageIds.Add(col.LineageID);
          }
        }
      }
      // Events resume only after all mappings are added, then the tab is saved once.
      _specialMappingSurfaceControlWrapper.ResumeEvents();
      tpgColumnMapping_ControlValueChanged(sender, e);
    }



    private void btnRemoveAllSourceSystemColumnMappings_Click(object sender, EventArgs e)
    {
      _sourceMappingSurfaceControlWrapper.SuspendEvents();
      _sourceMappingSurfaceControlWrapper.RemoveAllMappings();
      _sourceMappingSurfaceControlWrapper.ResumeEvents();
      tpgColumnMapping_ControlValueChanged(sender, e);
    }

    /// <summary>
    /// Same name-based auto-mapping as for special members, applied to the source system input and
    /// its mapping surface.
    /// </summary>
    private void btnAutoMapSourceSystemColumns_Click(object sender, EventArgs e)
    {
      List<int> mappedLineageIds = new List<int>();
      foreach (DimensionMergeSCDConfiguration.InputColumnDefinition icd in _configurationBeingEdited.InputColumnDefinitions.GetItemsMappedToSourceSystem())
      {
        mappedLineageIds.Add(icd.SourceSystemLineageID);
      }

      _sourceMappingSurfaceControlWrapper.SuspendEvents();

      Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSVirtualInputColumnCollection100 virtualColumns = _configurationBeingEdited.Input_SourceSystem.GetVirtualInput().VirtualInputColumnCollection;
      // focus on the unmapped items, map each item to a useable field in the Source System input.
      foreach (DimensionMergeSCDConfiguration.InputColumnDefinition icd in _configurationBeingEdited.InputColumnDefinitions.GetItemsNotMappedToSourceSystem())
      {
        // Normalized the same way as the input column names below: upper case, without spaces or
        // underscores.
        string computedEDName = icd.ExistingDimensionColumnName.ToUpper().Replace(" ", "").Replace("_", "");

        foreach (Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSVirtualInputColumn100 col in virtualColumns)
        {
          // don't bother with columns that are already mapped
          // don't bother with columns whose Name does not match the Existing Dimension Name
          if (!mappedLineageIds.Contains(col.LineageID) && col.Name.ToUpper().Replace(" ", "").Replace("_", "") == computedEDName)
          {
            _sourceMappingSurfaceControlWrapper.AddMapping(icd.ExistingDimensionColumnName, col.Name);
            // Recorded at once so the same source column is not mapped to a second definition
            // during this pass.
            mappedLineageIds.Add(col.LineageID);
          }
        }
      }
      _sourceMappingSurfaceControlWrapper.ResumeEvents();
      tpgColumnMapping_ControlValueChanged(sender, e);
    }

    #endregion

    #region Tab: _tpgSCD2DateHandling

    /// <summary>
    /// Saves and then refreshes, so controls that depend on the value just changed are redrawn from
    /// the updated configuration.
    /// </summary>
    private void tpgSCD2DateHandling_ControlValueChanged(object sender, EventArgs e)
    {
      if (!_loading)
      {
        SaveTab_SCD2DateHandling();
        RefreshTab_SCD2DateHandling();
      }
    }

    #endregion

    #region Tab: _tpgSurrogateKeyHandling

    /// <summary>
    /// Saves the surrogate key settings and then refreshes the tab, so its dependent controls
    /// follow the choice just made.
    /// </summary>
    private void tpgSurrogateKeyHandling_ControlValueChanged(object sender, EventArgs e)
    {
      if (!_loading)
      {
        SaveTab_SurrogateKeyHandling();
        RefreshTab_SurrogateKeyHandling();
      }
    }

    #endregion

    #region Tab: _tpgInferredValue

    /// <summary>
    /// Saves the inferred and current member values and then refreshes the tab from the updated
    /// configuration.
    /// </summary>
    private void tpgInferredValue_ControlValueChanged(object sender, EventArgs e)
    {
      if (!_loading)
      {
        SaveTab_InferredMemberBehaviour();
        RefreshTab_InferredMemberBehaviour();
      }
    }

    #endregion

    #region Tab: _tpgOutputColumnSelection
    /// <summary>
    /// Runs when the list opens, before the user changes the selection, so the recorded type is the
    /// output whose columns the grid currently shows.
    /// </summary>
    void cboOutputName_DropDown(object sender, EventArgs e)
    {
      // take a picture of the current configuration before reconfiguration takes place
      _tpgOutputColumnSelection_PriorOutputType = (DimensionMergeSCDConfiguration.Output_Type)SSISUtility.EnumEx.Parse(typeof(DimensionMergeSCDConfiguration.Output_Type), (string)cboOutputName.SelectedItem);
    }

    /// <summary>
    /// Only the output choice and the routing check box trigger a save and reload; the columns are
    /// saved under the type captured at the last drop-down, then the grid is refilled for the new
    /// selection.
    /// </summary>
    void tpgOutputColumnSelection_ControlValueChanged(object sender, EventArgs e)
    {
      if (!_loading)
      {
        if (sender == cboOutputName || sender == chkRouteRowsToAnotherOutput)
        {
          SaveTab_OutputColumnSelection(_tpgOutputColumnSelection_PriorOutputType);
          RefreshTab_OutputColumnSelection();
        }
      }
    }

    void dgvOutputColumnSelection_CellEndEdit(object sender, DataGridViewCellEventArgs e)
    {
    }

    /// <summary>
    /// Changes only the grid cells; the choices reach the configuration when the tab is saved, on
    /// leaving it or on Finish.
    /// </summary>
    private void btnIncludeAllColumns_Click(object sender, EventArgs e)
    {
      foreach (DataGridViewRow gridrow in dgvOutputColumnSelection.Rows)
      {
        ((DataGridViewCheckBoxCell)gridrow.Cells["Include"]).Value = true;
      }
    }

    private void btnExcludeAllColumns_Click(object sender, EventArgs e)
    {
      foreach (DataGridViewRow gridrow in dgvOutputColumnSelection.Rows)
      {
        ((DataGridViewCheckBoxCell)gridrow.Cells["Include"]).Value = false;
      }
    }

    /// <summary>
    /// Checks rows whose Guidance text contains "Recommended" (case-sensitive) and leaves every
    /// other row as it is.
    /// </summary>
    private void btnIncludeRecommendedColumns_Click(object sender, EventArgs e)
    {
      foreach (DataGridViewRow gridrow in dgvOutputColumnSelection.Rows)
      {
        if (((string)((DataGridViewTextBoxCell)gridrow.Cells["Guidance"]).Value).Contains("Recommended"))
        {
          ((DataGridViewCheckBoxCell)gridrow.Cells["Include"]).Value = true;
        }
      }
    }

    /// <summary>
    /// Unchecks rows whose Guidance text contains "Optional"; the rest of the rows keep their
    /// current Include value.
    /// </summary>
    private void btnExcludeOptionalColumns_Click(object sender, EventArgs e)
    {
      foreach (DataGridViewRow gridrow in dgvOutputColumnSelection.Rows)
      {
        if (((string)((DataGridViewTextBoxCell)gridrow.Cells["Guidance"]).Value).Contains("Optional"))
        {
          ((DataGridViewCheckBoxCell)gridrow.Cells["Include"]).Value = false;
        }
      }
    }
    #endregion

    #region Tab: _tpgAuditing
    /// <summary>
    /// Saves the auditing tab on changes made by the user, but not while Load fills it.
    /// </summary>
    private void tpgAuditing_ControlValueChanged(object sender, EventArgs e)
    {
      if (!_loading)
      {
        SaveTab_Auditing();
      }
    }

    /// <summary>
    /// Saves after each finished cell edit; unlike the handler above, this does not check _loading.
    /// </summary>
    void dgvAuditingColumnSetup_CellEndEdit(object sender, DataGridViewCellEventArgs e)
    {
      SaveTab_Auditing();
    }
    #endregion

    #region Tab: _tpgLogging
    /// <summary>
    /// Saves logging choices on each user change, but not while Load fills the tab.
    /// </summary>
    private void tpgLogging_ControlValueChanged(object sender, EventArgs e)
    {
      if (!_loading)
      {
        SaveTab_Logging();
      }
    }
    #endregion

    #region Tab: _tpgPerformance
    /// <summary>
    /// Saves and then refreshes, so the performance controls follow the choice just made.
    /// </summary>
    private void tpgPerformance_ControlValueChanged(object sender, EventArgs e)
    {
      if (!_loading)
      {
        SaveTab_Performance();
        RefreshTab_Performance();
      }
    }
    #endregion

    void llbHashLink_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
    {
      // Hands the link's LinkData to the shell, which opens it with the system's default handler.
      System.Diagnostics.Process.Start(e.Link.LinkData.ToString());
    }
    #region ValidationThread-handlers
    /// <summary>
    /// Polls the validation thread from the UI thread, so grid and label updates never run on the
    /// background thread.
    /// </summary>
    void tmrValidate_Tick(object myObject, EventArgs myEventArgs)
    {
      // update our nice little label
      lblValidationStatus.Text = _validationThread.StatusString;

      // success or failure, if the status is idle and the last update was before the end of validation, we should
      // refresh the user interface to reflect any problems detected by the validation process.
      DateTime lastValidation = _validationThread.LastStatusChange;

      // _lastUpdatedErrorsAndWarnings starts at DateTime.MinValue, so the first finished
      // validation is always shown; e.g. if validation went idle with a status time 5 s after the
      // last update, results are shown and the stamp moves to that time, and later ticks skip
      // until the thread's status changes again.
      if (_lastUpdatedErrorsAndWarnings < lastValidation && _validationThread.IsIdle)
      {
        ShowValidationResults();
        RefreshTab();
        _lastUpdatedErrorsAndWarnings = lastValidation;
      }
    }
    #endregion

  }
}
