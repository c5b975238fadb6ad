/*
 * Runs a three-page wizard dialog that builds a ComparisonManifest from a name, three text options
 * and a left and right provider, or loads one from a .ccm file instead.
 * WizardControl1ActivePageChanging checks each page only when moving forward, and it fills the
 * combos as they are needed. Leaving the name page lists every provider except DocxPress on the
 * left. Leaving the left page lists only providers compatible with the chosen source on the right.
 * The combo handlers store the chosen entry and its parameter group in shared fields. Page
 * validation and WizardControl1Finished later read those fields to check the input and build the
 * manifest.
 */
#define CODE_ANALYSIS

using System;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Windows.Forms;
using GarbeNix.CarbonFramework.UI.Properties;
using GarbeNix.Common;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.Common.Serialization;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Events;
using GarbeNix.UI.PropertyGrid;
using GarbeNix.UI.Wizard;

namespace GarbeNix.CarbonFramework.UI
{
	public partial class NewCompareScenario : Form
	{
		#region Private fields

		/// <summary>
		/// Parameter groups returned by ConfigureProviderEntry; null while no provider is chosen
		/// for that side, and passed both to provider validation and to the manifest.
		/// </summary>
		private IOptionGroup _compareTargetGroup;
		private IOptionGroup _compareSourceGroup;

		/// <summary>
		/// Set from the combo selections; _targetProvider is reset to null when the left side
		/// switches to a provider of another compatibility group.
		/// </summary>
		private ICarbonProviderEntry _sourceProvider;
		private ICarbonProviderEntry _targetProvider;
		
		#endregion // Private fields

		#region Constructors

		public NewCompareScenario(bool trimSpaces, bool ignoreCase, bool ignoreLineEndings)
		{
			InitializeComponent();

			// InitializeComponent sets MinimumModeEnabled to true, so this assignment must stay
			// after it to take effect.
			_wizardControl.MinimumModeEnabled = false;
			
			_trimSpacesCheckBox.Checked = trimSpaces;
			_ignoreCaseCheckBox.Checked = ignoreCase;
			_ignoreLineEndingsCheckBox.Checked = ignoreLineEndings;
		}

		/// <summary>
		/// Defaults: no trimming, case-sensitive, line endings ignored.
		/// </summary>
		public NewCompareScenario() : this(false, false, true)
		{
		}

		#endregion // Constructors

		#region Private methods

		private void Cancel()
		{
			DialogResult = DialogResult.Cancel;
			Close();
		}

		/// <summary>
		/// Enter advances through NextWizardPage, so the empty-name check in ActivePageChanging
		/// still applies.
		/// </summary>
		private void ComparisonNameTextBoxKeyPress(object sender, KeyPressEventArgs e)
		{
			if ((e.KeyChar == '\n') || 
			    (e.KeyChar == '\r')) {
				_wizardControl.NextWizardPage();
			}
		}

		void LeftHandSourceTypeComboSelectedIndexChanged(object sender, EventArgs e)
		{
			var item = _leftHandSourceTypeCombo.SelectedItem as ProviderEntryItem;

			if (item != null) {
				if (_sourceProvider != null) {
					// A source from another compatibility group invalidates the right side: the
					// target is cleared, its grid disabled, and its combo emptied so the left
					// page's forward check refills it with compatible providers.
					if (_sourceProvider.CompatibilityGroupId != item.Entry.CompatibilityGroupId) {
						_targetProvider = null;
						_compareTargetGroup = ConfigureProviderEntry(_targetProvider, _rightHandPropertyGrid);
						_rightHandSourceTypeCombo.Items.Clear();
					}
				}
				_sourceProvider = item.Entry;
				_compareSourceGroup = ConfigureProviderEntry(_sourceProvider, _leftHandPropertyGrid);
			}
		}

		private void NewCompareScenarioKeyDown(object sender, KeyEventArgs e)
		{
			// KeyPreview is set on the form, so Escape reaches this handler before the focused
			// control; SuppressKeyPress keeps the control from handling it too.
			if (e.KeyCode == Keys.Escape) {
				e.SuppressKeyPress = true;
				this.Cancel();
			}
		}

		private void OK()
		{
			DialogResult = DialogResult.OK;
			Close();
		}

		private void OpenExistingButtonOnClick(object sender, EventArgs eventArgs)
		{
			string openFileName;
			
			// A loaded manifest skips all wizard pages and their validation and closes the dialog
			// with OK.
			if (FileHandler.GetOpenFileName(out openFileName,
			                                "ccm",
			                                Strings.NewCompareScenario_Comparison_Manifests____ccm____ccm,
			                                Strings.NewCompareScenario_Open_Existing_Comparison___, 
			                                null,
			                                this)) {
				Manifest = new ComparisonManifest();
				Manifest.LoadContentFrom(openFileName);
				OK();
			}
		}

		void RightHandSourceTypeComboSelectedIndexChanged(object sender, EventArgs e)
		{
			var item = _rightHandSourceTypeCombo.SelectedItem as ProviderEntryItem;

			if (item != null) {
				_targetProvider = item.Entry;
				_compareTargetGroup = ConfigureProviderEntry(_targetProvider, _rightHandPropertyGrid);
			}
		}

		/// <summary>
		/// Shows the entry's expected creation parameters in the grid and returns that group, or
		/// disables an emptied grid and returns null when entry is null.
		/// </summary>
		private IOptionGroup ConfigureProviderEntry(ICarbonProviderEntry entry, Telerik.WinControls.UI.RadPropertyGrid propertyGrid)
		{
			if (entry != null) {
				var returnValue = entry.ExpectedCreationParameters;

				propertyGrid.SelectedObject = new object();
				var store = new ValidatingPropertyStore(new[] {returnValue}, this.Handle);
				propertyGrid.SelectedObject = store;
				// The grid group is looked up by the parameter group's Title, so the description
				// lands on the group the store displays.
				propertyGrid.Groups[returnValue.Title].Description = returnValue.Description;
				propertyGrid.Enabled = true;
				return returnValue;
			}

			// otherwise, no provider selected, pass a null group and disable the grid
			propertyGrid.SelectedObject = null;
			propertyGrid.Enabled = false;
			return null;
		}

		private void WizardControl1ActivePageChanging(object sender, WizardActivePageChangingEventArgs e)
		{
			// Only forward moves are validated; going back is always allowed.
			if (e.Direction == WizardPageChangeDirection.Backward) {
				return;
			}

			var currentPage = e.CurrentPage;

			if (currentPage == _comparisonNamePage) {
				if (string.IsNullOrEmpty(_comparisonNameTextBox.Text)) {
					e.Allow = false;
					ErrorDialog.Show(Strings.NewCompareScenario_No_name_entered,
					                 Strings.NewCompareScenario_You_must_enter_a_name_for_the_comparison_in_order_to_continue_,
					                 Application.ProductName,
					                 this);

					return;
				}

				// Clearing before refilling keeps repeated forward passes from duplicating
				// entries.
				_leftHandSourceTypeCombo.Items.Clear();

				CarbonProviderSetManager.Initialize();
				
				// all providers except docX press include sql
				CarbonProviderSetManager.ProviderEntries.Where(x => x.UniqueId != WellKnownRegister.Providers.DocxPress.UniqueId).
				                        Select(x => new ProviderEntryItem(x))
				                        .Each(x =>
				                              	{
				                              		_leftHandSourceTypeCombo.Items.Add(x);
				                              	});
			} else if (currentPage == _leftHandSidePage) {
				// EndEdit commits a pending cell edit; if the grid is still editing afterwards,
				// the page change is refused.
				if (_leftHandPropertyGrid.IsEditing) {
					_leftHandPropertyGrid.EndEdit();
				}
				if (_leftHandPropertyGrid.IsEditing) {
					e.Allow = false;
					return;
				}

				if (_sourceProvider == null) {
					ErrorDialog.Show(Strings.NewCompareScenario_Validation_Error,
					                 Strings.NewCompareScenario_Select_the_source_for_the_left_hand_side_of_the_comparison,
					                 Application.ProductName,
					                 this);
					e.Allow = false;
					return;
				}
				// Values are saved before validation so the provider checks what was entered, not
				// what the group held earlier.
				_leftHandPropertyGrid.SaveValues();
				// validate the left hand side params.
				var validationResult = _sourceProvider.ValidateEnteredParameters(_compareSourceGroup);

				if (!validationResult.IsValid) {
					ErrorDialog.Show(Strings.NewCompareScenario_Validation_Error,
					                 ValidationResultToDisplayText(validationResult),
					                 Application.ProductName,
					                 this);
					e.Allow = false;
					return;
				}

				// The right combo is filled only when empty. It is emptied only by an incompatible
				// left-side change, so reselecting within the same group keeps the right-side
				// choice.
				if (_rightHandSourceTypeCombo.Items.Count == 0) {
					CarbonProviderSetManager.Initialize();

					// only providers of our compatibility group
					CarbonProviderSetManager.ProviderEntriesCompatibleWith(_sourceProvider).
																								   Select(x => new ProviderEntryItem(x)).
																								   Each(x =>_rightHandSourceTypeCombo.Items.Add(x));
					
					// Setting SelectedIndex raises SelectedIndexChanged, which configures the
					// right-hand grid for the sole compatible provider.
					if (_rightHandSourceTypeCombo.Items.Count == 1) {
						// only one entry imply auto select it.
						_rightHandSourceTypeCombo.SelectedIndex = 0;
					}
				}
			} else if (currentPage == _rightHandSidePage) {
				if (_rightHandPropertyGrid.IsEditing) {
					_rightHandPropertyGrid.EndEdit();
				}
				if (_rightHandPropertyGrid.IsEditing) {
					e.Allow = false;
					return;
				}

				if (_targetProvider == null) {
					ErrorDialog.Show(Strings.NewCompareScenario_Validation_Error,
					                 Strings.NewCompareScenario_Select_the_source_for_the_right_hand_side_of_the_comparison,
					                 Application.ProductName,
					                 this);
					e.Allow = false;
					return;
				}
				// Same commit-then-validate order as the left page; an invalid result blocks
				// finishing.
				_rightHandPropertyGrid.SaveValues();
				// validate the right hand side params.
				var validationResults = _targetProvider.ValidateEnteredParameters(_compareTargetGroup);

				if (!validationResults.IsValid) {
					ErrorDialog.Show(Strings.NewCompareScenario_Validation_Error,
					                 ValidationResultToDisplayText(validationResults),
					                 Application.ProductName,
					                 this);
					e.Allow = false;
				}
			}
		}

		/// <summary>
		/// Reads both providers' UniqueIds and groups; the forward checks on the side pages are
		/// what ensure they were chosen and validated.
		/// </summary>
		private void WizardControl1Finished(object sender, EventArgs e)
		{
			Manifest = new ComparisonManifest(_comparisonNameTextBox.Text,
			                                  _sourceProvider.UniqueId,
			                                  _compareSourceGroup,
			                                  _targetProvider.UniqueId,
			                                  _compareTargetGroup)
			           {
			           	IgnoreLineEndings = _ignoreLineEndingsCheckBox.Checked,
			           	IgnoreCase = _ignoreCaseCheckBox.Checked,
			           	TrimSpaces = _trimSpacesCheckBox.Checked
			           };
			OK();
		}

		#endregion // Private methods

		#region Windows forms designer

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		[SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
		void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(NewCompareScenario));
			this._comparisonNameTextBox = new System.Windows.Forms.TextBox();
			this._leftHandSourceTypeCombo = new System.Windows.Forms.ComboBox();
			this._leftHandPropertyGrid = new ValidatingRadPropertyGrid();
			this._rightHandSourceTypeCombo = new System.Windows.Forms.ComboBox();
			this._rightHandPropertyGrid = new ValidatingRadPropertyGrid();
			this._openExistingButton = new System.Windows.Forms.Button();
			this._wizardControl = new GarbeNix.UI.Wizard.WizardControl();
			this._comparisonNamePage = new GarbeNix.UI.PagedContainers.NotebookPage();
			this._leftHandSidePage = new GarbeNix.UI.PagedContainers.NotebookPage();
			this._rightHandSidePage = new GarbeNix.UI.PagedContainers.NotebookPage();
			this._ignoreCaseCheckBox = new System.Windows.Forms.CheckBox();
			this._trimSpacesCheckBox = new System.Windows.Forms.CheckBox();
			this._ignoreLineEndingsCheckBox = new System.Windows.Forms.CheckBox();
			System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
			System.Windows.Forms.Label label1;
			System.Windows.Forms.Label leftHandPromptLabel;
			System.Windows.Forms.TableLayoutPanel tableLayoutPanel2;
			System.Windows.Forms.Label label2;
			System.Windows.Forms.TableLayoutPanel tableLayoutPanel3;
			System.Windows.Forms.Label label3;
			System.Windows.Forms.Label rightHandPromptLabel;
			tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
			label1 = new System.Windows.Forms.Label();
			leftHandPromptLabel = new System.Windows.Forms.Label();
			rightHandPromptLabel = new System.Windows.Forms.Label();
			tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
			label2 = new System.Windows.Forms.Label();
			tableLayoutPanel3 = new System.Windows.Forms.TableLayoutPanel();
			label3 = new System.Windows.Forms.Label();
			System.Windows.Forms.Label label4 = new System.Windows.Forms.Label();
			tableLayoutPanel1.SuspendLayout();
			tableLayoutPanel2.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this._leftHandPropertyGrid)).BeginInit();
			tableLayoutPanel3.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this._rightHandPropertyGrid)).BeginInit();
			this._comparisonNamePage.SuspendLayout();
			this._leftHandSidePage.SuspendLayout();
			this._rightHandSidePage.SuspendLayout();
			this.SuspendLayout();
			// 
			// tableLayoutPanel1
			// 
			tableLayoutPanel1.ColumnCount = 2;
			tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			tableLayoutPanel1.Controls.Add(this._comparisonNameTextBox, 1, 0);
			tableLayoutPanel1.Controls.Add(label1, 0, 0);
			tableLayoutPanel1.Controls.Add(this._openExistingButton, 1, 5);
			tableLayoutPanel1.Controls.Add(this._ignoreCaseCheckBox, 1, 2);
			tableLayoutPanel1.Controls.Add(this._trimSpacesCheckBox, 1, 3);
			tableLayoutPanel1.Controls.Add(this._ignoreLineEndingsCheckBox, 1, 4);
			tableLayoutPanel1.Controls.Add(label4, 0, 2);
			tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
			tableLayoutPanel1.Location = new System.Drawing.Point(8, 8);
			tableLayoutPanel1.Name = "tableLayoutPanel1";
			tableLayoutPanel1.RowCount = 6;
			tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
			tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
			tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
			tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
			tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
			tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
			tableLayoutPanel1.Size = new System.Drawing.Size(490, 390);
			tableLayoutPanel1.TabIndex = 20;
			// 
			// _comparisonNameTextBox
			// 
			this._comparisonNameTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
			this._comparisonNameTextBox.Location = new System.Drawing.Point(61, 3);
			this._comparisonNameTextBox.Name = "_comparisonNameTextBox";
			this._comparisonNameTextBox.Size = new System.Drawing.Size(436, 23);
			this._comparisonNameTextBox.Text = Strings.NewCompareScenario_ComparisonNameDefault;
			this._comparisonNameTextBox.TabIndex = 19;
			this._comparisonNameTextBox.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.ComparisonNameTextBoxKeyPress);
			// 
			// label1
			// 
			label1.Anchor = System.Windows.Forms.AnchorStyles.Right;
			label1.AutoSize = true;
			label1.Location = new System.Drawing.Point(13, 7);
			label1.Name = "label1";
			label1.Size = new System.Drawing.Size(42, 15);
			label1.TabIndex = 20;
			label1.Text = Strings.NewCompareScenario_Name_;
			// 
			// _openExistingButton
			// 
			this._openExistingButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this._openExistingButton.Click += new System.EventHandler(this.OpenExistingButtonOnClick);
			this._openExistingButton.Location = new System.Drawing.Point(378, 354);
			this._openExistingButton.Margin = new System.Windows.Forms.Padding(12);
			this._openExistingButton.Name = "_openExistingButton";
			this._openExistingButton.Size = new System.Drawing.Size(100, 24);
			this._openExistingButton.TabIndex = 21;
			this._openExistingButton.Text = Strings.NewCompareScenario_Open_Existing___;
			// 
			// leftHandPromptLabel
			// 
			leftHandPromptLabel.Anchor = System.Windows.Forms.AnchorStyles.Left;
			leftHandPromptLabel.AutoSize = true;
			leftHandPromptLabel.Location = new System.Drawing.Point(3, 7);
			leftHandPromptLabel.Name = "leftHandPromptLabel";
			leftHandPromptLabel.Size = new System.Drawing.Size(42, 15);
			leftHandPromptLabel.TabIndex = 20;
			leftHandPromptLabel.Margin = new Padding(0, 12, 0, 3);
			leftHandPromptLabel.Text = Strings.NewCompareScenario_Click_on_the_items_below_to_configure_the_selected_source;
			// 
			// rightHandPromptLabel
			// 
			rightHandPromptLabel.Anchor = System.Windows.Forms.AnchorStyles.Left;
			rightHandPromptLabel.AutoSize = true;
			rightHandPromptLabel.Location = new System.Drawing.Point(3, 7);
			rightHandPromptLabel.Name = "rightHandPromptLabel";
			rightHandPromptLabel.Size = new System.Drawing.Size(42, 15);
			rightHandPromptLabel.TabIndex = 20;
			rightHandPromptLabel.Margin = new Padding(0, 12, 0, 3);
			rightHandPromptLabel.Text = Strings.NewCompareScenario_Click_on_the_items_below_to_configure_the_selected_source;
			// 
			// tableLayoutPanel2
			// 
			tableLayoutPanel2.ColumnCount = 2;
			tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			tableLayoutPanel2.Controls.Add(label2, 0, 0);
			tableLayoutPanel2.Controls.Add(this._leftHandSourceTypeCombo, 1, 0);
			tableLayoutPanel2.Controls.Add(leftHandPromptLabel, 1, 1);
			tableLayoutPanel2.Controls.Add(this._leftHandPropertyGrid, 1, 2);
			tableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill;
			tableLayoutPanel2.Location = new System.Drawing.Point(0, 0);
			tableLayoutPanel2.Name = "tableLayoutPanel2";
			tableLayoutPanel2.RowCount = 3;
			tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
			tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
			tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			tableLayoutPanel2.Size = new System.Drawing.Size(506, 406);
			tableLayoutPanel2.TabIndex = 0;
			// 
			// label2
			// 
			label2.Anchor = System.Windows.Forms.AnchorStyles.Right;
			label2.AutoSize = true;
			label2.Location = new System.Drawing.Point(3, 6);
			label2.Name = "label2";
			label2.Size = new System.Drawing.Size(72, 15);
			label2.TabIndex = 0;
			label2.Text = Strings.NewCompareScenario_Source_type_;
			// 
			// _leftHandSourceTypeCombo
			// 
			this._leftHandSourceTypeCombo.Dock = System.Windows.Forms.DockStyle.Fill;
			this._leftHandSourceTypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this._leftHandSourceTypeCombo.FormattingEnabled = true;
			this._leftHandSourceTypeCombo.Location = new System.Drawing.Point(81, 3);
			this._leftHandSourceTypeCombo.Name = "_leftHandSourceTypeCombo";
			this._leftHandSourceTypeCombo.Size = new System.Drawing.Size(422, 23);
			this._leftHandSourceTypeCombo.TabIndex = 1;
			this._leftHandSourceTypeCombo.SelectedIndexChanged += new System.EventHandler(this.LeftHandSourceTypeComboSelectedIndexChanged);
			// 
			// _leftHandPropertyGrid
			// 
			this._leftHandPropertyGrid.Dock = System.Windows.Forms.DockStyle.Fill;
			this._leftHandPropertyGrid.Location = new System.Drawing.Point(81, 30);
			this._leftHandPropertyGrid.Name = "_leftHandPropertyGrid";
			this._leftHandPropertyGrid.PropertySort = System.Windows.Forms.PropertySort.CategorizedAlphabetical;
			this._leftHandPropertyGrid.Size = new System.Drawing.Size(422, 373);
			this._leftHandPropertyGrid.TabIndex = 2;
			this._leftHandPropertyGrid.Text = string.Empty;
			// 
			// tableLayoutPanel3
			// 
			tableLayoutPanel3.ColumnCount = 2;
			tableLayoutPanel3.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			tableLayoutPanel3.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			tableLayoutPanel3.Controls.Add(label3, 0, 0);
			tableLayoutPanel3.Controls.Add(this._rightHandSourceTypeCombo, 1, 0);
			tableLayoutPanel3.Controls.Add(rightHandPromptLabel, 1, 1);
			tableLayoutPanel3.Controls.Add(this._rightHandPropertyGrid, 1, 2);
			tableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill;
			tableLayoutPanel3.Location = new System.Drawing.Point(0, 0);
			tableLayoutPanel3.Name = "tableLayoutPanel3";
			tableLayoutPanel3.RowCount = 3;
			tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
			tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
			tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			tableLayoutPanel3.Size = new System.Drawing.Size(506, 406);
			tableLayoutPanel3.TabIndex = 1;
			// 
			// label3
			// 
			label3.Anchor = System.Windows.Forms.AnchorStyles.Right;
			label3.AutoSize = true;
			label3.Location = new System.Drawing.Point(3, 6);
			label3.Name = "label3";
			label3.Size = new System.Drawing.Size(72, 15);
			label3.TabIndex = 0;
			label3.Text = Strings.NewCompareScenario_Source_type_;
			// 
			// _rightHandSourceTypeCombo
			// 
			this._rightHandSourceTypeCombo.Dock = System.Windows.Forms.DockStyle.Fill;
			this._rightHandSourceTypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this._rightHandSourceTypeCombo.FormattingEnabled = true;
			this._rightHandSourceTypeCombo.Location = new System.Drawing.Point(81, 3);
			this._rightHandSourceTypeCombo.Name = "_rightHandSourceTypeCombo";
			this._rightHandSourceTypeCombo.Size = new System.Drawing.Size(422, 23);
			this._rightHandSourceTypeCombo.TabIndex = 1;
			this._rightHandSourceTypeCombo.SelectedIndexChanged += new System.EventHandler(this.RightHandSourceTypeComboSelectedIndexChanged);
			// 
			// _rightHandPropertyGrid
			// 
			this._rightHandPropertyGrid.Dock = System.Windows.Forms.DockStyle.Fill;
			this._rightHandPropertyGrid.Location = new System.Drawing.Point(81, 30);
			this._rightHandPropertyGrid.Name = "_rightHandPropertyGrid";
			this._rightHandPropertyGrid.PropertySort = System.Windows.Forms.PropertySort.CategorizedAlphabetical;
			this._rightHandPropertyGrid.Size = new System.Drawing.Size(422, 373);
			this._rightHandPropertyGrid.TabIndex = 2;
			this._rightHandPropertyGrid.Text = string.Empty;
			// 
			// _wizardControl
			// 
			this._wizardControl.AutomaticButtonDisabling = true;
			this._wizardControl.BackButtonProperties.Caption = Strings.NewCompareScenario_Back;
			this._wizardControl.BackButtonProperties.Enabled = true;
			this._wizardControl.BackButtonProperties.Visible = true;
			this._wizardControl.BackColor = System.Drawing.SystemColors.ControlLightLight;
			this._wizardControl.CancelButtonProperties.Caption = Strings.NewCompareScenario_Cancel;
			this._wizardControl.CancelButtonProperties.Enabled = true;
			this._wizardControl.CancelButtonProperties.Visible = true;
			this._wizardControl.ChunkyTabsWidth = 173;
			this._wizardControl.Dock = System.Windows.Forms.DockStyle.Fill;
			this._wizardControl.ExtraButtonDown = false;
			this._wizardControl.ExtraButtonText = "extra button";
			this._wizardControl.FinishButtonProperties.Caption = Strings.NewCompareScenario_Finish;
			this._wizardControl.FinishButtonProperties.Enabled = true;
			this._wizardControl.FinishButtonProperties.Visible = true;
			this._wizardControl.Location = new System.Drawing.Point(0, 0);
			this._wizardControl.MinimumMode = false;
			this._wizardControl.MinimumModeEnabled = true;
			this._wizardControl.MinimumSize = new System.Drawing.Size(711, 485);
			this._wizardControl.MinTabHeight = 0;
			this._wizardControl.Name = "_wizardControl";
			this._wizardControl.NextButtonProperties.Caption = Strings.NewCompareScenario_Next;
			this._wizardControl.NextButtonProperties.Enabled = true;
			this._wizardControl.NextButtonProperties.Visible = true;
			this._wizardControl.PageMargin = new System.Windows.Forms.Padding(16);
			this._wizardControl.ShowChunkyTabs = true;
			this._wizardControl.ShowExtraButton = false;
			this._wizardControl.ShowNumbers = false;
			this._wizardControl.ShowTabFadeOut = true;
			this._wizardControl.ShowTrail = false;
			this._wizardControl.Size = new System.Drawing.Size(711, 485);
			this._wizardControl.TabFadeOutWidth = 12;
			this._wizardControl.TabIndex = 0;
			this._wizardControl.TabsAreClickable = true;
			this._wizardControl.TabsFillControl = false;
			this._wizardControl.TrailWidth = 8;
			this._wizardControl.WizardPages.Add(this._comparisonNamePage);
			this._wizardControl.WizardPages.Add(this._leftHandSidePage);
			this._wizardControl.WizardPages.Add(this._rightHandSidePage);
			this._wizardControl.ActivePageChanging += new System.EventHandler<WizardActivePageChangingEventArgs>(this.WizardControl1ActivePageChanging);
			this._wizardControl.Finished += new System.EventHandler<System.EventArgs>(this.WizardControl1Finished);
			this._wizardControl.CancelButtonClicked += ((sender, args) => Cancel());
			// 
			// _comparisonNamePage
			// 
			this._comparisonNamePage.Controls.Add(tableLayoutPanel1);
			this._comparisonNamePage.Description = Strings.NewCompareScenario_Enter_a_name_for_the_comparison;
			this._comparisonNamePage.Dock = System.Windows.Forms.DockStyle.Fill;
			this._comparisonNamePage.Location = new System.Drawing.Point(0, 0);
			this._comparisonNamePage.Name = "_comparisonNamePage";
			this._comparisonNamePage.Padding = new System.Windows.Forms.Padding(8);
			this._comparisonNamePage.Selectable = true;
			this._comparisonNamePage.Size = new System.Drawing.Size(506, 406);
			this._comparisonNamePage.TabIndex = 2;
			this._comparisonNamePage.Title = Strings.NewCompareScenario_Enter_name;
			// 
			// _leftHandSidePage
			// 
			this._leftHandSidePage.Controls.Add(tableLayoutPanel2);
			this._leftHandSidePage.Description = Strings.NewCompareScenario_Select_the_source_for_the_left_hand_side_of_the_comparison;
			this._leftHandSidePage.Dock = System.Windows.Forms.DockStyle.Fill;
			this._leftHandSidePage.Location = new System.Drawing.Point(0, 0);
			this._leftHandSidePage.Name = "_leftHandSidePage";
			this._leftHandSidePage.Selectable = true;
			this._leftHandSidePage.Size = new System.Drawing.Size(506, 406);
			this._leftHandSidePage.TabIndex = 0;
			this._leftHandSidePage.Title = Strings.NewCompareScenario_Select_left_hand_side;
			// 
			// _rightHandSidePage
			// 
			this._rightHandSidePage.Controls.Add(tableLayoutPanel3);
			this._rightHandSidePage.Description = Strings.NewCompareScenario_Select_the_source_for_the_right_hand_side_of_the_comparison;
			this._rightHandSidePage.Dock = System.Windows.Forms.DockStyle.Fill;
			this._rightHandSidePage.Location = new System.Drawing.Point(0, 0);
			this._rightHandSidePage.Name = "_rightHandSidePage";
			this._rightHandSidePage.Selectable = true;
			this._rightHandSidePage.Size = new System.Drawing.Size(506, 406);
			this._rightHandSidePage.TabIndex = 1;
			this._rightHandSidePage.Title = Strings.NewCompareScenario_Select_right_hand_side;
			// 
			// _ignoreCaseCheckBox
			// 
			this._ignoreCaseCheckBox.AutoSize = true;
			this._ignoreCaseCheckBox.Location = new System.Drawing.Point(61, 52);
			this._ignoreCaseCheckBox.Name = "_ignoreCaseCheckBox";
			this._ignoreCaseCheckBox.Size = new System.Drawing.Size(82, 19);
			this._ignoreCaseCheckBox.TabIndex = 22;
			this._ignoreCaseCheckBox.Text = Strings.NewCompareScenario_Ignore_case;
			this._ignoreCaseCheckBox.UseVisualStyleBackColor = true;
			// 
			// _trimSpacesCheckBox
			// 
			this._trimSpacesCheckBox.AutoSize = true;
			this._trimSpacesCheckBox.Location = new System.Drawing.Point(61, 77);
			this._trimSpacesCheckBox.Name = "_trimSpacesCheckBox";
			this._trimSpacesCheckBox.Size = new System.Drawing.Size(82, 19);
			this._trimSpacesCheckBox.TabIndex = 22;
			this._trimSpacesCheckBox.Text = Strings.NewCompareScenario_Trim_spaces;
			this._trimSpacesCheckBox.UseVisualStyleBackColor = true;
			// 
			// _ignoreLineEndingsCheckBox
			// 
			this._ignoreLineEndingsCheckBox.AutoSize = true;
			this._ignoreLineEndingsCheckBox.Location = new System.Drawing.Point(61, 102);
			this._ignoreLineEndingsCheckBox.Name = "_ignoreLineEndingsCheckBox";
			this._ignoreLineEndingsCheckBox.Size = new System.Drawing.Size(82, 19);
			this._ignoreLineEndingsCheckBox.TabIndex = 22;
			this._ignoreLineEndingsCheckBox.Text = Strings.NewCompareScenario_Ignore_line_endings;
			this._ignoreLineEndingsCheckBox.UseVisualStyleBackColor = true;
			// 
			// label4
			// 
			label4.Anchor = System.Windows.Forms.AnchorStyles.Right;
			label4.AutoSize = true;
			label4.Location = new System.Drawing.Point(3, 54);
			label4.Name = "label4";
			label4.Size = new System.Drawing.Size(52, 15);
			label4.TabIndex = 20;
			label4.Text = Strings.NewCompareScenario_Options_;
			// 
			// NewCompareScenario
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(711, 485);
			this.Controls.Add(this._wizardControl);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.KeyPreview = true;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "NewCompareScenario";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = Strings.NewCompareScenario_New_comparison_scenario;
			this.KeyDown += NewCompareScenarioKeyDown;
			tableLayoutPanel1.ResumeLayout(false);
			tableLayoutPanel1.PerformLayout();
			tableLayoutPanel2.ResumeLayout(false);
			tableLayoutPanel2.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this._leftHandPropertyGrid)).EndInit();
			tableLayoutPanel3.ResumeLayout(false);
			tableLayoutPanel3.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this._rightHandPropertyGrid)).EndInit();
			this._comparisonNamePage.ResumeLayout(false);
			this._leftHandSidePage.ResumeLayout(false);
			this._rightHandSidePage.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		private Button _openExistingButton;
		private TextBox _comparisonNameTextBox;

		#endregion // Windows Forms designer

		#region Controls

		/// <summary>
		/// Combo items are ProviderEntryItem objects, displayed by their entry's DescriptiveName.
		/// </summary>
		private ComboBox _leftHandSourceTypeCombo;
		private ValidatingRadPropertyGrid _leftHandPropertyGrid;

		private ComboBox _rightHandSourceTypeCombo;
		private ValidatingRadPropertyGrid _rightHandPropertyGrid;
		private GarbeNix.UI.PagedContainers.NotebookPage _leftHandSidePage;
		private GarbeNix.UI.PagedContainers.NotebookPage _rightHandSidePage;
		private GarbeNix.UI.PagedContainers.NotebookPage _comparisonNamePage;
		/// <summary>
		/// Checkbox states are copied into the manifest only when the wizard finishes.
		/// </summary>
		private CheckBox _ignoreCaseCheckBox;
		private CheckBox _trimSpacesCheckBox;
		private CheckBox _ignoreLineEndingsCheckBox;
		private WizardControl _wizardControl;

		#endregion // Controls
	}
}
