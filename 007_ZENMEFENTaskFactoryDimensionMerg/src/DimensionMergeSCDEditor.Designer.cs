using Microsoft.DataWarehouse.Controls;
namespace ZENMEFEN.TaskFactory.DimensionMerge
{
	partial class DimensionMergeSCDEditor
	{
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle5 = new System.Windows.Forms.DataGridViewCellStyle();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle7 = new System.Windows.Forms.DataGridViewCellStyle();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle9 = new System.Windows.Forms.DataGridViewCellStyle();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DimensionMergeSCDEditor));
			this.btnFinish = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.ttpTip = new System.Windows.Forms.ToolTip(this.components);
			this.tabSCDConfig = new System.Windows.Forms.TabControl();
			this.tpgExistingDimensionInputColumnDefinition = new System.Windows.Forms.TabPage();
			this.lblExistingDimensionInputColumnDefinitionInstructions = new System.Windows.Forms.Label();
			this.dgvExistingDimensionInputColumnDefinitions = new System.Windows.Forms.DataGridView();
			this.tpgColumnMapping = new System.Windows.Forms.TabPage();
			this.spcColumnMapping = new System.Windows.Forms.SplitContainer();
			this.SpecialInputColumnMappingBottom = new System.Windows.Forms.Panel();
			this.btnRemoveAllSpecialMembersColumnMappings = new System.Windows.Forms.Button();
			this.btnAutoMapSpecialMembersColumns = new System.Windows.Forms.Button();
			this.panel1 = new System.Windows.Forms.Panel();
			this.dmsColumnMap_Special = new Microsoft.DataTransformationServices.Design.DtsMappingSurfaceControl();
			this.SourceColumnMappingsPanel = new System.Windows.Forms.Panel();
			this.dmsColumnMap_Source = new Microsoft.DataTransformationServices.Design.DtsMappingSurfaceControl();
			this.SourceMappingsBottomButtonsPanel = new System.Windows.Forms.Panel();
			this.btnRemoveAllSourceSystemColumnMappings = new System.Windows.Forms.Button();
			this.btnAutoMapSourceSystemColumns = new System.Windows.Forms.Button();
			this.tpgRowChangeDetection = new System.Windows.Forms.TabPage();
			this.lblRowChangeDetectionInstructions = new System.Windows.Forms.Label();
			this.dgvRowChangeDetection = new System.Windows.Forms.DataGridView();
			this.tpgSCD2DateHandling = new System.Windows.Forms.TabPage();
			this.DatePreviewLabel = new System.Windows.Forms.Label();
			this.MillisecondPrecisionTextbox = new System.Windows.Forms.TextBox();
			this.MillisecondPrecisionLabel = new System.Windows.Forms.Label();
			this.expiryDatePicker = new DevExpress.XtraEditors.DateEdit();
			this.cboSCD2SpecificExpiry = new System.Windows.Forms.ComboBox();
			this.lblSCD2GapGranularityUnit = new System.Windows.Forms.Label();
			this.cboSCD2GapGranularityUnit = new System.Windows.Forms.ComboBox();
			this.txtCurrentMemberFalse = new System.Windows.Forms.TextBox();
			this.lblCurrentMemberFalse = new System.Windows.Forms.Label();
			this.txtCurrentMemberTrue = new System.Windows.Forms.TextBox();
			this.lblCurrentMemberTrue = new System.Windows.Forms.Label();
			this.lblSCD2CurrentMemberIndicator = new System.Windows.Forms.Label();
			this.lblSCD2NowDateVar = new System.Windows.Forms.Label();
			this.cboSCD2NowDateVar = new System.Windows.Forms.ComboBox();
			this.cboSCD2GapOffset = new System.Windows.Forms.ComboBox();
			this.lblSCD2GapOffset = new System.Windows.Forms.Label();
			this.cboSCD2LastExpiry = new System.Windows.Forms.ComboBox();
			this.lblSCD2LastExpiry = new System.Windows.Forms.Label();
			this.tpgSurrogateKeyHandling = new System.Windows.Forms.TabPage();
			this.rbtSurrogateKeyMaintained = new System.Windows.Forms.RadioButton();
			this.rbtSurrogateKeyNotMaintained = new System.Windows.Forms.RadioButton();
			this.pnlSurrogateKeySeed = new System.Windows.Forms.Panel();
			this.chkSurrogateKeySeedVariableGuarantee = new System.Windows.Forms.CheckBox();
			this.lblSurrogateKeySeed = new System.Windows.Forms.Label();
			this.nudSurrogateKeySeed = new System.Windows.Forms.NumericUpDown();
			this.cboSurrogateKeySeedVars = new System.Windows.Forms.ComboBox();
			this.rbtSurrogateKeySeedManual = new System.Windows.Forms.RadioButton();
			this.rbtSurrogateKeySeedVariable = new System.Windows.Forms.RadioButton();
			this.pnlSurrogateKeyIncrement = new System.Windows.Forms.Panel();
			this.nudSurrogateKeyIncrement = new System.Windows.Forms.NumericUpDown();
			this.lblSurrogateKeyIncrement = new System.Windows.Forms.Label();
			this.cboSurrogateKeyIncrementVars = new System.Windows.Forms.ComboBox();
			this.rbtSurrogateKeyIncrementManual = new System.Windows.Forms.RadioButton();
			this.rbtSurrogateKeyIncrementVariable = new System.Windows.Forms.RadioButton();
			this.tpgInferredMember = new System.Windows.Forms.TabPage();
			this.txtInferredValueFalse = new System.Windows.Forms.TextBox();
			this.lblInferredMemberFalse = new System.Windows.Forms.Label();
			this.txtInferredValueTrue = new System.Windows.Forms.TextBox();
			this.label2 = new System.Windows.Forms.Label();
			this.lblInferredMemberTrue = new System.Windows.Forms.Label();
			this.lblInferredMemberBehaviour = new System.Windows.Forms.Label();
			this.tpgOutputColumnSelection = new System.Windows.Forms.TabPage();
			this.chkRouteRowsToAnotherOutput = new System.Windows.Forms.CheckBox();
			this.btnExcludeOptionalColumns = new System.Windows.Forms.Button();
			this.btnIncludeRecommendedColumns = new System.Windows.Forms.Button();
			this.btnExcludeAllColumns = new System.Windows.Forms.Button();
			this.btnIncludeAllColumns = new System.Windows.Forms.Button();
			this.chkSuppressOutputNotAttachedWarning = new System.Windows.Forms.CheckBox();
			this.lblOutputNotAttached = new System.Windows.Forms.Label();
			this.dgvOutputColumnSelection = new System.Windows.Forms.DataGridView();
			this.lblOutputName = new System.Windows.Forms.Label();
			this.cboOutputName = new System.Windows.Forms.ComboBox();
			this.tpgAuditing = new System.Windows.Forms.TabPage();
			this.pnlIOCounters = new System.Windows.Forms.Panel();
			this.cboCounterOutput_Deleted = new System.Windows.Forms.ComboBox();
			this.lblCounterOutput_Deleted = new System.Windows.Forms.Label();
			this.cboCounterOutput_SCD2New = new System.Windows.Forms.ComboBox();
			this.lblCounterOutput_SCD2New = new System.Windows.Forms.Label();
			this.dgvAuditingColumnSetup = new System.Windows.Forms.DataGridView();
			this.cboCounterOutput_InvalidInput = new System.Windows.Forms.ComboBox();
			this.lblCounterOutput_InvalidInput = new System.Windows.Forms.Label();
			this.cboCounterOutput_SCD2Expired = new System.Windows.Forms.ComboBox();
			this.lblCounterOutput_SCD2Expired = new System.Windows.Forms.Label();
			this.cboCounterOutput_SCD1Update = new System.Windows.Forms.ComboBox();
			this.lblCounterOutput_SCD1Update = new System.Windows.Forms.Label();
			this.cboCounterOutput_New = new System.Windows.Forms.ComboBox();
			this.lblCounterOutput_New = new System.Windows.Forms.Label();
			this.cboCounterOutput_Unchanged = new System.Windows.Forms.ComboBox();
			this.lblCounterOutput_Unchanged = new System.Windows.Forms.Label();
			this.cboCounterInput_SpecialMembers = new System.Windows.Forms.ComboBox();
			this.lblCounterInput_SpecialMembers = new System.Windows.Forms.Label();
			this.cboCounterInput_SourceSystem = new System.Windows.Forms.ComboBox();
			this.lblCounterInput_SourceSystem = new System.Windows.Forms.Label();
			this.cboCounterInput_ExistingDimension = new System.Windows.Forms.ComboBox();
			this.lblCounterInput_ExistingDimension = new System.Windows.Forms.Label();
			this.tpgLogging = new System.Windows.Forms.TabPage();
			this.chkDebugThreading = new System.Windows.Forms.CheckBox();
			this.chkDebugOutput = new System.Windows.Forms.CheckBox();
			this.chkDebugSCDProcessing = new System.Windows.Forms.CheckBox();
			this.chkDebugBKMatching = new System.Windows.Forms.CheckBox();
			this.chkDebugBKInput = new System.Windows.Forms.CheckBox();
			this.chkDebugAPI = new System.Windows.Forms.CheckBox();
			this.chkDebugStatus = new System.Windows.Forms.CheckBox();
			this.tpgPerformance = new System.Windows.Forms.TabPage();
			this.PerformancePanel = new System.Windows.Forms.Panel();
			this.gbxWarningSuppression = new System.Windows.Forms.GroupBox();
			this.chkSuppressWarningSKOptimized = new System.Windows.Forms.CheckBox();
			this.chkSuppressWarningSurrogateKey = new System.Windows.Forms.CheckBox();
			this.chkSuppressWarningSortOptimized = new System.Windows.Forms.CheckBox();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.chkTreatGuidsAsSqlGuids = new System.Windows.Forms.CheckBox();
			this.chkUseMemoryOptimizedMode = new System.Windows.Forms.CheckBox();
			this.grpThreading = new System.Windows.Forms.GroupBox();
			this.rbtThreadingDisabled = new System.Windows.Forms.RadioButton();
			this.nudThreadingManualCount = new System.Windows.Forms.NumericUpDown();
			this.rbtThreadingManual = new System.Windows.Forms.RadioButton();
			this.rbtThreadingAutomatic = new System.Windows.Forms.RadioButton();
			this.grpTimeout = new System.Windows.Forms.GroupBox();
			this.nudTimeout = new System.Windows.Forms.NumericUpDown();
			this.lblTimeout = new System.Windows.Forms.Label();
			this.grpHashing = new System.Windows.Forms.GroupBox();
			this.llbHashLink = new System.Windows.Forms.LinkLabel();
			this.lblHashingAlgorithm = new System.Windows.Forms.Label();
			this.cboHashingAlgorithm = new System.Windows.Forms.ComboBox();
			this.tpgAbout = new System.Windows.Forms.TabPage();
			this.rtbAbout = new System.Windows.Forms.RichTextBox();
			this.messageList1 = new Microsoft.DataTransformationServices.Design.Controls.MessageList();
			this.btnNext = new System.Windows.Forms.Button();
			this.btnBack = new System.Windows.Forms.Button();
			this.bndExistingDimensionInputColumnDefinitionRowset = new System.Windows.Forms.BindingSource(this.components);
			this.bndExistingDimensionInputAllSCDColumnTypes = new System.Windows.Forms.BindingSource(this.components);
			this.bndExistingDimensionAvailableSCDColumnTypes = new System.Windows.Forms.BindingSource(this.components);
			this.dgvWarningsAndErrors = new System.Windows.Forms.DataGridView();
			this.tmrValidate = new System.Windows.Forms.Timer(this.components);
			this.bndRowChangeDetectionRowset = new System.Windows.Forms.BindingSource(this.components);
			this.bndAuditColumnRowset = new System.Windows.Forms.BindingSource(this.components);
			this.bndOutputColumnDefinitionRowset = new System.Windows.Forms.BindingSource(this.components);
			this.lblValidationStatus = new System.Windows.Forms.Label();
			this.splitContainerControl1 = new DevExpress.XtraEditors.SplitContainerControl();
			this.WarningsPanel = new System.Windows.Forms.Panel();
			this.PanelControl1.SuspendLayout();
			this.tabSCDConfig.SuspendLayout();
			this.tpgExistingDimensionInputColumnDefinition.SuspendLayout();
			this.tpgColumnMapping.SuspendLayout();
			this.spcColumnMapping.Panel1.SuspendLayout();
			this.spcColumnMapping.Panel2.SuspendLayout();
			this.spcColumnMapping.SuspendLayout();
			this.SpecialInputColumnMappingBottom.SuspendLayout();
			this.panel1.SuspendLayout();
			this.SourceColumnMappingsPanel.SuspendLayout();
			this.SourceMappingsBottomButtonsPanel.SuspendLayout();
			this.tpgRowChangeDetection.SuspendLayout();
			this.tpgSCD2DateHandling.SuspendLayout();
			this.tpgSurrogateKeyHandling.SuspendLayout();
			this.pnlSurrogateKeySeed.SuspendLayout();
			this.pnlSurrogateKeyIncrement.SuspendLayout();
			this.tpgInferredMember.SuspendLayout();
			this.tpgOutputColumnSelection.SuspendLayout();
			this.tpgAuditing.SuspendLayout();
			this.pnlIOCounters.SuspendLayout();
			this.tpgLogging.SuspendLayout();
			this.tpgPerformance.SuspendLayout();
			this.PerformancePanel.SuspendLayout();
			this.gbxWarningSuppression.SuspendLayout();
			this.groupBox1.SuspendLayout();
			this.grpThreading.SuspendLayout();
			this.grpTimeout.SuspendLayout();
			this.grpHashing.SuspendLayout();
			this.tpgAbout.SuspendLayout();
			this.splitContainerControl1.SuspendLayout();
			this.WarningsPanel.SuspendLayout();
			this.SuspendLayout();
			// 
			// PanelControl1
			// 
			this.PanelControl1.Appearance.BackColor = System.Drawing.Color.White;
			this.PanelControl1.Appearance.Options.UseBackColor = true;
			this.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat;
			this.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = false;
			this.PanelControl1.Size = new System.Drawing.Size(874, 59);
			// 
			// TaskNameLabel
			// 
			this.TaskNameLabel.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
			this.TaskNameLabel.Appearance.Options.UseFont = true;
			// 
			// HelpPanel
			// 
			this.HelpPanel.EditionLinkUrl = "";
			this.HelpPanel.Location = new System.Drawing.Point(0, 612);
			this.HelpPanel.Size = new System.Drawing.Size(874, 74);
			// 
			// IconPictureBox
			// 
			this.IconPictureBox.Location = new System.Drawing.Point(1390, 5);
			// 
			// btnFinish
			// 
			this.btnFinish.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnFinish.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnFinish.Location = new System.Drawing.Point(706, 583);
			this.btnFinish.Name = "btnFinish";
			this.btnFinish.Size = new System.Drawing.Size(75, 23);
			this.btnFinish.TabIndex = 90;
			this.btnFinish.Text = ">> Finish";
			this.btnFinish.UseVisualStyleBackColor = true;
			this.btnFinish.Click += new System.EventHandler(this.btnFinish_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(787, 583);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 91;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.UseVisualStyleBackColor = true;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// ttpTip
			// 
			this.ttpTip.IsBalloon = true;
			this.ttpTip.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info;
			// 
			// tabSCDConfig
			// 
			this.tabSCDConfig.Controls.Add(this.tpgExistingDimensionInputColumnDefinition);
			this.tabSCDConfig.Controls.Add(this.tpgColumnMapping);
			this.tabSCDConfig.Controls.Add(this.tpgRowChangeDetection);
			this.tabSCDConfig.Controls.Add(this.tpgSCD2DateHandling);
			this.tabSCDConfig.Controls.Add(this.tpgSurrogateKeyHandling);
			this.tabSCDConfig.Controls.Add(this.tpgInferredMember);
			this.tabSCDConfig.Controls.Add(this.tpgOutputColumnSelection);
			this.tabSCDConfig.Controls.Add(this.tpgAuditing);
			this.tabSCDConfig.Controls.Add(this.tpgLogging);
			this.tabSCDConfig.Controls.Add(this.tpgPerformance);
			this.tabSCDConfig.Controls.Add(this.tpgAbout);
			this.tabSCDConfig.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tabSCDConfig.Location = new System.Drawing.Point(0, 0);
			this.tabSCDConfig.Name = "tabSCDConfig";
			this.tabSCDConfig.SelectedIndex = 0;
			this.tabSCDConfig.Size = new System.Drawing.Size(848, 409);
			this.tabSCDConfig.TabIndex = 1;
			this.tabSCDConfig.Selecting += new System.Windows.Forms.TabControlCancelEventHandler(this.tabSCDConfig_Selecting);
			this.tabSCDConfig.Deselecting += new System.Windows.Forms.TabControlCancelEventHandler(this.tabSCDConfig_Deselecting);
			// 
			// tpgExistingDimensionInputColumnDefinition
			// 
			this.tpgExistingDimensionInputColumnDefinition.Controls.Add(this.lblExistingDimensionInputColumnDefinitionInstructions);
			this.tpgExistingDimensionInputColumnDefinition.Controls.Add(this.dgvExistingDimensionInputColumnDefinitions);
			this.tpgExistingDimensionInputColumnDefinition.Location = new System.Drawing.Point(4, 22);
			this.tpgExistingDimensionInputColumnDefinition.Name = "tpgExistingDimensionInputColumnDefinition";
			this.tpgExistingDimensionInputColumnDefinition.Padding = new System.Windows.Forms.Padding(3);
			this.tpgExistingDimensionInputColumnDefinition.Size = new System.Drawing.Size(840, 383);
			this.tpgExistingDimensionInputColumnDefinition.TabIndex = 0;
			this.tpgExistingDimensionInputColumnDefinition.Text = "Existing Dimension Input Column Definitions";
			this.tpgExistingDimensionInputColumnDefinition.UseVisualStyleBackColor = true;
			// 
			// lblExistingDimensionInputColumnDefinitionInstructions
			// 
			this.lblExistingDimensionInputColumnDefinitionInstructions.AutoSize = true;
			this.lblExistingDimensionInputColumnDefinitionInstructions.Location = new System.Drawing.Point(3, 3);
			this.lblExistingDimensionInputColumnDefinitionInstructions.Name = "lblExistingDimensionInputColumnDefinitionInstructions";
			this.lblExistingDimensionInputColumnDefinitionInstructions.Size = new System.Drawing.Size(412, 13);
			this.lblExistingDimensionInputColumnDefinitionInstructions.TabIndex = 2;
			this.lblExistingDimensionInputColumnDefinitionInstructions.Text = "Identify how each column in the existing dimension participates in the SCD transf" +
    "orm";
			// 
			// dgvExistingDimensionInputColumnDefinitions
			// 
			this.dgvExistingDimensionInputColumnDefinitions.AllowUserToAddRows = false;
			this.dgvExistingDimensionInputColumnDefinitions.AllowUserToDeleteRows = false;
			this.dgvExistingDimensionInputColumnDefinitions.AllowUserToResizeRows = false;
			dataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Info;
			this.dgvExistingDimensionInputColumnDefinitions.AlternatingRowsDefaultCellStyle = dataGridViewCellStyle5;
			this.dgvExistingDimensionInputColumnDefinitions.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.dgvExistingDimensionInputColumnDefinitions.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dgvExistingDimensionInputColumnDefinitions.Location = new System.Drawing.Point(0, 16);
			this.dgvExistingDimensionInputColumnDefinitions.Name = "dgvExistingDimensionInputColumnDefinitions";
			this.dgvExistingDimensionInputColumnDefinitions.RowHeadersVisible = false;
			this.dgvExistingDimensionInputColumnDefinitions.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
			this.dgvExistingDimensionInputColumnDefinitions.Size = new System.Drawing.Size(837, 361);
			this.dgvExistingDimensionInputColumnDefinitions.TabIndex = 3;
			this.dgvExistingDimensionInputColumnDefinitions.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.dgvExistingDimensionInputColumnDefinition_CellBeginEdit);
			this.dgvExistingDimensionInputColumnDefinitions.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvExistingDimensionInputColumnDefinition_CellEndEdit);
			this.dgvExistingDimensionInputColumnDefinitions.CellEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvExistingDimensionInputColumnDefinitions_CellEnter);
			this.dgvExistingDimensionInputColumnDefinitions.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.ignoreDataGridViewDataError);
			// 
			// tpgColumnMapping
			// 
			this.tpgColumnMapping.Controls.Add(this.spcColumnMapping);
			this.tpgColumnMapping.Location = new System.Drawing.Point(4, 22);
			this.tpgColumnMapping.Name = "tpgColumnMapping";
			this.tpgColumnMapping.Padding = new System.Windows.Forms.Padding(3);
			this.tpgColumnMapping.Size = new System.Drawing.Size(840, 383);
			this.tpgColumnMapping.TabIndex = 2;
			this.tpgColumnMapping.Text = "Column Mapping";
			this.tpgColumnMapping.UseVisualStyleBackColor = true;
			// 
			// spcColumnMapping
			// 
			this.spcColumnMapping.Dock = System.Windows.Forms.DockStyle.Fill;
			this.spcColumnMapping.Location = new System.Drawing.Point(3, 3);
			this.spcColumnMapping.Name = "spcColumnMapping";
			this.spcColumnMapping.Orientation = System.Windows.Forms.Orientation.Horizontal;
			// 
			// spcColumnMapping.Panel1
			// 
			this.spcColumnMapping.Panel1.Controls.Add(this.SpecialInputColumnMappingBottom);
			this.spcColumnMapping.Panel1.Controls.Add(this.panel1);
			// 
			// spcColumnMapping.Panel2
			// 
			this.spcColumnMapping.Panel2.Controls.Add(this.SourceColumnMappingsPanel);
			this.spcColumnMapping.Panel2.Controls.Add(this.SourceMappingsBottomButtonsPanel);
			this.spcColumnMapping.Size = new System.Drawing.Size(834, 377);
			this.spcColumnMapping.SplitterDistance = 178;
			this.spcColumnMapping.TabIndex = 0;
			// 
			// SpecialInputColumnMappingBottom
			// 
			this.SpecialInputColumnMappingBottom.Controls.Add(this.btnRemoveAllSpecialMembersColumnMappings);
			this.SpecialInputColumnMappingBottom.Controls.Add(this.btnAutoMapSpecialMembersColumns);
			this.SpecialInputColumnMappingBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.SpecialInputColumnMappingBottom.Location = new System.Drawing.Point(0, 148);
			this.SpecialInputColumnMappingBottom.Name = "SpecialInputColumnMappingBottom";
			this.SpecialInputColumnMappingBottom.Size = new System.Drawing.Size(834, 30);
			this.SpecialInputColumnMappingBottom.TabIndex = 8;
			// 
			// btnRemoveAllSpecialMembersColumnMappings
			// 
			this.btnRemoveAllSpecialMembersColumnMappings.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnRemoveAllSpecialMembersColumnMappings.Location = new System.Drawing.Point(567, 4);
			this.btnRemoveAllSpecialMembersColumnMappings.Name = "btnRemoveAllSpecialMembersColumnMappings";
			this.btnRemoveAllSpecialMembersColumnMappings.Size = new System.Drawing.Size(129, 23);
			this.btnRemoveAllSpecialMembersColumnMappings.TabIndex = 5;
			this.btnRemoveAllSpecialMembersColumnMappings.Text = "Remove All Mappings";
			this.btnRemoveAllSpecialMembersColumnMappings.UseVisualStyleBackColor = true;
			this.btnRemoveAllSpecialMembersColumnMappings.Click += new System.EventHandler(this.btnRemoveAllSpecialMembersColumnMappings_Click);
			// 
			// btnAutoMapSpecialMembersColumns
			// 
			this.btnAutoMapSpecialMembersColumns.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnAutoMapSpecialMembersColumns.Location = new System.Drawing.Point(702, 4);
			this.btnAutoMapSpecialMembersColumns.Name = "btnAutoMapSpecialMembersColumns";
			this.btnAutoMapSpecialMembersColumns.Size = new System.Drawing.Size(129, 23);
			this.btnAutoMapSpecialMembersColumns.TabIndex = 6;
			this.btnAutoMapSpecialMembersColumns.Text = "Auto-Map";
			this.btnAutoMapSpecialMembersColumns.UseVisualStyleBackColor = true;
			this.btnAutoMapSpecialMembersColumns.Click += new System.EventHandler(this.btnAutoMapSpecialMembersColumns_Click);
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.dmsColumnMap_Special);
			this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel1.Location = new System.Drawing.Point(0, 0);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(834, 178);
			this.panel1.TabIndex = 7;
			// 
			// dmsColumnMap_Special
			// 
			this.dmsColumnMap_Special.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.dmsColumnMap_Special.ConnectorStyle = Microsoft.DataWarehouse.Controls.MappingSurfaceControl.MappingConnectorStyle.Line;
			this.dmsColumnMap_Special.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dmsColumnMap_Special.EdgeDirectednessStyle = Microsoft.DataWarehouse.Controls.MappingSurfaceControl.EdgeDirectedness.Undirected;
			this.dmsColumnMap_Special.IsConnectionSelectable = true;
			this.dmsColumnMap_Special.Location = new System.Drawing.Point(0, 0);
			this.dmsColumnMap_Special.Name = "dmsColumnMap_Special";
			this.dmsColumnMap_Special.Size = new System.Drawing.Size(834, 178);
			this.dmsColumnMap_Special.TabIndex = 4;
			this.dmsColumnMap_Special.TwoTables = false;
			// 
			// SourceColumnMappingsPanel
			// 
			this.SourceColumnMappingsPanel.Controls.Add(this.dmsColumnMap_Source);
			this.SourceColumnMappingsPanel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.SourceColumnMappingsPanel.Location = new System.Drawing.Point(0, 0);
			this.SourceColumnMappingsPanel.Name = "SourceColumnMappingsPanel";
			this.SourceColumnMappingsPanel.Size = new System.Drawing.Size(834, 165);
			this.SourceColumnMappingsPanel.TabIndex = 11;
			// 
			// dmsColumnMap_Source
			// 
			this.dmsColumnMap_Source.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.dmsColumnMap_Source.ConnectorStyle = Microsoft.DataWarehouse.Controls.MappingSurfaceControl.MappingConnectorStyle.Line;
			this.dmsColumnMap_Source.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dmsColumnMap_Source.EdgeDirectednessStyle = Microsoft.DataWarehouse.Controls.MappingSurfaceControl.EdgeDirectedness.Undirected;
			this.dmsColumnMap_Source.IsConnectionSelectable = true;
			this.dmsColumnMap_Source.Location = new System.Drawing.Point(0, 0);
			this.dmsColumnMap_Source.Name = "dmsColumnMap_Source";
			this.dmsColumnMap_Source.Size = new System.Drawing.Size(834, 165);
			this.dmsColumnMap_Source.TabIndex = 7;
			this.dmsColumnMap_Source.TwoTables = false;
			// 
			// SourceMappingsBottomButtonsPanel
			// 
			this.SourceMappingsBottomButtonsPanel.Controls.Add(this.btnRemoveAllSourceSystemColumnMappings);
			this.SourceMappingsBottomButtonsPanel.Controls.Add(this.btnAutoMapSourceSystemColumns);
			this.SourceMappingsBottomButtonsPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.SourceMappingsBottomButtonsPanel.Location = new System.Drawing.Point(0, 165);
			this.SourceMappingsBottomButtonsPanel.Name = "SourceMappingsBottomButtonsPanel";
			this.SourceMappingsBottomButtonsPanel.Size = new System.Drawing.Size(834, 30);
			this.SourceMappingsBottomButtonsPanel.TabIndex = 10;
			// 
			// btnRemoveAllSourceSystemColumnMappings
			// 
			this.btnRemoveAllSourceSystemColumnMappings.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnRemoveAllSourceSystemColumnMappings.Location = new System.Drawing.Point(567, 3);
			this.btnRemoveAllSourceSystemColumnMappings.Name = "btnRemoveAllSourceSystemColumnMappings";
			this.btnRemoveAllSourceSystemColumnMappings.Size = new System.Drawing.Size(129, 23);
			this.btnRemoveAllSourceSystemColumnMappings.TabIndex = 8;
			this.btnRemoveAllSourceSystemColumnMappings.Text = "Remove All Mappings";
			this.btnRemoveAllSourceSystemColumnMappings.UseVisualStyleBackColor = true;
			this.btnRemoveAllSourceSystemColumnMappings.Click += new System.EventHandler(this.btnRemoveAllSourceSystemColumnMappings_Click);
			// 
			// btnAutoMapSourceSystemColumns
			// 
			this.btnAutoMapSourceSystemColumns.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnAutoMapSourceSystemColumns.Location = new System.Drawing.Point(702, 3);
			this.btnAutoMapSourceSystemColumns.Name = "btnAutoMapSourceSystemColumns";
			this.btnAutoMapSourceSystemColumns.Size = new System.Drawing.Size(129, 23);
			this.btnAutoMapSourceSystemColumns.TabIndex = 9;
			this.btnAutoMapSourceSystemColumns.Text = "Auto-Map";
			this.btnAutoMapSourceSystemColumns.UseVisualStyleBackColor = true;
			this.btnAutoMapSourceSystemColumns.Click += new System.EventHandler(this.btnAutoMapSourceSystemColumns_Click);
			// 
			// tpgRowChangeDetection
			// 
			this.tpgRowChangeDetection.Controls.Add(this.lblRowChangeDetectionInstructions);
			this.tpgRowChangeDetection.Controls.Add(this.dgvRowChangeDetection);
			this.tpgRowChangeDetection.Location = new System.Drawing.Point(4, 22);
			this.tpgRowChangeDetection.Name = "tpgRowChangeDetection";
			this.tpgRowChangeDetection.Padding = new System.Windows.Forms.Padding(3);
			this.tpgRowChangeDetection.Size = new System.Drawing.Size(840, 383);
			this.tpgRowChangeDetection.TabIndex = 9;
			this.tpgRowChangeDetection.Text = "Row Change Detection";
			this.tpgRowChangeDetection.UseVisualStyleBackColor = true;
			// 
			// lblRowChangeDetectionInstructions
			// 
			this.lblRowChangeDetectionInstructions.AutoSize = true;
			this.lblRowChangeDetectionInstructions.Location = new System.Drawing.Point(3, 3);
			this.lblRowChangeDetectionInstructions.Name = "lblRowChangeDetectionInstructions";
			this.lblRowChangeDetectionInstructions.Size = new System.Drawing.Size(338, 13);
			this.lblRowChangeDetectionInstructions.TabIndex = 10;
			this.lblRowChangeDetectionInstructions.Text = "Identify how each column detects changes, and if nulls are permitted";
			// 
			// dgvRowChangeDetection
			// 
			this.dgvRowChangeDetection.AllowUserToAddRows = false;
			this.dgvRowChangeDetection.AllowUserToDeleteRows = false;
			this.dgvRowChangeDetection.AllowUserToResizeRows = false;
			dataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Info;
			this.dgvRowChangeDetection.AlternatingRowsDefaultCellStyle = dataGridViewCellStyle7;
			this.dgvRowChangeDetection.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.dgvRowChangeDetection.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dgvRowChangeDetection.Location = new System.Drawing.Point(3, 19);
			this.dgvRowChangeDetection.Name = "dgvRowChangeDetection";
			this.dgvRowChangeDetection.RowHeadersVisible = false;
			this.dgvRowChangeDetection.Size = new System.Drawing.Size(821, 364);
			this.dgvRowChangeDetection.TabIndex = 11;
			// 
			// tpgSCD2DateHandling
			// 
			this.tpgSCD2DateHandling.Controls.Add(this.DatePreviewLabel);
			this.tpgSCD2DateHandling.Controls.Add(this.MillisecondPrecisionTextbox);
			this.tpgSCD2DateHandling.Controls.Add(this.MillisecondPrecisionLabel);
			this.tpgSCD2DateHandling.Controls.Add(this.expiryDatePicker);
			this.tpgSCD2DateHandling.Controls.Add(this.cboSCD2SpecificExpiry);
			this.tpgSCD2DateHandling.Controls.Add(this.lblSCD2GapGranularityUnit);
			this.tpgSCD2DateHandling.Controls.Add(this.cboSCD2GapGranularityUnit);
			this.tpgSCD2DateHandling.Controls.Add(this.txtCurrentMemberFalse);
			this.tpgSCD2DateHandling.Controls.Add(this.lblCurrentMemberFalse);
			this.tpgSCD2DateHandling.Controls.Add(this.txtCurrentMemberTrue);
			this.tpgSCD2DateHandling.Controls.Add(this.lblCurrentMemberTrue);
			this.tpgSCD2DateHandling.Controls.Add(this.lblSCD2CurrentMemberIndicator);
			this.tpgSCD2DateHandling.Controls.Add(this.lblSCD2NowDateVar);
			this.tpgSCD2DateHandling.Controls.Add(this.cboSCD2NowDateVar);
			this.tpgSCD2DateHandling.Controls.Add(this.cboSCD2GapOffset);
			this.tpgSCD2DateHandling.Controls.Add(this.lblSCD2GapOffset);
			this.tpgSCD2DateHandling.Controls.Add(this.cboSCD2LastExpiry);
			this.tpgSCD2DateHandling.Controls.Add(this.lblSCD2LastExpiry);
			this.tpgSCD2DateHandling.Location = new System.Drawing.Point(4, 22);
			this.tpgSCD2DateHandling.Name = "tpgSCD2DateHandling";
			this.tpgSCD2DateHandling.Padding = new System.Windows.Forms.Padding(3);
			this.tpgSCD2DateHandling.Size = new System.Drawing.Size(840, 383);
			this.tpgSCD2DateHandling.TabIndex = 10;
			this.tpgSCD2DateHandling.Text = "SCD 2 Date Handling";
			this.tpgSCD2DateHandling.UseVisualStyleBackColor = true;
			// 
			// DatePreviewLabel
			// 
			this.DatePreviewLabel.AutoSize = true;
			this.DatePreviewLabel.Location = new System.Drawing.Point(510, 97);
			this.DatePreviewLabel.Name = "DatePreviewLabel";
			this.DatePreviewLabel.Size = new System.Drawing.Size(78, 13);
			this.DatePreviewLabel.TabIndex = 33;
			this.DatePreviewLabel.Text = "[preview date]";
			this.DatePreviewLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// MillisecondPrecisionTextbox
			// 
			this.MillisecondPrecisionTextbox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.MillisecondPrecisionTextbox.Location = new System.Drawing.Point(645, 40);
			this.MillisecondPrecisionTextbox.MaxLength = 1;
			this.MillisecondPrecisionTextbox.Name = "MillisecondPrecisionTextbox";
			this.MillisecondPrecisionTextbox.Size = new System.Drawing.Size(24, 21);
			this.MillisecondPrecisionTextbox.TabIndex = 32;
			this.MillisecondPrecisionTextbox.Visible = false;
			this.MillisecondPrecisionTextbox.TextChanged += new System.EventHandler(this.tpgSCD2DateHandling_ControlValueChanged);
			// 
			// MillisecondPrecisionLabel
			// 
			this.MillisecondPrecisionLabel.AutoSize = true;
			this.MillisecondPrecisionLabel.Location = new System.Drawing.Point(510, 43);
			this.MillisecondPrecisionLabel.Name = "MillisecondPrecisionLabel";
			this.MillisecondPrecisionLabel.Size = new System.Drawing.Size(129, 13);
			this.MillisecondPrecisionLabel.TabIndex = 31;
			this.MillisecondPrecisionLabel.Text = "millisecond precision (1-7)";
			this.MillisecondPrecisionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.MillisecondPrecisionLabel.Visible = false;
			// 
			// expiryDatePicker
			// 
			this.expiryDatePicker.EditValue = null;
			this.expiryDatePicker.Location = new System.Drawing.Point(195, 121);
			this.expiryDatePicker.Name = "expiryDatePicker";
			this.expiryDatePicker.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Style3D;
			this.expiryDatePicker.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
			this.expiryDatePicker.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Style3D;
			this.expiryDatePicker.Properties.DisplayFormat.FormatString = "G";
			this.expiryDatePicker.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom;
			this.expiryDatePicker.Properties.EditFormat.FormatString = "G";
			this.expiryDatePicker.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.Custom;
			this.expiryDatePicker.Properties.Mask.EditMask = "G";
			this.expiryDatePicker.Properties.MaxValue = new System.DateTime(9999, 12, 31, 0, 0, 0, 0);
			this.expiryDatePicker.Properties.MinValue = new System.DateTime(1753, 1, 1, 0, 0, 0, 0);
			this.expiryDatePicker.Properties.VistaTimeProperties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(),
            new DevExpress.XtraEditors.Controls.EditorButton(),
            new DevExpress.XtraEditors.Controls.EditorButton(),
            new DevExpress.XtraEditors.Controls.EditorButton(),
            new DevExpress.XtraEditors.Controls.EditorButton(),
            new DevExpress.XtraEditors.Controls.EditorButton(),
            new DevExpress.XtraEditors.Controls.EditorButton()});
			this.expiryDatePicker.Size = new System.Drawing.Size(310, 22);
			this.expiryDatePicker.TabIndex = 30;
			// 
			// cboSCD2SpecificExpiry
			// 
			this.cboSCD2SpecificExpiry.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboSCD2SpecificExpiry.FormattingEnabled = true;
			this.cboSCD2SpecificExpiry.Location = new System.Drawing.Point(195, 121);
			this.cboSCD2SpecificExpiry.Name = "cboSCD2SpecificExpiry";
			this.cboSCD2SpecificExpiry.Size = new System.Drawing.Size(310, 21);
			this.cboSCD2SpecificExpiry.TabIndex = 29;
			// 
			// lblSCD2GapGranularityUnit
			// 
			this.lblSCD2GapGranularityUnit.AutoSize = true;
			this.lblSCD2GapGranularityUnit.Location = new System.Drawing.Point(10, 43);
			this.lblSCD2GapGranularityUnit.Name = "lblSCD2GapGranularityUnit";
			this.lblSCD2GapGranularityUnit.Size = new System.Drawing.Size(161, 13);
			this.lblSCD2GapGranularityUnit.TabIndex = 27;
			this.lblSCD2GapGranularityUnit.Text = "granularity of eff/exp datetimes";
			this.lblSCD2GapGranularityUnit.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// cboSCD2GapGranularityUnit
			// 
			this.cboSCD2GapGranularityUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboSCD2GapGranularityUnit.FormattingEnabled = true;
			this.cboSCD2GapGranularityUnit.Location = new System.Drawing.Point(195, 40);
			this.cboSCD2GapGranularityUnit.Name = "cboSCD2GapGranularityUnit";
			this.cboSCD2GapGranularityUnit.Size = new System.Drawing.Size(309, 21);
			this.cboSCD2GapGranularityUnit.TabIndex = 28;
			this.cboSCD2GapGranularityUnit.SelectedIndexChanged += new System.EventHandler(this.tpgSCD2DateHandling_ControlValueChanged);
			// 
			// txtCurrentMemberFalse
			// 
			this.txtCurrentMemberFalse.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.txtCurrentMemberFalse.Location = new System.Drawing.Point(76, 200);
			this.txtCurrentMemberFalse.Name = "txtCurrentMemberFalse";
			this.txtCurrentMemberFalse.Size = new System.Drawing.Size(429, 21);
			this.txtCurrentMemberFalse.TabIndex = 26;
			this.txtCurrentMemberFalse.TextChanged += new System.EventHandler(this.tpgSCD2DateHandling_ControlValueChanged);
			// 
			// lblCurrentMemberFalse
			// 
			this.lblCurrentMemberFalse.AutoSize = true;
			this.lblCurrentMemberFalse.Location = new System.Drawing.Point(5, 203);
			this.lblCurrentMemberFalse.Name = "lblCurrentMemberFalse";
			this.lblCurrentMemberFalse.Size = new System.Drawing.Size(69, 13);
			this.lblCurrentMemberFalse.TabIndex = 25;
			this.lblCurrentMemberFalse.Text = "\'False\' value:";
			// 
			// txtCurrentMemberTrue
			// 
			this.txtCurrentMemberTrue.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.txtCurrentMemberTrue.Location = new System.Drawing.Point(76, 174);
			this.txtCurrentMemberTrue.Name = "txtCurrentMemberTrue";
			this.txtCurrentMemberTrue.Size = new System.Drawing.Size(429, 21);
			this.txtCurrentMemberTrue.TabIndex = 24;
			this.txtCurrentMemberTrue.TextChanged += new System.EventHandler(this.tpgSCD2DateHandling_ControlValueChanged);
			// 
			// lblCurrentMemberTrue
			// 
			this.lblCurrentMemberTrue.AutoSize = true;
			this.lblCurrentMemberTrue.Location = new System.Drawing.Point(5, 177);
			this.lblCurrentMemberTrue.Name = "lblCurrentMemberTrue";
			this.lblCurrentMemberTrue.Size = new System.Drawing.Size(66, 13);
			this.lblCurrentMemberTrue.TabIndex = 23;
			this.lblCurrentMemberTrue.Text = "\'True\' value:";
			// 
			// lblSCD2CurrentMemberIndicator
			// 
			this.lblSCD2CurrentMemberIndicator.AutoSize = true;
			this.lblSCD2CurrentMemberIndicator.Location = new System.Drawing.Point(4, 158);
			this.lblSCD2CurrentMemberIndicator.Name = "lblSCD2CurrentMemberIndicator";
			this.lblSCD2CurrentMemberIndicator.Size = new System.Drawing.Size(362, 13);
			this.lblSCD2CurrentMemberIndicator.TabIndex = 22;
			this.lblSCD2CurrentMemberIndicator.Text = "Current Member column is a DT_BOOL - true indicates the current member";
			// 
			// lblSCD2NowDateVar
			// 
			this.lblSCD2NowDateVar.AutoSize = true;
			this.lblSCD2NowDateVar.Location = new System.Drawing.Point(11, 16);
			this.lblSCD2NowDateVar.Name = "lblSCD2NowDateVar";
			this.lblSCD2NowDateVar.Size = new System.Drawing.Size(157, 13);
			this.lblSCD2NowDateVar.TabIndex = 12;
			this.lblSCD2NowDateVar.Text = "variable containing \"now\" value";
			this.lblSCD2NowDateVar.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// cboSCD2NowDateVar
			// 
			this.cboSCD2NowDateVar.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboSCD2NowDateVar.FormattingEnabled = true;
			this.cboSCD2NowDateVar.Location = new System.Drawing.Point(195, 13);
			this.cboSCD2NowDateVar.Name = "cboSCD2NowDateVar";
			this.cboSCD2NowDateVar.Size = new System.Drawing.Size(309, 21);
			this.cboSCD2NowDateVar.TabIndex = 13;
			this.cboSCD2NowDateVar.SelectedIndexChanged += new System.EventHandler(this.tpgSCD2DateHandling_ControlValueChanged);
			// 
			// cboSCD2GapOffset
			// 
			this.cboSCD2GapOffset.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboSCD2GapOffset.FormattingEnabled = true;
			this.cboSCD2GapOffset.Location = new System.Drawing.Point(195, 67);
			this.cboSCD2GapOffset.Name = "cboSCD2GapOffset";
			this.cboSCD2GapOffset.Size = new System.Drawing.Size(309, 21);
			this.cboSCD2GapOffset.TabIndex = 15;
			this.cboSCD2GapOffset.SelectedIndexChanged += new System.EventHandler(this.tpgSCD2DateHandling_ControlValueChanged);
			// 
			// lblSCD2GapOffset
			// 
			this.lblSCD2GapOffset.AutoSize = true;
			this.lblSCD2GapOffset.Location = new System.Drawing.Point(32, 70);
			this.lblSCD2GapOffset.Name = "lblSCD2GapOffset";
			this.lblSCD2GapOffset.Size = new System.Drawing.Size(136, 13);
			this.lblSCD2GapOffset.TabIndex = 14;
			this.lblSCD2GapOffset.Text = "record changes by marking";
			this.lblSCD2GapOffset.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// cboSCD2LastExpiry
			// 
			this.cboSCD2LastExpiry.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboSCD2LastExpiry.FormattingEnabled = true;
			this.cboSCD2LastExpiry.Location = new System.Drawing.Point(195, 94);
			this.cboSCD2LastExpiry.Name = "cboSCD2LastExpiry";
			this.cboSCD2LastExpiry.Size = new System.Drawing.Size(309, 21);
			this.cboSCD2LastExpiry.TabIndex = 20;
			this.cboSCD2LastExpiry.SelectedIndexChanged += new System.EventHandler(this.tpgSCD2DateHandling_ControlValueChanged);
			// 
			// lblSCD2LastExpiry
			// 
			this.lblSCD2LastExpiry.AutoSize = true;
			this.lblSCD2LastExpiry.Location = new System.Drawing.Point(35, 97);
			this.lblSCD2LastExpiry.Name = "lblSCD2LastExpiry";
			this.lblSCD2LastExpiry.Size = new System.Drawing.Size(133, 13);
			this.lblSCD2LastExpiry.TabIndex = 19;
			this.lblSCD2LastExpiry.Text = "last record\'s expiry date is";
			this.lblSCD2LastExpiry.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// tpgSurrogateKeyHandling
			// 
			this.tpgSurrogateKeyHandling.Controls.Add(this.rbtSurrogateKeyMaintained);
			this.tpgSurrogateKeyHandling.Controls.Add(this.rbtSurrogateKeyNotMaintained);
			this.tpgSurrogateKeyHandling.Controls.Add(this.pnlSurrogateKeySeed);
			this.tpgSurrogateKeyHandling.Controls.Add(this.pnlSurrogateKeyIncrement);
			this.tpgSurrogateKeyHandling.Location = new System.Drawing.Point(4, 22);
			this.tpgSurrogateKeyHandling.Name = "tpgSurrogateKeyHandling";
			this.tpgSurrogateKeyHandling.Padding = new System.Windows.Forms.Padding(3);
			this.tpgSurrogateKeyHandling.Size = new System.Drawing.Size(840, 383);
			this.tpgSurrogateKeyHandling.TabIndex = 11;
			this.tpgSurrogateKeyHandling.Text = "Surrogate Key Handling";
			this.tpgSurrogateKeyHandling.UseVisualStyleBackColor = true;
			// 
			// rbtSurrogateKeyMaintained
			// 
			this.rbtSurrogateKeyMaintained.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.rbtSurrogateKeyMaintained.Location = new System.Drawing.Point(7, 47);
			this.rbtSurrogateKeyMaintained.Name = "rbtSurrogateKeyMaintained";
			this.rbtSurrogateKeyMaintained.Size = new System.Drawing.Size(817, 42);
			this.rbtSurrogateKeyMaintained.TabIndex = 28;
			this.rbtSurrogateKeyMaintained.Text = "This component manages Surrogate Key assignment - New rows will have Surrogate Ke" +
    "ys assigned according to the following settings";
			this.rbtSurrogateKeyMaintained.UseVisualStyleBackColor = true;
			this.rbtSurrogateKeyMaintained.CheckedChanged += new System.EventHandler(this.tpgSurrogateKeyHandling_ControlValueChanged);
			// 
			// rbtSurrogateKeyNotMaintained
			// 
			this.rbtSurrogateKeyNotMaintained.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.rbtSurrogateKeyNotMaintained.Checked = true;
			this.rbtSurrogateKeyNotMaintained.Location = new System.Drawing.Point(7, 7);
			this.rbtSurrogateKeyNotMaintained.Name = "rbtSurrogateKeyNotMaintained";
			this.rbtSurrogateKeyNotMaintained.Size = new System.Drawing.Size(817, 34);
			this.rbtSurrogateKeyNotMaintained.TabIndex = 27;
			this.rbtSurrogateKeyNotMaintained.TabStop = true;
			this.rbtSurrogateKeyNotMaintained.Text = "Surrogate Key assignment is managed somewhere else (i.e. using a SQL Identity colu" +
    "mn) - Pass through existing Surrogate Keys, but do not assign new keys to new row" +
    "s";
			this.rbtSurrogateKeyNotMaintained.UseVisualStyleBackColor = true;
			this.rbtSurrogateKeyNotMaintained.CheckedChanged += new System.EventHandler(this.tpgSurrogateKeyHandling_ControlValueChanged);
			// 
			// pnlSurrogateKeySeed
			// 
			this.pnlSurrogateKeySeed.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.pnlSurrogateKeySeed.Controls.Add(this.chkSurrogateKeySeedVariableGuarantee);
			this.pnlSurrogateKeySeed.Controls.Add(this.lblSurrogateKeySeed);
			this.pnlSurrogateKeySeed.Controls.Add(this.nudSurrogateKeySeed);
			this.pnlSurrogateKeySeed.Controls.Add(this.cboSurrogateKeySeedVars);
			this.pnlSurrogateKeySeed.Controls.Add(this.rbtSurrogateKeySeedManual);
			this.pnlSurrogateKeySeed.Controls.Add(this.rbtSurrogateKeySeedVariable);
			this.pnlSurrogateKeySeed.Location = new System.Drawing.Point(3, 95);
			this.pnlSurrogateKeySeed.Name = "pnlSurrogateKeySeed";
			this.pnlSurrogateKeySeed.Size = new System.Drawing.Size(821, 110);
			this.pnlSurrogateKeySeed.TabIndex = 10;
			// 
			// chkSurrogateKeySeedVariableGuarantee
			// 
			this.chkSurrogateKeySeedVariableGuarantee.Location = new System.Drawing.Point(142, 50);
			this.chkSurrogateKeySeedVariableGuarantee.Name = "chkSurrogateKeySeedVariableGuarantee";
			this.chkSurrogateKeySeedVariableGuarantee.Size = new System.Drawing.Size(266, 56);
			this.chkSurrogateKeySeedVariableGuarantee.TabIndex = 34;
			this.chkSurrogateKeySeedVariableGuarantee.Text = "variable is set to a value appropriate for immediate inputColumnDefinition - " +
    "scanning the inputs to verify the seed is NOT required";
			this.chkSurrogateKeySeedVariableGuarantee.UseVisualStyleBackColor = true;
			this.chkSurrogateKeySeedVariableGuarantee.CheckedChanged += new System.EventHandler(this.tpgSurrogateKeyHandling_ControlValueChanged);
			// 
			// lblSurrogateKeySeed
			// 
			this.lblSurrogateKeySeed.AutoSize = true;
			this.lblSurrogateKeySeed.Location = new System.Drawing.Point(40, 5);
			this.lblSurrogateKeySeed.Name = "lblSurrogateKeySeed";
			this.lblSurrogateKeySeed.Size = new System.Drawing.Size(31, 13);
			this.lblSurrogateKeySeed.TabIndex = 29;
			this.lblSurrogateKeySeed.Text = "Seed";
			this.lblSurrogateKeySeed.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// nudSurrogateKeySeed
			// 
			this.nudSurrogateKeySeed.Location = new System.Drawing.Point(143, 3);
			this.nudSurrogateKeySeed.Name = "nudSurrogateKeySeed";
			this.nudSurrogateKeySeed.Size = new System.Drawing.Size(62, 21);
			this.nudSurrogateKeySeed.TabIndex = 31;
			this.nudSurrogateKeySeed.ValueChanged += new System.EventHandler(this.tpgSurrogateKeyHandling_ControlValueChanged);
			// 
			// cboSurrogateKeySeedVars
			// 
			this.cboSurrogateKeySeedVars.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboSurrogateKeySeedVars.FormattingEnabled = true;
			this.cboSurrogateKeySeedVars.Location = new System.Drawing.Point(142, 25);
			this.cboSurrogateKeySeedVars.Name = "cboSurrogateKeySeedVars";
			this.cboSurrogateKeySeedVars.Size = new System.Drawing.Size(266, 21);
			this.cboSurrogateKeySeedVars.TabIndex = 33;
			this.cboSurrogateKeySeedVars.SelectedIndexChanged += new System.EventHandler(this.tpgSurrogateKeyHandling_ControlValueChanged);
			// 
			// rbtSurrogateKeySeedManual
			// 
			this.rbtSurrogateKeySeedManual.AutoSize = true;
			this.rbtSurrogateKeySeedManual.Location = new System.Drawing.Point(78, 3);
			this.rbtSurrogateKeySeedManual.Name = "rbtSurrogateKeySeedManual";
			this.rbtSurrogateKeySeedManual.Size = new System.Drawing.Size(59, 17);
			this.rbtSurrogateKeySeedManual.TabIndex = 30;
			this.rbtSurrogateKeySeedManual.TabStop = true;
			this.rbtSurrogateKeySeedManual.Text = "manual";
			this.rbtSurrogateKeySeedManual.UseVisualStyleBackColor = true;
			this.rbtSurrogateKeySeedManual.CheckedChanged += new System.EventHandler(this.tpgSurrogateKeyHandling_ControlValueChanged);
			// 
			// rbtSurrogateKeySeedVariable
			// 
			this.rbtSurrogateKeySeedVariable.AutoSize = true;
			this.rbtSurrogateKeySeedVariable.Location = new System.Drawing.Point(78, 26);
			this.rbtSurrogateKeySeedVariable.Name = "rbtSurrogateKeySeedVariable";
			this.rbtSurrogateKeySeedVariable.Size = new System.Drawing.Size(63, 17);
			this.rbtSurrogateKeySeedVariable.TabIndex = 32;
			this.rbtSurrogateKeySeedVariable.TabStop = true;
			this.rbtSurrogateKeySeedVariable.Text = "variable";
			this.rbtSurrogateKeySeedVariable.UseVisualStyleBackColor = true;
			this.rbtSurrogateKeySeedVariable.CheckedChanged += new System.EventHandler(this.tpgSurrogateKeyHandling_ControlValueChanged);
			// 
			// pnlSurrogateKeyIncrement
			// 
			this.pnlSurrogateKeyIncrement.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.pnlSurrogateKeyIncrement.Controls.Add(this.nudSurrogateKeyIncrement);
			this.pnlSurrogateKeyIncrement.Controls.Add(this.lblSurrogateKeyIncrement);
			this.pnlSurrogateKeyIncrement.Controls.Add(this.cboSurrogateKeyIncrementVars);
			this.pnlSurrogateKeyIncrement.Controls.Add(this.rbtSurrogateKeyIncrementManual);
			this.pnlSurrogateKeyIncrement.Controls.Add(this.rbtSurrogateKeyIncrementVariable);
			this.pnlSurrogateKeyIncrement.Location = new System.Drawing.Point(3, 211);
			this.pnlSurrogateKeyIncrement.Name = "pnlSurrogateKeyIncrement";
			this.pnlSurrogateKeyIncrement.Size = new System.Drawing.Size(821, 58);
			this.pnlSurrogateKeyIncrement.TabIndex = 11;
			// 
			// nudSurrogateKeyIncrement
			// 
			this.nudSurrogateKeyIncrement.Location = new System.Drawing.Point(143, 3);
			this.nudSurrogateKeyIncrement.Name = "nudSurrogateKeyIncrement";
			this.nudSurrogateKeyIncrement.Size = new System.Drawing.Size(62, 21);
			this.nudSurrogateKeyIncrement.TabIndex = 37;
			this.nudSurrogateKeyIncrement.ValueChanged += new System.EventHandler(this.tpgSurrogateKeyHandling_ControlValueChanged);
			// 
			// lblSurrogateKeyIncrement
			// 
			this.lblSurrogateKeyIncrement.AutoSize = true;
			this.lblSurrogateKeyIncrement.Location = new System.Drawing.Point(18, 5);
			this.lblSurrogateKeyIncrement.Name = "lblSurrogateKeyIncrement";
			this.lblSurrogateKeyIncrement.Size = new System.Drawing.Size(56, 13);
			this.lblSurrogateKeyIncrement.TabIndex = 35;
			this.lblSurrogateKeyIncrement.Text = "Increment";
			this.lblSurrogateKeyIncrement.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// cboSurrogateKeyIncrementVars
			// 
			this.cboSurrogateKeyIncrementVars.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboSurrogateKeyIncrementVars.FormattingEnabled = true;
			this.cboSurrogateKeyIncrementVars.Location = new System.Drawing.Point(142, 25);
			this.cboSurrogateKeyIncrementVars.Name = "cboSurrogateKeyIncrementVars";
			this.cboSurrogateKeyIncrementVars.Size = new System.Drawing.Size(266, 21);
			this.cboSurrogateKeyIncrementVars.TabIndex = 39;
			this.cboSurrogateKeyIncrementVars.SelectedIndexChanged += new System.EventHandler(this.tpgSurrogateKeyHandling_ControlValueChanged);
			// 
			// rbtSurrogateKeyIncrementManual
			// 
			this.rbtSurrogateKeyIncrementManual.AutoSize = true;
			this.rbtSurrogateKeyIncrementManual.Location = new System.Drawing.Point(78, 3);
			this.rbtSurrogateKeyIncrementManual.Name = "rbtSurrogateKeyIncrementManual";
			this.rbtSurrogateKeyIncrementManual.Size = new System.Drawing.Size(59, 17);
			this.rbtSurrogateKeyIncrementManual.TabIndex = 36;
			this.rbtSurrogateKeyIncrementManual.TabStop = true;
			this.rbtSurrogateKeyIncrementManual.Text = "manual";
			this.rbtSurrogateKeyIncrementManual.UseVisualStyleBackColor = true;
			this.rbtSurrogateKeyIncrementManual.CheckedChanged += new System.EventHandler(this.tpgSurrogateKeyHandling_ControlValueChanged);
			// 
			// rbtSurrogateKeyIncrementVariable
			// 
			this.rbtSurrogateKeyIncrementVariable.AutoSize = true;
			this.rbtSurrogateKeyIncrementVariable.Location = new System.Drawing.Point(78, 26);
			this.rbtSurrogateKeyIncrementVariable.Name = "rbtSurrogateKeyIncrementVariable";
			this.rbtSurrogateKeyIncrementVariable.Size = new System.Drawing.Size(63, 17);
			this.rbtSurrogateKeyIncrementVariable.TabIndex = 38;
			this.rbtSurrogateKeyIncrementVariable.TabStop = true;
			this.rbtSurrogateKeyIncrementVariable.Text = "variable";
			this.rbtSurrogateKeyIncrementVariable.UseVisualStyleBackColor = true;
			this.rbtSurrogateKeyIncrementVariable.CheckedChanged += new System.EventHandler(this.tpgSurrogateKeyHandling_ControlValueChanged);
			// 
			// tpgInferredMember
			// 
			this.tpgInferredMember.Controls.Add(this.txtInferredValueFalse);
			this.tpgInferredMember.Controls.Add(this.lblInferredMemberFalse);
			this.tpgInferredMember.Controls.Add(this.txtInferredValueTrue);
			this.tpgInferredMember.Controls.Add(this.label2);
			this.tpgInferredMember.Controls.Add(this.lblInferredMemberTrue);
			this.tpgInferredMember.Controls.Add(this.lblInferredMemberBehaviour);
			this.tpgInferredMember.Location = new System.Drawing.Point(4, 22);
			this.tpgInferredMember.Name = "tpgInferredMember";
			this.tpgInferredMember.Padding = new System.Windows.Forms.Padding(3);
			this.tpgInferredMember.Size = new System.Drawing.Size(840, 383);
			this.tpgInferredMember.TabIndex = 12;
			this.tpgInferredMember.Text = "Inferred Member Behavior";
			this.tpgInferredMember.UseVisualStyleBackColor = true;
			// 
			// txtInferredValueFalse
			// 
			this.txtInferredValueFalse.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.txtInferredValueFalse.Location = new System.Drawing.Point(75, 53);
			this.txtInferredValueFalse.Name = "txtInferredValueFalse";
			this.txtInferredValueFalse.Size = new System.Drawing.Size(429, 21);
			this.txtInferredValueFalse.TabIndex = 44;
			this.txtInferredValueFalse.TextChanged += new System.EventHandler(this.tpgInferredValue_ControlValueChanged);
			// 
			// lblInferredMemberFalse
			// 
			this.lblInferredMemberFalse.AutoSize = true;
			this.lblInferredMemberFalse.Location = new System.Drawing.Point(4, 56);
			this.lblInferredMemberFalse.Name = "lblInferredMemberFalse";
			this.lblInferredMemberFalse.Size = new System.Drawing.Size(69, 13);
			this.lblInferredMemberFalse.TabIndex = 43;
			this.lblInferredMemberFalse.Text = "\'False\' value:";
			// 
			// txtInferredValueTrue
			// 
			this.txtInferredValueTrue.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.txtInferredValueTrue.Location = new System.Drawing.Point(75, 27);
			this.txtInferredValueTrue.Name = "txtInferredValueTrue";
			this.txtInferredValueTrue.Size = new System.Drawing.Size(429, 21);
			this.txtInferredValueTrue.TabIndex = 42;
			this.txtInferredValueTrue.TextChanged += new System.EventHandler(this.tpgInferredValue_ControlValueChanged);
			// 
			// label2
			// 
			this.label2.AutoSize = true;
			this.label2.Location = new System.Drawing.Point(7, 24);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(0, 13);
			this.label2.TabIndex = 2;
			// 
			// lblInferredMemberTrue
			// 
			this.lblInferredMemberTrue.AutoSize = true;
			this.lblInferredMemberTrue.Location = new System.Drawing.Point(4, 30);
			this.lblInferredMemberTrue.Name = "lblInferredMemberTrue";
			this.lblInferredMemberTrue.Size = new System.Drawing.Size(66, 13);
			this.lblInferredMemberTrue.TabIndex = 41;
			this.lblInferredMemberTrue.Text = "\'True\' value:";
			// 
			// lblInferredMemberBehaviour
			// 
			this.lblInferredMemberBehaviour.AutoSize = true;
			this.lblInferredMemberBehaviour.Location = new System.Drawing.Point(3, 11);
			this.lblInferredMemberBehaviour.Name = "lblInferredMemberBehaviour";
			this.lblInferredMemberBehaviour.Size = new System.Drawing.Size(368, 13);
			this.lblInferredMemberBehaviour.TabIndex = 40;
			this.lblInferredMemberBehaviour.Text = "Inferred Member column is a DT_BOOL - true indicates the inferred member";
			// 
			// tpgOutputColumnSelection
			// 
			this.tpgOutputColumnSelection.Controls.Add(this.chkRouteRowsToAnotherOutput);
			this.tpgOutputColumnSelection.Controls.Add(this.btnExcludeOptionalColumns);
			this.tpgOutputColumnSelection.Controls.Add(this.btnIncludeRecommendedColumns);
			this.tpgOutputColumnSelection.Controls.Add(this.btnExcludeAllColumns);
			this.tpgOutputColumnSelection.Controls.Add(this.btnIncludeAllColumns);
			this.tpgOutputColumnSelection.Controls.Add(this.chkSuppressOutputNotAttachedWarning);
			this.tpgOutputColumnSelection.Controls.Add(this.lblOutputNotAttached);
			this.tpgOutputColumnSelection.Controls.Add(this.dgvOutputColumnSelection);
			this.tpgOutputColumnSelection.Controls.Add(this.lblOutputName);
			this.tpgOutputColumnSelection.Controls.Add(this.cboOutputName);
			this.tpgOutputColumnSelection.Location = new System.Drawing.Point(4, 22);
			this.tpgOutputColumnSelection.Name = "tpgOutputColumnSelection";
			this.tpgOutputColumnSelection.Padding = new System.Windows.Forms.Padding(3);
			this.tpgOutputColumnSelection.Size = new System.Drawing.Size(840, 383);
			this.tpgOutputColumnSelection.TabIndex = 8;
			this.tpgOutputColumnSelection.Text = "Output Column Selection";
			this.tpgOutputColumnSelection.UseVisualStyleBackColor = true;
			// 
			// chkRouteRowsToAnotherOutput
			// 
			this.chkRouteRowsToAnotherOutput.AutoSize = true;
			this.chkRouteRowsToAnotherOutput.Location = new System.Drawing.Point(231, 32);
			this.chkRouteRowsToAnotherOutput.Name = "chkRouteRowsToAnotherOutput";
			this.chkRouteRowsToAnotherOutput.Size = new System.Drawing.Size(254, 17);
			this.chkRouteRowsToAnotherOutput.TabIndex = 49;
			this.chkRouteRowsToAnotherOutput.Text = "Route rows to another output (v1.4 behaviour)";
			this.chkRouteRowsToAnotherOutput.UseVisualStyleBackColor = true;
			this.chkRouteRowsToAnotherOutput.CheckedChanged += new System.EventHandler(this.tpgOutputColumnSelection_ControlValueChanged);
			// 
			// btnExcludeOptionalColumns
			// 
			this.btnExcludeOptionalColumns.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnExcludeOptionalColumns.Location = new System.Drawing.Point(692, 286);
			this.btnExcludeOptionalColumns.Name = "btnExcludeOptionalColumns";
			this.btnExcludeOptionalColumns.Size = new System.Drawing.Size(132, 23);
			this.btnExcludeOptionalColumns.TabIndex = 8;
			this.btnExcludeOptionalColumns.Text = "Exclude Optional";
			this.btnExcludeOptionalColumns.UseVisualStyleBackColor = true;
			this.btnExcludeOptionalColumns.Click += new System.EventHandler(this.btnExcludeOptionalColumns_Click);
			// 
			// btnIncludeRecommendedColumns
			// 
			this.btnIncludeRecommendedColumns.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnIncludeRecommendedColumns.Location = new System.Drawing.Point(554, 286);
			this.btnIncludeRecommendedColumns.Name = "btnIncludeRecommendedColumns";
			this.btnIncludeRecommendedColumns.Size = new System.Drawing.Size(132, 23);
			this.btnIncludeRecommendedColumns.TabIndex = 7;
			this.btnIncludeRecommendedColumns.Text = "Include Recommended";
			this.btnIncludeRecommendedColumns.UseVisualStyleBackColor = true;
			this.btnIncludeRecommendedColumns.Click += new System.EventHandler(this.btnIncludeRecommendedColumns_Click);
			// 
			// btnExcludeAllColumns
			// 
			this.btnExcludeAllColumns.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnExcludeAllColumns.Location = new System.Drawing.Point(474, 286);
			this.btnExcludeAllColumns.Name = "btnExcludeAllColumns";
			this.btnExcludeAllColumns.Size = new System.Drawing.Size(74, 23);
			this.btnExcludeAllColumns.TabIndex = 6;
			this.btnExcludeAllColumns.Text = "Exclude All";
			this.btnExcludeAllColumns.UseVisualStyleBackColor = true;
			this.btnExcludeAllColumns.Click += new System.EventHandler(this.btnExcludeAllColumns_Click);
			// 
			// btnIncludeAllColumns
			// 
			this.btnIncludeAllColumns.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnIncludeAllColumns.Location = new System.Drawing.Point(394, 286);
			this.btnIncludeAllColumns.Name = "btnIncludeAllColumns";
			this.btnIncludeAllColumns.Size = new System.Drawing.Size(74, 23);
			this.btnIncludeAllColumns.TabIndex = 5;
			this.btnIncludeAllColumns.Text = "Include All";
			this.btnIncludeAllColumns.UseVisualStyleBackColor = true;
			this.btnIncludeAllColumns.Click += new System.EventHandler(this.btnIncludeAllColumns_Click);
			// 
			// chkSuppressOutputNotAttachedWarning
			// 
			this.chkSuppressOutputNotAttachedWarning.AutoSize = true;
			this.chkSuppressOutputNotAttachedWarning.Location = new System.Drawing.Point(9, 32);
			this.chkSuppressOutputNotAttachedWarning.Name = "chkSuppressOutputNotAttachedWarning";
			this.chkSuppressOutputNotAttachedWarning.Size = new System.Drawing.Size(224, 17);
			this.chkSuppressOutputNotAttachedWarning.TabIndex = 48;
			this.chkSuppressOutputNotAttachedWarning.Text = "Don\'t warn that this output isn\'t attached";
			this.chkSuppressOutputNotAttachedWarning.UseVisualStyleBackColor = true;
			this.chkSuppressOutputNotAttachedWarning.CheckedChanged += new System.EventHandler(this.tpgOutputColumnSelection_ControlValueChanged);
			// 
			// lblOutputNotAttached
			// 
			this.lblOutputNotAttached.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblOutputNotAttached.AutoSize = true;
			this.lblOutputNotAttached.Location = new System.Drawing.Point(272, 9);
			this.lblOutputNotAttached.Name = "lblOutputNotAttached";
			this.lblOutputNotAttached.Size = new System.Drawing.Size(71, 13);
			this.lblOutputNotAttached.TabIndex = 47;
			this.lblOutputNotAttached.Text = "Not Attached";
			// 
			// dgvOutputColumnSelection
			// 
			this.dgvOutputColumnSelection.AllowUserToAddRows = false;
			this.dgvOutputColumnSelection.AllowUserToDeleteRows = false;
			this.dgvOutputColumnSelection.AllowUserToOrderColumns = true;
			this.dgvOutputColumnSelection.AllowUserToResizeRows = false;
			this.dgvOutputColumnSelection.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.dgvOutputColumnSelection.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dgvOutputColumnSelection.Location = new System.Drawing.Point(7, 55);
			this.dgvOutputColumnSelection.Name = "dgvOutputColumnSelection";
			this.dgvOutputColumnSelection.RowHeadersVisible = false;
			this.dgvOutputColumnSelection.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
			this.dgvOutputColumnSelection.Size = new System.Drawing.Size(817, 225);
			this.dgvOutputColumnSelection.TabIndex = 50;
			this.dgvOutputColumnSelection.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvOutputColumnSelection_CellEndEdit);
			// 
			// lblOutputName
			// 
			this.lblOutputName.AutoSize = true;
			this.lblOutputName.Location = new System.Drawing.Point(6, 9);
			this.lblOutputName.Name = "lblOutputName";
			this.lblOutputName.Size = new System.Drawing.Size(45, 13);
			this.lblOutputName.TabIndex = 45;
			this.lblOutputName.Text = "Output:";
			// 
			// cboOutputName
			// 
			this.cboOutputName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboOutputName.FormattingEnabled = true;
			this.cboOutputName.Location = new System.Drawing.Point(54, 6);
			this.cboOutputName.Name = "cboOutputName";
			this.cboOutputName.Size = new System.Drawing.Size(212, 21);
			this.cboOutputName.TabIndex = 46;
			this.cboOutputName.DropDown += new System.EventHandler(this.cboOutputName_DropDown);
			this.cboOutputName.SelectedIndexChanged += new System.EventHandler(this.tpgOutputColumnSelection_ControlValueChanged);
			// 
			// tpgAuditing
			// 
			this.tpgAuditing.Controls.Add(this.pnlIOCounters);
			this.tpgAuditing.Location = new System.Drawing.Point(4, 22);
			this.tpgAuditing.Name = "tpgAuditing";
			this.tpgAuditing.Padding = new System.Windows.Forms.Padding(3);
			this.tpgAuditing.Size = new System.Drawing.Size(840, 383);
			this.tpgAuditing.TabIndex = 6;
			this.tpgAuditing.Text = "Auditing";
			this.tpgAuditing.UseVisualStyleBackColor = true;
			// 
			// pnlIOCounters
			// 
			this.pnlIOCounters.Controls.Add(this.cboCounterOutput_Deleted);
			this.pnlIOCounters.Controls.Add(this.lblCounterOutput_Deleted);
			this.pnlIOCounters.Controls.Add(this.cboCounterOutput_SCD2New);
			this.pnlIOCounters.Controls.Add(this.lblCounterOutput_SCD2New);
			this.pnlIOCounters.Controls.Add(this.dgvAuditingColumnSetup);
			this.pnlIOCounters.Controls.Add(this.cboCounterOutput_InvalidInput);
			this.pnlIOCounters.Controls.Add(this.lblCounterOutput_InvalidInput);
			this.pnlIOCounters.Controls.Add(this.cboCounterOutput_SCD2Expired);
			this.pnlIOCounters.Controls.Add(this.lblCounterOutput_SCD2Expired);
			this.pnlIOCounters.Controls.Add(this.cboCounterOutput_SCD1Update);
			this.pnlIOCounters.Controls.Add(this.lblCounterOutput_SCD1Update);
			this.pnlIOCounters.Controls.Add(this.cboCounterOutput_New);
			this.pnlIOCounters.Controls.Add(this.lblCounterOutput_New);
			this.pnlIOCounters.Controls.Add(this.cboCounterOutput_Unchanged);
			this.pnlIOCounters.Controls.Add(this.lblCounterOutput_Unchanged);
			this.pnlIOCounters.Controls.Add(this.cboCounterInput_SpecialMembers);
			this.pnlIOCounters.Controls.Add(this.lblCounterInput_SpecialMembers);
			this.pnlIOCounters.Controls.Add(this.cboCounterInput_SourceSystem);
			this.pnlIOCounters.Controls.Add(this.lblCounterInput_SourceSystem);
			this.pnlIOCounters.Controls.Add(this.cboCounterInput_ExistingDimension);
			this.pnlIOCounters.Controls.Add(this.lblCounterInput_ExistingDimension);
			this.pnlIOCounters.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlIOCounters.Location = new System.Drawing.Point(3, 3);
			this.pnlIOCounters.Name = "pnlIOCounters";
			this.pnlIOCounters.Size = new System.Drawing.Size(834, 377);
			this.pnlIOCounters.TabIndex = 0;
			// 
			// cboCounterOutput_Deleted
			// 
			this.cboCounterOutput_Deleted.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboCounterOutput_Deleted.FormattingEnabled = true;
			this.cboCounterOutput_Deleted.Location = new System.Drawing.Point(171, 142);
			this.cboCounterOutput_Deleted.Name = "cboCounterOutput_Deleted";
			this.cboCounterOutput_Deleted.Size = new System.Drawing.Size(299, 21);
			this.cboCounterOutput_Deleted.TabIndex = 62;
			this.cboCounterOutput_Deleted.SelectedIndexChanged += new System.EventHandler(this.tpgAuditing_ControlValueChanged);
			// 
			// lblCounterOutput_Deleted
			// 
			this.lblCounterOutput_Deleted.AutoSize = true;
			this.lblCounterOutput_Deleted.Location = new System.Drawing.Point(46, 145);
			this.lblCounterOutput_Deleted.Name = "lblCounterOutput_Deleted";
			this.lblCounterOutput_Deleted.Size = new System.Drawing.Size(123, 13);
			this.lblCounterOutput_Deleted.TabIndex = 61;
			this.lblCounterOutput_Deleted.Text = "Deleted Output Counter";
			// 
			// cboCounterOutput_SCD2New
			// 
			this.cboCounterOutput_SCD2New.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboCounterOutput_SCD2New.FormattingEnabled = true;
			this.cboCounterOutput_SCD2New.Location = new System.Drawing.Point(171, 223);
			this.cboCounterOutput_SCD2New.Name = "cboCounterOutput_SCD2New";
			this.cboCounterOutput_SCD2New.Size = new System.Drawing.Size(299, 21);
			this.cboCounterOutput_SCD2New.TabIndex = 68;
			this.cboCounterOutput_SCD2New.SelectedIndexChanged += new System.EventHandler(this.tpgAuditing_ControlValueChanged);
			// 
			// lblCounterOutput_SCD2New
			// 
			this.lblCounterOutput_SCD2New.AutoSize = true;
			this.lblCounterOutput_SCD2New.Location = new System.Drawing.Point(30, 226);
			this.lblCounterOutput_SCD2New.Name = "lblCounterOutput_SCD2New";
			this.lblCounterOutput_SCD2New.Size = new System.Drawing.Size(136, 13);
			this.lblCounterOutput_SCD2New.TabIndex = 67;
			this.lblCounterOutput_SCD2New.Text = "New SCD2 Output Counter";
			// 
			// dgvAuditingColumnSetup
			// 
			this.dgvAuditingColumnSetup.AllowUserToAddRows = false;
			this.dgvAuditingColumnSetup.AllowUserToDeleteRows = false;
			this.dgvAuditingColumnSetup.AllowUserToResizeRows = false;
			dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Info;
			this.dgvAuditingColumnSetup.AlternatingRowsDefaultCellStyle = dataGridViewCellStyle1;
			this.dgvAuditingColumnSetup.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.dgvAuditingColumnSetup.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dgvAuditingColumnSetup.Location = new System.Drawing.Point(3, 277);
			this.dgvAuditingColumnSetup.Name = "dgvAuditingColumnSetup";
			this.dgvAuditingColumnSetup.RowHeadersVisible = false;
			this.dgvAuditingColumnSetup.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
			this.dgvAuditingColumnSetup.Size = new System.Drawing.Size(828, 97);
			this.dgvAuditingColumnSetup.TabIndex = 71;
			this.dgvAuditingColumnSetup.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvAuditingColumnSetup_CellEndEdit);
			this.dgvAuditingColumnSetup.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.ignoreDataGridViewDataError);
			// 
			// cboCounterOutput_InvalidInput
			// 
			this.cboCounterOutput_InvalidInput.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboCounterOutput_InvalidInput.FormattingEnabled = true;
			this.cboCounterOutput_InvalidInput.Location = new System.Drawing.Point(171, 250);
			this.cboCounterOutput_InvalidInput.Name = "cboCounterOutput_InvalidInput";
			this.cboCounterOutput_InvalidInput.Size = new System.Drawing.Size(299, 21);
			this.cboCounterOutput_InvalidInput.TabIndex = 70;
			this.cboCounterOutput_InvalidInput.SelectedIndexChanged += new System.EventHandler(this.tpgAuditing_ControlValueChanged);
			// 
			// lblCounterOutput_InvalidInput
			// 
			this.lblCounterOutput_InvalidInput.AutoSize = true;
			this.lblCounterOutput_InvalidInput.Location = new System.Drawing.Point(25, 253);
			this.lblCounterOutput_InvalidInput.Name = "lblCounterOutput_InvalidInput";
			this.lblCounterOutput_InvalidInput.Size = new System.Drawing.Size(147, 13);
			this.lblCounterOutput_InvalidInput.TabIndex = 69;
			this.lblCounterOutput_InvalidInput.Text = "Invalid Input Output Counter";
			// 
			// cboCounterOutput_SCD2Expired
			// 
			this.cboCounterOutput_SCD2Expired.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboCounterOutput_SCD2Expired.FormattingEnabled = true;
			this.cboCounterOutput_SCD2Expired.Location = new System.Drawing.Point(171, 196);
			this.cboCounterOutput_SCD2Expired.Name = "cboCounterOutput_SCD2Expired";
			this.cboCounterOutput_SCD2Expired.Size = new System.Drawing.Size(299, 21);
			this.cboCounterOutput_SCD2Expired.TabIndex = 66;
			this.cboCounterOutput_SCD2Expired.SelectedIndexChanged += new System.EventHandler(this.tpgAuditing_ControlValueChanged);
			// 
			// lblCounterOutput_SCD2Expired
			// 
			this.lblCounterOutput_SCD2Expired.AutoSize = true;
			this.lblCounterOutput_SCD2Expired.Location = new System.Drawing.Point(17, 199);
			this.lblCounterOutput_SCD2Expired.Name = "lblCounterOutput_SCD2Expired";
			this.lblCounterOutput_SCD2Expired.Size = new System.Drawing.Size(151, 13);
			this.lblCounterOutput_SCD2Expired.TabIndex = 65;
			this.lblCounterOutput_SCD2Expired.Text = "Expired SCD2 Output Counter";
			// 
			// cboCounterOutput_SCD1Update
			// 
			this.cboCounterOutput_SCD1Update.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboCounterOutput_SCD1Update.FormattingEnabled = true;
			this.cboCounterOutput_SCD1Update.Location = new System.Drawing.Point(171, 169);
			this.cboCounterOutput_SCD1Update.Name = "cboCounterOutput_SCD1Update";
			this.cboCounterOutput_SCD1Update.Size = new System.Drawing.Size(299, 21);
			this.cboCounterOutput_SCD1Update.TabIndex = 64;
			this.cboCounterOutput_SCD1Update.SelectedIndexChanged += new System.EventHandler(this.tpgAuditing_ControlValueChanged);
			// 
			// lblCounterOutput_SCD1Update
			// 
			this.lblCounterOutput_SCD1Update.AutoSize = true;
			this.lblCounterOutput_SCD1Update.Location = new System.Drawing.Point(11, 172);
			this.lblCounterOutput_SCD1Update.Name = "lblCounterOutput_SCD1Update";
			this.lblCounterOutput_SCD1Update.Size = new System.Drawing.Size(156, 13);
			this.lblCounterOutput_SCD1Update.TabIndex = 63;
			this.lblCounterOutput_SCD1Update.Text = "Updated SCD1 Output Counter";
			// 
			// cboCounterOutput_New
			// 
			this.cboCounterOutput_New.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboCounterOutput_New.FormattingEnabled = true;
			this.cboCounterOutput_New.Location = new System.Drawing.Point(171, 115);
			this.cboCounterOutput_New.Name = "cboCounterOutput_New";
			this.cboCounterOutput_New.Size = new System.Drawing.Size(299, 21);
			this.cboCounterOutput_New.TabIndex = 60;
			this.cboCounterOutput_New.SelectedIndexChanged += new System.EventHandler(this.tpgAuditing_ControlValueChanged);
			// 
			// lblCounterOutput_New
			// 
			this.lblCounterOutput_New.AutoSize = true;
			this.lblCounterOutput_New.Location = new System.Drawing.Point(61, 118);
			this.lblCounterOutput_New.Name = "lblCounterOutput_New";
			this.lblCounterOutput_New.Size = new System.Drawing.Size(107, 13);
			this.lblCounterOutput_New.TabIndex = 59;
			this.lblCounterOutput_New.Text = "New Output Counter";
			// 
			// cboCounterOutput_Unchanged
			// 
			this.cboCounterOutput_Unchanged.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboCounterOutput_Unchanged.FormattingEnabled = true;
			this.cboCounterOutput_Unchanged.Location = new System.Drawing.Point(171, 88);
			this.cboCounterOutput_Unchanged.Name = "cboCounterOutput_Unchanged";
			this.cboCounterOutput_Unchanged.Size = new System.Drawing.Size(299, 21);
			this.cboCounterOutput_Unchanged.TabIndex = 58;
			this.cboCounterOutput_Unchanged.SelectedIndexChanged += new System.EventHandler(this.tpgAuditing_ControlValueChanged);
			// 
			// lblCounterOutput_Unchanged
			// 
			this.lblCounterOutput_Unchanged.AutoSize = true;
			this.lblCounterOutput_Unchanged.Location = new System.Drawing.Point(27, 91);
			this.lblCounterOutput_Unchanged.Name = "lblCounterOutput_Unchanged";
			this.lblCounterOutput_Unchanged.Size = new System.Drawing.Size(140, 13);
			this.lblCounterOutput_Unchanged.TabIndex = 57;
			this.lblCounterOutput_Unchanged.Text = "Unchanged Output Counter";
			// 
			// cboCounterInput_SpecialMembers
			// 
			this.cboCounterInput_SpecialMembers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboCounterInput_SpecialMembers.FormattingEnabled = true;
			this.cboCounterInput_SpecialMembers.Location = new System.Drawing.Point(171, 57);
			this.cboCounterInput_SpecialMembers.Name = "cboCounterInput_SpecialMembers";
			this.cboCounterInput_SpecialMembers.Size = new System.Drawing.Size(299, 21);
			this.cboCounterInput_SpecialMembers.TabIndex = 56;
			this.cboCounterInput_SpecialMembers.SelectedIndexChanged += new System.EventHandler(this.tpgAuditing_ControlValueChanged);
			// 
			// lblCounterInput_SpecialMembers
			// 
			this.lblCounterInput_SpecialMembers.AutoSize = true;
			this.lblCounterInput_SpecialMembers.Location = new System.Drawing.Point(10, 60);
			this.lblCounterInput_SpecialMembers.Name = "lblCounterInput_SpecialMembers";
			this.lblCounterInput_SpecialMembers.Size = new System.Drawing.Size(157, 13);
			this.lblCounterInput_SpecialMembers.TabIndex = 55;
			this.lblCounterInput_SpecialMembers.Text = "Special Members Input Counter";
			// 
			// cboCounterInput_SourceSystem
			// 
			this.cboCounterInput_SourceSystem.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboCounterInput_SourceSystem.FormattingEnabled = true;
			this.cboCounterInput_SourceSystem.Location = new System.Drawing.Point(171, 30);
			this.cboCounterInput_SourceSystem.Name = "cboCounterInput_SourceSystem";
			this.cboCounterInput_SourceSystem.Size = new System.Drawing.Size(299, 21);
			this.cboCounterInput_SourceSystem.TabIndex = 54;
			this.cboCounterInput_SourceSystem.SelectedIndexChanged += new System.EventHandler(this.tpgAuditing_ControlValueChanged);
			// 
			// lblCounterInput_SourceSystem
			// 
			this.lblCounterInput_SourceSystem.AutoSize = true;
			this.lblCounterInput_SourceSystem.Location = new System.Drawing.Point(20, 33);
			this.lblCounterInput_SourceSystem.Name = "lblCounterInput_SourceSystem";
			this.lblCounterInput_SourceSystem.Size = new System.Drawing.Size(149, 13);
			this.lblCounterInput_SourceSystem.TabIndex = 53;
			this.lblCounterInput_SourceSystem.Text = "Source System Input Counter";
			// 
			// cboCounterInput_ExistingDimension
			// 
			this.cboCounterInput_ExistingDimension.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboCounterInput_ExistingDimension.FormattingEnabled = true;
			this.cboCounterInput_ExistingDimension.Location = new System.Drawing.Point(171, 3);
			this.cboCounterInput_ExistingDimension.Name = "cboCounterInput_ExistingDimension";
			this.cboCounterInput_ExistingDimension.Size = new System.Drawing.Size(299, 21);
			this.cboCounterInput_ExistingDimension.TabIndex = 52;
			this.cboCounterInput_ExistingDimension.SelectedIndexChanged += new System.EventHandler(this.tpgAuditing_ControlValueChanged);
			// 
			// lblCounterInput_ExistingDimension
			// 
			this.lblCounterInput_ExistingDimension.AutoSize = true;
			this.lblCounterInput_ExistingDimension.Location = new System.Drawing.Point(3, 6);
			this.lblCounterInput_ExistingDimension.Name = "lblCounterInput_ExistingDimension";
			this.lblCounterInput_ExistingDimension.Size = new System.Drawing.Size(166, 13);
			this.lblCounterInput_ExistingDimension.TabIndex = 51;
			this.lblCounterInput_ExistingDimension.Text = "Existing Dimension Input Counter";
			// 
			// tpgLogging
			// 
			this.tpgLogging.Controls.Add(this.chkDebugThreading);
			this.tpgLogging.Controls.Add(this.chkDebugOutput);
			this.tpgLogging.Controls.Add(this.chkDebugSCDProcessing);
			this.tpgLogging.Controls.Add(this.chkDebugBKMatching);
			this.tpgLogging.Controls.Add(this.chkDebugBKInput);
			this.tpgLogging.Controls.Add(this.chkDebugAPI);
			this.tpgLogging.Controls.Add(this.chkDebugStatus);
			this.tpgLogging.Location = new System.Drawing.Point(4, 22);
			this.tpgLogging.Name = "tpgLogging";
			this.tpgLogging.Padding = new System.Windows.Forms.Padding(3);
			this.tpgLogging.Size = new System.Drawing.Size(840, 383);
			this.tpgLogging.TabIndex = 5;
			this.tpgLogging.Text = "Logging";
			this.tpgLogging.UseVisualStyleBackColor = true;
			// 
			// chkDebugThreading
			// 
			this.chkDebugThreading.AutoSize = true;
			this.chkDebugThreading.Location = new System.Drawing.Point(3, 52);
			this.chkDebugThreading.Name = "chkDebugThreading";
			this.chkDebugThreading.Size = new System.Drawing.Size(208, 17);
			this.chkDebugThreading.TabIndex = 74;
			this.chkDebugThreading.Text = "show thread management information";
			this.chkDebugThreading.UseVisualStyleBackColor = true;
			this.chkDebugThreading.CheckedChanged += new System.EventHandler(this.tpgLogging_ControlValueChanged);
			this.chkDebugThreading.Click += new System.EventHandler(this.tpgLogging_ControlValueChanged);
			// 
			// chkDebugOutput
			// 
			this.chkDebugOutput.AutoSize = true;
			this.chkDebugOutput.Location = new System.Drawing.Point(3, 144);
			this.chkDebugOutput.Name = "chkDebugOutput";
			this.chkDebugOutput.Size = new System.Drawing.Size(269, 17);
			this.chkDebugOutput.TabIndex = 78;
			this.chkDebugOutput.Text = "show detailed output information in output window";
			this.chkDebugOutput.UseVisualStyleBackColor = true;
			this.chkDebugOutput.CheckedChanged += new System.EventHandler(this.tpgLogging_ControlValueChanged);
			this.chkDebugOutput.Click += new System.EventHandler(this.tpgLogging_ControlValueChanged);
			// 
			// chkDebugSCDProcessing
			// 
			this.chkDebugSCDProcessing.AutoSize = true;
			this.chkDebugSCDProcessing.Location = new System.Drawing.Point(3, 121);
			this.chkDebugSCDProcessing.Name = "chkDebugSCDProcessing";
			this.chkDebugSCDProcessing.Size = new System.Drawing.Size(326, 17);
			this.chkDebugSCDProcessing.TabIndex = 77;
			this.chkDebugSCDProcessing.Text = "show detailed SCD determination information in output window";
			this.chkDebugSCDProcessing.UseVisualStyleBackColor = true;
			this.chkDebugSCDProcessing.CheckedChanged += new System.EventHandler(this.tpgLogging_ControlValueChanged);
			this.chkDebugSCDProcessing.Click += new System.EventHandler(this.tpgLogging_ControlValueChanged);
			// 
			// chkDebugBKMatching
			// 
			this.chkDebugBKMatching.AutoSize = true;
			this.chkDebugBKMatching.Location = new System.Drawing.Point(3, 98);
			this.chkDebugBKMatching.Name = "chkDebugBKMatching";
			this.chkDebugBKMatching.Size = new System.Drawing.Size(295, 17);
			this.chkDebugBKMatching.TabIndex = 76;
			this.chkDebugBKMatching.Text = "show detailed BK matching information in output window";
			this.chkDebugBKMatching.UseVisualStyleBackColor = true;
			this.chkDebugBKMatching.CheckedChanged += new System.EventHandler(this.tpgLogging_ControlValueChanged);
			this.chkDebugBKMatching.Click += new System.EventHandler(this.tpgLogging_ControlValueChanged);
			// 
			// chkDebugBKInput
			// 
			this.chkDebugBKInput.AutoSize = true;
			this.chkDebugBKInput.Location = new System.Drawing.Point(3, 75);
			this.chkDebugBKInput.Name = "chkDebugBKInput";
			this.chkDebugBKInput.Size = new System.Drawing.Size(287, 17);
			this.chkDebugBKInput.TabIndex = 75;
			this.chkDebugBKInput.Text = "show detailed key arrival information in output window";
			this.chkDebugBKInput.UseVisualStyleBackColor = true;
			this.chkDebugBKInput.CheckedChanged += new System.EventHandler(this.tpgLogging_ControlValueChanged);
			this.chkDebugBKInput.Click += new System.EventHandler(this.tpgLogging_ControlValueChanged);
			// 
			// chkDebugAPI
			// 
			this.chkDebugAPI.AutoSize = true;
			this.chkDebugAPI.Location = new System.Drawing.Point(3, 29);
			this.chkDebugAPI.Name = "chkDebugAPI";
			this.chkDebugAPI.Size = new System.Drawing.Size(361, 17);
			this.chkDebugAPI.TabIndex = 73;
			this.chkDebugAPI.Text = "show SSIS API method override entrances and exits in output window";
			this.chkDebugAPI.UseVisualStyleBackColor = true;
			this.chkDebugAPI.CheckedChanged += new System.EventHandler(this.tpgLogging_ControlValueChanged);
			this.chkDebugAPI.Click += new System.EventHandler(this.tpgLogging_ControlValueChanged);
			// 
			// chkDebugStatus
			// 
			this.chkDebugStatus.AutoSize = true;
			this.chkDebugStatus.Location = new System.Drawing.Point(3, 6);
			this.chkDebugStatus.Name = "chkDebugStatus";
			this.chkDebugStatus.Size = new System.Drawing.Size(331, 17);
			this.chkDebugStatus.TabIndex = 72;
			this.chkDebugStatus.Text = "show \'status\' debug information in output window every second";
			this.chkDebugStatus.UseVisualStyleBackColor = true;
			this.chkDebugStatus.CheckedChanged += new System.EventHandler(this.tpgLogging_ControlValueChanged);
			this.chkDebugStatus.Click += new System.EventHandler(this.tpgLogging_ControlValueChanged);
			// 
			// tpgPerformance
			// 
			this.tpgPerformance.Controls.Add(this.PerformancePanel);
			this.tpgPerformance.Location = new System.Drawing.Point(4, 22);
			this.tpgPerformance.Name = "tpgPerformance";
			this.tpgPerformance.Padding = new System.Windows.Forms.Padding(3);
			this.tpgPerformance.Size = new System.Drawing.Size(840, 383);
			this.tpgPerformance.TabIndex = 4;
			this.tpgPerformance.Text = "Performance";
			this.tpgPerformance.UseVisualStyleBackColor = true;
			// 
			// PerformancePanel
			// 
			this.PerformancePanel.Controls.Add(this.gbxWarningSuppression);
			this.PerformancePanel.Controls.Add(this.groupBox1);
			this.PerformancePanel.Controls.Add(this.grpThreading);
			this.PerformancePanel.Controls.Add(this.grpTimeout);
			this.PerformancePanel.Controls.Add(this.grpHashing);
			this.PerformancePanel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.PerformancePanel.Location = new System.Drawing.Point(3, 3);
			this.PerformancePanel.Name = "PerformancePanel";
			this.PerformancePanel.Size = new System.Drawing.Size(834, 377);
			this.PerformancePanel.TabIndex = 20;
			// 
			// gbxWarningSuppression
			// 
			this.gbxWarningSuppression.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.gbxWarningSuppression.Controls.Add(this.chkSuppressWarningSKOptimized);
			this.gbxWarningSuppression.Controls.Add(this.chkSuppressWarningSurrogateKey);
			this.gbxWarningSuppression.Controls.Add(this.chkSuppressWarningSortOptimized);
			this.gbxWarningSuppression.Location = new System.Drawing.Point(3, 3);
			this.gbxWarningSuppression.Name = "gbxWarningSuppression";
			this.gbxWarningSuppression.Size = new System.Drawing.Size(828, 87);
			this.gbxWarningSuppression.TabIndex = 15;
			this.gbxWarningSuppression.TabStop = false;
			this.gbxWarningSuppression.Text = "Warning Suppression";
			// 
			// chkSuppressWarningSKOptimized
			// 
			this.chkSuppressWarningSKOptimized.AutoSize = true;
			this.chkSuppressWarningSKOptimized.Location = new System.Drawing.Point(18, 66);
			this.chkSuppressWarningSKOptimized.Name = "chkSuppressWarningSKOptimized";
			this.chkSuppressWarningSKOptimized.Size = new System.Drawing.Size(391, 17);
			this.chkSuppressWarningSKOptimized.TabIndex = 81;
			this.chkSuppressWarningSKOptimized.Text = "suppress warnings about configuring surrogate key to optimize performance";
			this.chkSuppressWarningSKOptimized.UseVisualStyleBackColor = true;
			this.chkSuppressWarningSKOptimized.CheckedChanged += new System.EventHandler(this.tpgPerformance_ControlValueChanged);
			// 
			// chkSuppressWarningSurrogateKey
			// 
			this.chkSuppressWarningSurrogateKey.AutoSize = true;
			this.chkSuppressWarningSurrogateKey.Location = new System.Drawing.Point(18, 43);
			this.chkSuppressWarningSurrogateKey.Name = "chkSuppressWarningSurrogateKey";
			this.chkSuppressWarningSurrogateKey.Size = new System.Drawing.Size(297, 17);
			this.chkSuppressWarningSurrogateKey.TabIndex = 80;
			this.chkSuppressWarningSurrogateKey.Text = "suppress warnings about not identifying a surrogate key";
			this.chkSuppressWarningSurrogateKey.UseVisualStyleBackColor = true;
			this.chkSuppressWarningSurrogateKey.CheckedChanged += new System.EventHandler(this.tpgPerformance_ControlValueChanged);
			// 
			// chkSuppressWarningSortOptimized
			// 
			this.chkSuppressWarningSortOptimized.AutoSize = true;
			this.chkSuppressWarningSortOptimized.Location = new System.Drawing.Point(18, 19);
			this.chkSuppressWarningSortOptimized.Name = "chkSuppressWarningSortOptimized";
			this.chkSuppressWarningSortOptimized.Size = new System.Drawing.Size(333, 17);
			this.chkSuppressWarningSortOptimized.TabIndex = 79;
			this.chkSuppressWarningSortOptimized.Text = "suppress warnings about sorting inputs to optimize performance";
			this.chkSuppressWarningSortOptimized.UseVisualStyleBackColor = true;
			this.chkSuppressWarningSortOptimized.CheckedChanged += new System.EventHandler(this.tpgPerformance_ControlValueChanged);
			// 
			// groupBox1
			// 
			this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.groupBox1.Controls.Add(this.chkTreatGuidsAsSqlGuids);
			this.groupBox1.Controls.Add(this.chkUseMemoryOptimizedMode);
			this.groupBox1.Location = new System.Drawing.Point(3, 313);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(828, 44);
			this.groupBox1.TabIndex = 19;
			this.groupBox1.TabStop = false;
			this.groupBox1.Text = "Optional Settings";
			// 
			// chkTreatGuidsAsSqlGuids
			// 
			this.chkTreatGuidsAsSqlGuids.AutoSize = true;
			this.chkTreatGuidsAsSqlGuids.Location = new System.Drawing.Point(186, 20);
			this.chkTreatGuidsAsSqlGuids.Name = "chkTreatGuidsAsSqlGuids";
			this.chkTreatGuidsAsSqlGuids.Size = new System.Drawing.Size(213, 17);
			this.chkTreatGuidsAsSqlGuids.TabIndex = 81;
			this.chkTreatGuidsAsSqlGuids.Text = "Treat Guids As SqlGuids For Key Values";
			this.chkTreatGuidsAsSqlGuids.UseVisualStyleBackColor = true;
			// 
			// chkUseMemoryOptimizedMode
			// 
			this.chkUseMemoryOptimizedMode.AutoSize = true;
			this.chkUseMemoryOptimizedMode.Location = new System.Drawing.Point(18, 20);
			this.chkUseMemoryOptimizedMode.Name = "chkUseMemoryOptimizedMode";
			this.chkUseMemoryOptimizedMode.Size = new System.Drawing.Size(162, 17);
			this.chkUseMemoryOptimizedMode.TabIndex = 80;
			this.chkUseMemoryOptimizedMode.Text = "Use memory optimized mode";
			this.chkUseMemoryOptimizedMode.UseVisualStyleBackColor = true;
			// 
			// grpThreading
			// 
			this.grpThreading.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.grpThreading.Controls.Add(this.rbtThreadingDisabled);
			this.grpThreading.Controls.Add(this.nudThreadingManualCount);
			this.grpThreading.Controls.Add(this.rbtThreadingManual);
			this.grpThreading.Controls.Add(this.rbtThreadingAutomatic);
			this.grpThreading.Location = new System.Drawing.Point(3, 142);
			this.grpThreading.Name = "grpThreading";
			this.grpThreading.Size = new System.Drawing.Size(828, 90);
			this.grpThreading.TabIndex = 16;
			this.grpThreading.TabStop = false;
			this.grpThreading.Text = "Threading";
			// 
			// rbtThreadingDisabled
			// 
			this.rbtThreadingDisabled.AutoSize = true;
			this.rbtThreadingDisabled.Location = new System.Drawing.Point(6, 19);
			this.rbtThreadingDisabled.Name = "rbtThreadingDisabled";
			this.rbtThreadingDisabled.Size = new System.Drawing.Size(64, 17);
			this.rbtThreadingDisabled.TabIndex = 83;
			this.rbtThreadingDisabled.TabStop = true;
			this.rbtThreadingDisabled.Text = "disabled";
			this.rbtThreadingDisabled.UseVisualStyleBackColor = true;
			this.rbtThreadingDisabled.CheckedChanged += new System.EventHandler(this.tpgPerformance_ControlValueChanged);
			// 
			// nudThreadingManualCount
			// 
			this.nudThreadingManualCount.Location = new System.Drawing.Point(266, 65);
			this.nudThreadingManualCount.Maximum = new decimal(new int[] {
            10,
            0,
            0,
            0});
			this.nudThreadingManualCount.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
			this.nudThreadingManualCount.Name = "nudThreadingManualCount";
			this.nudThreadingManualCount.Size = new System.Drawing.Size(38, 21);
			this.nudThreadingManualCount.TabIndex = 86;
			this.nudThreadingManualCount.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
			this.nudThreadingManualCount.ValueChanged += new System.EventHandler(this.tpgPerformance_ControlValueChanged);
			// 
			// rbtThreadingManual
			// 
			this.rbtThreadingManual.AutoSize = true;
			this.rbtThreadingManual.Location = new System.Drawing.Point(6, 65);
			this.rbtThreadingManual.Name = "rbtThreadingManual";
			this.rbtThreadingManual.Size = new System.Drawing.Size(263, 17);
			this.rbtThreadingManual.TabIndex = 85;
			this.rbtThreadingManual.TabStop = true;
			this.rbtThreadingManual.Text = "manually specify thread count per workload type:";
			this.rbtThreadingManual.UseVisualStyleBackColor = true;
			this.rbtThreadingManual.CheckedChanged += new System.EventHandler(this.tpgPerformance_ControlValueChanged);
			// 
			// rbtThreadingAutomatic
			// 
			this.rbtThreadingAutomatic.AutoSize = true;
			this.rbtThreadingAutomatic.Location = new System.Drawing.Point(6, 42);
			this.rbtThreadingAutomatic.Name = "rbtThreadingAutomatic";
			this.rbtThreadingAutomatic.Size = new System.Drawing.Size(199, 17);
			this.rbtThreadingAutomatic.TabIndex = 84;
			this.rbtThreadingAutomatic.TabStop = true;
			this.rbtThreadingAutomatic.Text = "automatically manage thread counts";
			this.rbtThreadingAutomatic.UseVisualStyleBackColor = true;
			this.rbtThreadingAutomatic.CheckedChanged += new System.EventHandler(this.tpgPerformance_ControlValueChanged);
			// 
			// grpTimeout
			// 
			this.grpTimeout.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.grpTimeout.Controls.Add(this.nudTimeout);
			this.grpTimeout.Controls.Add(this.lblTimeout);
			this.grpTimeout.Location = new System.Drawing.Point(3, 92);
			this.grpTimeout.Name = "grpTimeout";
			this.grpTimeout.Size = new System.Drawing.Size(828, 44);
			this.grpTimeout.TabIndex = 18;
			this.grpTimeout.TabStop = false;
			this.grpTimeout.Text = "Timeout";
			// 
			// nudTimeout
			// 
			this.nudTimeout.Location = new System.Drawing.Point(351, 18);
			this.nudTimeout.Maximum = new decimal(new int[] {
            3600,
            0,
            0,
            0});
			this.nudTimeout.Name = "nudTimeout";
			this.nudTimeout.Size = new System.Drawing.Size(82, 21);
			this.nudTimeout.TabIndex = 82;
			this.nudTimeout.ValueChanged += new System.EventHandler(this.tpgPerformance_ControlValueChanged);
			// 
			// lblTimeout
			// 
			this.lblTimeout.AutoSize = true;
			this.lblTimeout.Location = new System.Drawing.Point(7, 20);
			this.lblTimeout.Name = "lblTimeout";
			this.lblTimeout.Size = new System.Drawing.Size(351, 13);
			this.lblTimeout.TabIndex = 0;
			this.lblTimeout.Text = "Maximum wait time (in seconds) for processing progress (0 = unlimited):";
			// 
			// grpHashing
			// 
			this.grpHashing.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.grpHashing.Controls.Add(this.llbHashLink);
			this.grpHashing.Controls.Add(this.lblHashingAlgorithm);
			this.grpHashing.Controls.Add(this.cboHashingAlgorithm);
			this.grpHashing.Location = new System.Drawing.Point(3, 238);
			this.grpHashing.Name = "grpHashing";
			this.grpHashing.Size = new System.Drawing.Size(828, 69);
			this.grpHashing.TabIndex = 17;
			this.grpHashing.TabStop = false;
			this.grpHashing.Text = "Hashing";
			// 
			// llbHashLink
			// 
			this.llbHashLink.AutoSize = true;
			this.llbHashLink.Location = new System.Drawing.Point(169, 50);
			this.llbHashLink.Name = "llbHashLink";
			this.llbHashLink.Size = new System.Drawing.Size(53, 13);
			this.llbHashLink.TabIndex = 2;
			this.llbHashLink.TabStop = true;
			this.llbHashLink.Text = "linkLabel1";
			this.llbHashLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.llbHashLink_LinkClicked);
			// 
			// lblHashingAlgorithm
			// 
			this.lblHashingAlgorithm.AutoSize = true;
			this.lblHashingAlgorithm.Location = new System.Drawing.Point(6, 25);
			this.lblHashingAlgorithm.Name = "lblHashingAlgorithm";
			this.lblHashingAlgorithm.Size = new System.Drawing.Size(159, 13);
			this.lblHashingAlgorithm.TabIndex = 1;
			this.lblHashingAlgorithm.Text = "Business key hashing algorithm:";
			// 
			// cboHashingAlgorithm
			// 
			this.cboHashingAlgorithm.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.cboHashingAlgorithm.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboHashingAlgorithm.FormattingEnabled = true;
			this.cboHashingAlgorithm.Location = new System.Drawing.Point(169, 22);
			this.cboHashingAlgorithm.Name = "cboHashingAlgorithm";
			this.cboHashingAlgorithm.Size = new System.Drawing.Size(653, 21);
			this.cboHashingAlgorithm.TabIndex = 87;
			this.cboHashingAlgorithm.SelectedIndexChanged += new System.EventHandler(this.tpgPerformance_ControlValueChanged);
			// 
			// tpgAbout
			// 
			this.tpgAbout.Controls.Add(this.rtbAbout);
			this.tpgAbout.Location = new System.Drawing.Point(4, 22);
			this.tpgAbout.Name = "tpgAbout";
			this.tpgAbout.Padding = new System.Windows.Forms.Padding(3);
			this.tpgAbout.Size = new System.Drawing.Size(840, 383);
			this.tpgAbout.TabIndex = 7;
			this.tpgAbout.Text = "About";
			this.tpgAbout.UseVisualStyleBackColor = true;
			// 
			// rtbAbout
			// 
			this.rtbAbout.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.rtbAbout.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.rtbAbout.Cursor = System.Windows.Forms.Cursors.Default;
			this.rtbAbout.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.rtbAbout.Location = new System.Drawing.Point(7, 7);
			this.rtbAbout.Name = "rtbAbout";
			this.rtbAbout.Size = new System.Drawing.Size(639, 336);
			this.rtbAbout.TabIndex = 0;
			this.rtbAbout.Text = "";
			// 
			// messageList1
			// 
			this.messageList1.AccessibleName = "MessageList";
			this.messageList1.Activation = System.Windows.Forms.ItemActivation.OneClick;
			this.messageList1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.messageList1.BackColor = System.Drawing.SystemColors.Info;
			this.messageList1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
			this.messageList1.Location = new System.Drawing.Point(13, 583);
			this.messageList1.Name = "messageList1";
			this.messageList1.Scrollable = false;
			this.messageList1.Size = new System.Drawing.Size(93, 27);
			this.messageList1.TabIndex = 1;
			this.messageList1.UseCompatibleStateImageBehavior = false;
			this.messageList1.View = System.Windows.Forms.View.Details;
			this.messageList1.Visible = false;
			// 
			// btnNext
			// 
			this.btnNext.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnNext.Location = new System.Drawing.Point(625, 583);
			this.btnNext.Name = "btnNext";
			this.btnNext.Size = new System.Drawing.Size(75, 23);
			this.btnNext.TabIndex = 89;
			this.btnNext.Text = "Next >";
			this.btnNext.UseVisualStyleBackColor = true;
			this.btnNext.Click += new System.EventHandler(this.btnNext_Click);
			// 
			// btnBack
			// 
			this.btnBack.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnBack.Location = new System.Drawing.Point(544, 583);
			this.btnBack.Name = "btnBack";
			this.btnBack.Size = new System.Drawing.Size(75, 23);
			this.btnBack.TabIndex = 88;
			this.btnBack.Text = "< Back";
			this.btnBack.UseVisualStyleBackColor = true;
			this.btnBack.Click += new System.EventHandler(this.btnBack_Click);
			// 
			// bndExistingDimensionInputColumnDefinitionRowset
			// 
			this.bndExistingDimensionInputColumnDefinitionRowset.BindingComplete += new System.Windows.Forms.BindingCompleteEventHandler(this.bndExistingDimensionInputColumnDefinitionRowset_BindingComplete);
			this.bndExistingDimensionInputColumnDefinitionRowset.ListChanged += new System.ComponentModel.ListChangedEventHandler(this.bndExistingDimensionInputColumnDefinitionRowset_ListChanged);
			// 
			// dgvWarningsAndErrors
			// 
			this.dgvWarningsAndErrors.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells;
			this.dgvWarningsAndErrors.BackgroundColor = System.Drawing.SystemColors.Info;
			this.dgvWarningsAndErrors.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.dgvWarningsAndErrors.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None;
			this.dgvWarningsAndErrors.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dgvWarningsAndErrors.ColumnHeadersVisible = false;
			dataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
			dataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Info;
			dataGridViewCellStyle9.Font = new System.Drawing.Font("Tahoma", 8.25F);
			dataGridViewCellStyle9.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(50)))), ((int)(((byte)(50)))), ((int)(((byte)(50)))));
			dataGridViewCellStyle9.Padding = new System.Windows.Forms.Padding(2);
			dataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Info;
			dataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.ControlText;
			dataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
			this.dgvWarningsAndErrors.DefaultCellStyle = dataGridViewCellStyle9;
			this.dgvWarningsAndErrors.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dgvWarningsAndErrors.Location = new System.Drawing.Point(0, 0);
			this.dgvWarningsAndErrors.Name = "dgvWarningsAndErrors";
			this.dgvWarningsAndErrors.RowHeadersVisible = false;
			this.dgvWarningsAndErrors.Size = new System.Drawing.Size(848, 97);
			this.dgvWarningsAndErrors.TabIndex = 13;
			this.dgvWarningsAndErrors.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvWarningsAndErrors_CellContentClick);
			this.dgvWarningsAndErrors.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.ignoreDataGridViewDataError);
			// 
			// tmrValidate
			// 
			this.tmrValidate.Interval = 500;
			this.tmrValidate.Tick += new System.EventHandler(this.tmrValidate_Tick);
			// 
			// lblValidationStatus
			// 
			this.lblValidationStatus.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.lblValidationStatus.AutoSize = true;
			this.lblValidationStatus.Location = new System.Drawing.Point(9, 588);
			this.lblValidationStatus.Name = "lblValidationStatus";
			this.lblValidationStatus.Size = new System.Drawing.Size(86, 13);
			this.lblValidationStatus.TabIndex = 14;
			this.lblValidationStatus.Text = "validation status";
			// 
			// splitContainerControl1
			// 
			this.splitContainerControl1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.splitContainerControl1.Horizontal = false;
			this.splitContainerControl1.Location = new System.Drawing.Point(12, 65);
			this.splitContainerControl1.Name = "splitContainerControl1";
			// 
			// splitContainerControl1.Panel1
			// 
			this.splitContainerControl1.Panel1.Controls.Add(this.tabSCDConfig);
			this.splitContainerControl1.Panel1.Text = "Panel1";
			// 
			// splitContainerControl1.Panel2
			// 
			this.splitContainerControl1.Panel2.Controls.Add(this.WarningsPanel);
			this.splitContainerControl1.Panel2.Text = "Panel2";
			this.splitContainerControl1.Size = new System.Drawing.Size(848, 512);
			this.splitContainerControl1.SplitterPosition = 409;
			this.splitContainerControl1.TabIndex = 93;
			this.splitContainerControl1.Text = "splitContainerControl1";
			// 
			// WarningsPanel
			// 
			this.WarningsPanel.Controls.Add(this.dgvWarningsAndErrors);
			this.WarningsPanel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.WarningsPanel.Location = new System.Drawing.Point(0, 0);
			this.WarningsPanel.Name = "WarningsPanel";
			this.WarningsPanel.Size = new System.Drawing.Size(848, 97);
			this.WarningsPanel.TabIndex = 14;
			// 
			// DimensionMergeSCDEditor
			// 
			this.AcceptButton = this.btnFinish;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(874, 686);
			this.Controls.Add(this.splitContainerControl1);
			this.Controls.Add(this.lblValidationStatus);
			this.Controls.Add(this.messageList1);
			this.Controls.Add(this.btnBack);
			this.Controls.Add(this.btnNext);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnFinish);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MinimumSize = new System.Drawing.Size(882, 713);
			this.Name = "DimensionMergeSCDEditor";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "TF Dimension Merge SCD";
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.DimensionMergeSCDEditor_FormClosing);
			this.Load += new System.EventHandler(this.DimensionMergeSCDEditor_Load);
			this.ResizeEnd += new System.EventHandler(this.DimensionMergeSCDEditor_ResizeEnd);
			this.Controls.SetChildIndex(this.HelpPanel, 0);
			this.Controls.SetChildIndex(this.PanelControl1, 0);
			this.Controls.SetChildIndex(this.btnFinish, 0);
			this.Controls.SetChildIndex(this.btnCancel, 0);
			this.Controls.SetChildIndex(this.btnNext, 0);
			this.Controls.SetChildIndex(this.btnBack, 0);
			this.Controls.SetChildIndex(this.messageList1, 0);
			this.Controls.SetChildIndex(this.lblValidationStatus, 0);
			this.Controls.SetChildIndex(this.splitContainerControl1, 0);
			this.PanelControl1.ResumeLayout(false);
			this.PanelControl1.PerformLayout();
			this.tabSCDConfig.ResumeLayout(false);
			this.tpgExistingDimensionInputColumnDefinition.ResumeLayout(false);
			this.tpgExistingDimensionInputColumnDefinition.PerformLayout();
			this.tpgColumnMapping.ResumeLayout(false);
			this.spcColumnMapping.Panel1.ResumeLayout(false);
			this.spcColumnMapping.Panel2.ResumeLayout(false);
			this.spcColumnMapping.ResumeLayout(false);
			this.SpecialInputColumnMappingBottom.ResumeLayout(false);
			this.panel1.ResumeLayout(false);
			this.SourceColumnMappingsPanel.ResumeLayout(false);
			this.SourceMappingsBottomButtonsPanel.ResumeLayout(false);
			this.tpgRowChangeDetection.ResumeLayout(false);
			this.tpgRowChangeDetection.PerformLayout();
			this.tpgSCD2DateHandling.ResumeLayout(false);
			this.tpgSCD2DateHandling.PerformLayout();
			this.tpgSurrogateKeyHandling.ResumeLayout(false);
			this.pnlSurrogateKeySeed.ResumeLayout(false);
			this.pnlSurrogateKeySeed.PerformLayout();
			this.pnlSurrogateKeyIncrement.ResumeLayout(false);
			this.pnlSurrogateKeyIncrement.PerformLayout();
			this.tpgInferredMember.ResumeLayout(false);
			this.tpgInferredMember.PerformLayout();
			this.tpgOutputColumnSelection.ResumeLayout(false);
			this.tpgOutputColumnSelection.PerformLayout();
			this.tpgAuditing.ResumeLayout(false);
			this.pnlIOCounters.ResumeLayout(false);
			this.pnlIOCounters.PerformLayout();
			this.tpgLogging.ResumeLayout(false);
			this.tpgLogging.PerformLayout();
			this.tpgPerformance.ResumeLayout(false);
			this.PerformancePanel.ResumeLayout(false);
			this.gbxWarningSuppression.ResumeLayout(false);
			this.gbxWarningSuppression.PerformLayout();
			this.groupBox1.ResumeLayout(false);
			this.groupBox1.PerformLayout();
			this.grpThreading.ResumeLayout(false);
			this.grpThreading.PerformLayout();
			this.grpTimeout.ResumeLayout(false);
			this.grpTimeout.PerformLayout();
			this.grpHashing.ResumeLayout(false);
			this.grpHashing.PerformLayout();
			this.tpgAbout.ResumeLayout(false);
			this.splitContainerControl1.ResumeLayout(false);
			this.WarningsPanel.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

        }
    }
}
