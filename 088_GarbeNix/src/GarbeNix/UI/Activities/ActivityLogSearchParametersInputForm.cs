/*
 * Collects activity-log search filters in a dialog where each row pairs a check box with an input,
 * and only checked rows reach the ActivityLogSearchParameters built by SelectedParameters. Editing
 * an input sets its row's check box through the event handlers below, so the boxes normally follow
 * what the user touched. Apply works the other way, pushing an existing parameters object back
 * into the controls. The constructor wires the date-range menu, starts with the current week and
 * fills the status list with every StatusMessageType value. OK hands SelectedParameters to
 * Complete, and Cancel calls Cancel.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Messages;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using Telerik.WinControls.UI;
using Telerik.WinControls.UI.Data;

namespace GarbeNix.UI.Activities
{
	public class ActivityLogSearchParametersInputForm : DialogueForm<ActivityLogSearchParameters>
	{
		public ActivityLogSearchParametersInputForm()
		{
			InitializeComponent();

			#region RadMenuItem Events - Added in Code because of Generated File to keep it simplistic

			this.todayMenuItem.Click += ( s, e ) =>
				{
					SetDateRange( start : DateTime.Now.Date, end : DateTime.Now.Date );
				};
			
			// The range runs from the culture-dependent week start given by StartOfWeek to today's
			// date.
			this.thisWeekMenuItem.Click += (s, e) =>
				{
					SetDateRange(start: DateTimeExtensions.StartOfWeek(DateTime.Now, CultureInfo.CurrentCulture), end: DateTime.Now.Date);
				};

			this.thisMonthMenuItem.Click += (s, e) =>
				{
					SetDateRange(start: DateTime.Now.StartOfMonth(), end: DateTime.Now.Date);
				};

			this.thisYearMenuItem.Click += (s, e) =>
				{
					SetDateRange(start: DateTime.Now.StartOfYear(), end: DateTime.Now.Date);
				};

			this.anyTimeMenuItem.Click += ( s, e ) =>
			{
				// Passing nulls unchecks both date rows and leaves the pickers' values as they
				// are, so SelectedParameters yields no date bounds.
				SetDateRange( start : null, end : null );
			};
			
			#endregion

			// Set initial date range to `This Week`
			SetDateRange( DateTimeExtensions.StartOfWeek( DateTime.Now, CultureInfo.CurrentCulture ), DateTime.Now.Date );

			// Configure Drop-Down list items
			foreach( StatusMessageType item in Enum.GetValues( typeof( StatusMessageType ) ).Cast<StatusMessageType>() ) {
				RadListDataItem rdi = null;
				// If building or adding an item throws, the half-built item is disposed before the
				// exception is passed on.
				try{
					rdi = new RadListDataItem( item.ToString() );
					rdi.Image = item.GetImage();
					rdi.Tag   = item;
					this.endStatusDropDown.Items.Add( rdi );
				}
				catch{
					if( rdi != null ) rdi.Dispose();
					throw;
				}
			}
			// Select first item
			this.endStatusDropDown.SelectedIndex = 0;
			// Setting SelectedIndex fires EndStatusDropDownSelectedIndexChanged, which checks the
			// box, so it must be unchecked after that line for the status filter to start off.
			this.endStatusCheck.Checked          = false;
		}

		public ActivityLogSearchParameters SelectedParameters {
			get {
				DateTime?         endDate,
				                  startDate;
				StatusMessageType?endingStatus;
				string            titlePart,
					              messagePart;

				// An unchecked row gives null, so it adds no filter. For example, with only the
				// start box checked, the end date is null.
				startDate = this.startDateCheck.Checked ? (DateTime?)this.startDatePicker.Value : null;
				endDate   = this.endDateCheck  .Checked ? (DateTime?)this.endDatePicker  .Value : null;

				// The item's Tag holds the enum value stored in the constructor, so the cast
				// recovers it directly without parsing the display text.
				endingStatus = this.endStatusCheck.Checked
					               ? (StatusMessageType?)(StatusMessageType)this.endStatusDropDown.SelectedItem.Tag
					               : null;

				// The text is taken as typed, untrimmed, whenever its box is checked.
				titlePart =   this.titleContainsCheck.Checked   ? this.titleContainsTextBox  .Text : null;
				messagePart = this.messageContainsCheck.Checked ? this.messageContainsTextBox.Text : null;

				return new ActivityLogSearchParameters( startDate, endDate, titlePart, messagePart, endingStatus );
			}
		}

		/// <summary>
		/// Setting the two text boxes fires their TextChanged handlers, which check each box only
		/// when the new text is not null or whitespace.
		/// </summary>
		public void Apply(ActivityLogSearchParameters parameters)
		{
			if( parameters == null ) {
				return;
			}

			// Set date range
			SetDateRange( parameters.StartDate, parameters.EndDate );

			// Set ending status
			if( ( this.endStatusCheck.Checked = parameters.EndingStatus.HasValue ) ) {
				// The selected item is found by comparing Tags. If no item matches, the previous
				// selection stays while the box remains checked.
				this.endStatusCheck.Checked = true;
				var item = this.endStatusDropDown.Items.FirstOrDefault( x => (StatusMessageType)x.Tag == parameters.EndingStatus.Value );
				if( item != null ) this.endStatusDropDown.SelectedItem = item;
			}

			// Set title part
			this.titleContainsTextBox.Text = parameters.ActivityTitlePart;

			// Set message part
			this.messageContainsTextBox.Text = parameters.MessagePart;
		}

		void CancelButtonClick(object sender, EventArgs e)
		{
			this.Cancel();
		}

		void DateRangeButtonClick(object sender, EventArgs e)
		{
			// The offset of (0, Height) places the menu at the button's bottom-left corner.
			this.dateRangeContextMenu.Show( this.dateRangeButton, new Point( 0, this.dateRangeButton.Height ) );
		}

		void EndDatePickerValueChanged(object sender, EventArgs e)
		{
			this.endDateCheck.Checked = true;
		}

		void EndStatusDropDownSelectedIndexChanged(object sender, PositionChangedEventArgs e)
		{
			this.endStatusCheck.Checked = true;
		}

		void MessageContainsTextBoxTextChanged(object sender, EventArgs e)
		{
			// Text that is only whitespace unchecks the box, so blank input never becomes a
			// filter.
			this.messageContainsCheck.Checked = !String.IsNullOrWhiteSpace( this.messageContainsTextBox.Text );
		}

		void OKButtonClick(object sender, EventArgs e)
		{
			this.Complete( this.SelectedParameters );
		}

		/// <summary>
		/// Each check box is set before its picker. The picker's ValueChanged handler then checks
		/// the box again, which agrees because a value is set only when present.
		/// </summary>
		private void SetDateRange(DateTime? start, DateTime? end)
		{
			// Start
			this.startDateCheck.Checked = start.HasValue;
			if( start.HasValue ) { this.startDatePicker.Value = start.Value; }
			// End
			this.endDateCheck.Checked = end.HasValue;
			if( end.HasValue ) { this.endDatePicker.Value = end.Value; }
		}

		void StartDatePickerValueChanged(object sender, EventArgs e)
		{
			this.startDateCheck.Checked = true;
		}

		void TitleContainsTextBoxTextChanged(object sender, EventArgs e)
		{
			this.titleContainsCheck.Checked = !String.IsNullOrWhiteSpace( this.titleContainsTextBox.Text );
		}

		// === Designer
		private IContainer components = null;

		[System.Diagnostics.CodeAnalysis.SuppressMessage(
			"Microsoft.Reliability",
			"CA2000:Dispose objects before losing scope",
			Justification="Generated code.")]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.startDateCheck = new Telerik.WinControls.UI.RadCheckBox();
			this.endDateCheck = new Telerik.WinControls.UI.RadCheckBox();
			this.endStatusCheck = new Telerik.WinControls.UI.RadCheckBox();
			this.titleContainsCheck = new Telerik.WinControls.UI.RadCheckBox();
			this.messageContainsCheck = new Telerik.WinControls.UI.RadCheckBox();
			this.endStatusDropDown = new Telerik.WinControls.UI.RadDropDownList();
			this.titleContainsTextBox = new Telerik.WinControls.UI.RadTextBox();
			this.messageContainsTextBox = new Telerik.WinControls.UI.RadTextBox();
			this.endDatePicker = new Telerik.WinControls.UI.RadDateTimePicker();
			this.startDatePicker = new Telerik.WinControls.UI.RadDateTimePicker();
			this.dateRangeButton = new Telerik.WinControls.UI.RadButton();
			this.radLabel1 = new Telerik.WinControls.UI.RadLabel();
			this.dateRangeContextMenu = new Telerik.WinControls.UI.RadContextMenu(this.components);
			this.todayMenuItem = new Telerik.WinControls.UI.RadMenuItem();
			this.thisWeekMenuItem = new Telerik.WinControls.UI.RadMenuItem();
			this.thisMonthMenuItem = new Telerik.WinControls.UI.RadMenuItem();
			this.thisYearMenuItem = new Telerik.WinControls.UI.RadMenuItem();
			this.anyTimeMenuItem = new Telerik.WinControls.UI.RadMenuItem();
			RadButton okButton = new Telerik.WinControls.UI.RadButton();
			TableLayoutPanel tableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
			GarbeNix.UI.Branding.MirrorHeader mirrorHeader = new GarbeNix.UI.Branding.MirrorHeader();
			Panel bottomPanel = new System.Windows.Forms.Panel();
			RadButton cancelButton = new Telerik.WinControls.UI.RadButton();
			((System.ComponentModel.ISupportInitialize)(okButton)).BeginInit();
			tableLayoutPanel.SuspendLayout();
			bottomPanel.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(cancelButton)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.startDateCheck)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.endDateCheck)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.endStatusCheck)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.titleContainsCheck)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.messageContainsCheck)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.endStatusDropDown)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.titleContainsTextBox)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.messageContainsTextBox)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.endDatePicker)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.startDatePicker)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.dateRangeButton)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel1)).BeginInit();
			this.SuspendLayout();
			// 
			// okButton
			// 
			okButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			okButton.Location = new System.Drawing.Point(312, 13);
			okButton.Margin = new System.Windows.Forms.Padding(3, 12, 6, 12);
			okButton.Name = "okButton";
			okButton.Size = new System.Drawing.Size(67, 24);
			okButton.TabIndex = 2;
			okButton.Text = ActivityLogs.ActivityMessages.Global_OK;
			okButton.Click += new System.EventHandler(this.OKButtonClick);
			// 
			// tableLayoutPanel
			// 
			tableLayoutPanel.BackColor = System.Drawing.Color.White;
			tableLayoutPanel.ColumnCount = 3;
			tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			tableLayoutPanel.Controls.Add(mirrorHeader, 0, 0);
			tableLayoutPanel.Controls.Add(bottomPanel, 0, 9);
			tableLayoutPanel.Controls.Add(this.startDateCheck, 0, 3);
			tableLayoutPanel.Controls.Add(this.endDateCheck, 0, 4);
			tableLayoutPanel.Controls.Add(this.endStatusCheck, 0, 5);
			tableLayoutPanel.Controls.Add(this.titleContainsCheck, 0, 6);
			tableLayoutPanel.Controls.Add(this.messageContainsCheck, 0, 7);
			tableLayoutPanel.Controls.Add(this.endStatusDropDown, 1, 5);
			tableLayoutPanel.Controls.Add(this.titleContainsTextBox, 1, 6);
			tableLayoutPanel.Controls.Add(this.messageContainsTextBox, 1, 7);
			tableLayoutPanel.Controls.Add(this.endDatePicker, 1, 4);
			tableLayoutPanel.Controls.Add(this.startDatePicker, 1, 3);
			tableLayoutPanel.Controls.Add(this.dateRangeButton, 2, 3);
			tableLayoutPanel.Controls.Add(this.radLabel1, 0, 2);
			tableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
			tableLayoutPanel.Location = new System.Drawing.Point(0, 0);
			tableLayoutPanel.Name = "tableLayoutPanel";
			tableLayoutPanel.RowCount = 10;
			tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
			tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
			tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
			tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48F));
			tableLayoutPanel.Size = new System.Drawing.Size(467, 249);
			tableLayoutPanel.TabIndex = 7;
			// 
			// mirrorHeader
			// 
			mirrorHeader.BackColor = System.Drawing.Color.White;
			tableLayoutPanel.SetColumnSpan(mirrorHeader, 3);
			mirrorHeader.Dock = System.Windows.Forms.DockStyle.Fill;
			mirrorHeader.Font = new System.Drawing.Font("Segoe UI", 14.25F, System.Drawing.FontStyle.Bold);
			mirrorHeader.Image = null;
			mirrorHeader.Location = new System.Drawing.Point(0, 0);
			mirrorHeader.Margin = new System.Windows.Forms.Padding(0);
			mirrorHeader.MaximumSize = new System.Drawing.Size(0, 32);
			mirrorHeader.Name = "mirrorHeader";
			mirrorHeader.Size = new System.Drawing.Size(467, 32);
			mirrorHeader.TabIndex = 5;
			mirrorHeader.Text = ActivityLogs.ActivityMessages.ActivityLogSearchParametersInputForm_SearchActivityLog;
			// 
			// bottomPanel
			// 
			bottomPanel.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			tableLayoutPanel.SetColumnSpan(bottomPanel, 3);
			bottomPanel.Controls.Add(cancelButton);
			bottomPanel.Controls.Add(okButton);
			bottomPanel.Dock = System.Windows.Forms.DockStyle.Fill;
			bottomPanel.Location = new System.Drawing.Point(0, 200);
			bottomPanel.Margin = new System.Windows.Forms.Padding(0);
			bottomPanel.Name = "bottomPanel";
			bottomPanel.Size = new System.Drawing.Size(467, 49);
			bottomPanel.TabIndex = 6;
			// 
			// cancelButton
			// 
			cancelButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			cancelButton.Location = new System.Drawing.Point(388, 13);
			cancelButton.Margin = new System.Windows.Forms.Padding(3, 12, 12, 12);
			cancelButton.Name = "cancelButton";
			cancelButton.Size = new System.Drawing.Size(67, 24);
			cancelButton.TabIndex = 4;
			cancelButton.Text = ActivityLogs.ActivityMessages.Global_Cancel;
			cancelButton.Click += new System.EventHandler(this.CancelButtonClick);
			// 
			// startDateCheck
			// 
			this.startDateCheck.Location = new System.Drawing.Point(12, 66);
			this.startDateCheck.Margin = new System.Windows.Forms.Padding(12, 3, 3, 3);
			this.startDateCheck.Name = "startDateCheck";
			this.startDateCheck.Size = new System.Drawing.Size(145, 18);
			this.startDateCheck.TabIndex = 7;
			this.startDateCheck.Text = ActivityLogs.ActivityMessages.ActivityLogSearchParametersInputForm_FinishedAfterTheStartOf;
			// 
			// endDateCheck
			// 
			this.endDateCheck.Location = new System.Drawing.Point(12, 92);
			this.endDateCheck.Margin = new System.Windows.Forms.Padding(12, 3, 3, 3);
			this.endDateCheck.Name = "endDateCheck";
			this.endDateCheck.Size = new System.Drawing.Size(152, 18);
			this.endDateCheck.TabIndex = 8;
			this.endDateCheck.Text = ActivityLogs.ActivityMessages.ActivityLogSearchParametersInputForm_FinishedBeforeTheEndOf;
			// 
			// endStatusCheck
			// 
			this.endStatusCheck.Location = new System.Drawing.Point(12, 118);
			this.endStatusCheck.Margin = new System.Windows.Forms.Padding(12, 3, 3, 3);
			this.endStatusCheck.Name = "endStatusCheck";
			this.endStatusCheck.Size = new System.Drawing.Size(109, 18);
			this.endStatusCheck.TabIndex = 8;
			this.endStatusCheck.Text = ActivityLogs.ActivityMessages.ActivityLogSearchParametersInputForm_EndingStatusWas;
			// 
			// titleContainsCheck
			// 
			this.titleContainsCheck.Location = new System.Drawing.Point(12, 144);
			this.titleContainsCheck.Margin = new System.Windows.Forms.Padding(12, 3, 3, 3);
			this.titleContainsCheck.Name = "titleContainsCheck";
			this.titleContainsCheck.Size = new System.Drawing.Size(94, 18);
			this.titleContainsCheck.TabIndex = 8;
			this.titleContainsCheck.Text = ActivityLogs.ActivityMessages.ActivityLogSearchParametersInputForm_TitleContained;
			// 
			// messageContainsCheck
			// 
			this.messageContainsCheck.Location = new System.Drawing.Point(12, 170);
			this.messageContainsCheck.Margin = new System.Windows.Forms.Padding(12, 3, 3, 3);
			this.messageContainsCheck.Name = "messageContainsCheck";
			this.messageContainsCheck.Size = new System.Drawing.Size(127, 18);
			this.messageContainsCheck.TabIndex = 8;
			this.messageContainsCheck.Text = ActivityLogs.ActivityMessages.ActivityLogSearchParametersInputForm_AMessageContained;
			// 
			// endStatusDropDown
			// 
			tableLayoutPanel.SetColumnSpan(this.endStatusDropDown, 2);
			this.endStatusDropDown.Dock = System.Windows.Forms.DockStyle.Fill;
			this.endStatusDropDown.DropDownAnimationEnabled = true;
			this.endStatusDropDown.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
			this.endStatusDropDown.Location = new System.Drawing.Point(173, 118);
			this.endStatusDropDown.Margin = new System.Windows.Forms.Padding(6, 3, 12, 3);
			this.endStatusDropDown.Name = "endStatusDropDown";
			this.endStatusDropDown.ShowImageInEditorArea = true;
			this.endStatusDropDown.Size = new System.Drawing.Size(282, 20);
			this.endStatusDropDown.TabIndex = 9;
			this.endStatusDropDown.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler(this.EndStatusDropDownSelectedIndexChanged);
			// 
			// titleContainsTextBox
			// 
			tableLayoutPanel.SetColumnSpan(this.titleContainsTextBox, 2);
			this.titleContainsTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
			this.titleContainsTextBox.Location = new System.Drawing.Point(173, 144);
			this.titleContainsTextBox.Margin = new System.Windows.Forms.Padding(6, 3, 12, 3);
			this.titleContainsTextBox.Name = "titleContainsTextBox";
			this.titleContainsTextBox.Size = new System.Drawing.Size(282, 20);
			this.titleContainsTextBox.TabIndex = 10;
			this.titleContainsTextBox.TabStop = false;
			this.titleContainsTextBox.TextChanged += new System.EventHandler(this.TitleContainsTextBoxTextChanged);
			// 
			// messageContainsTextBox
			// 
			tableLayoutPanel.SetColumnSpan(this.messageContainsTextBox, 2);
			this.messageContainsTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
			this.messageContainsTextBox.Location = new System.Drawing.Point(173, 170);
			this.messageContainsTextBox.Margin = new System.Windows.Forms.Padding(6, 3, 12, 3);
			this.messageContainsTextBox.Name = "messageContainsTextBox";
			this.messageContainsTextBox.Size = new System.Drawing.Size(282, 20);
			this.messageContainsTextBox.TabIndex = 11;
			this.messageContainsTextBox.TabStop = false;
			this.messageContainsTextBox.TextChanged += new System.EventHandler(this.MessageContainsTextBoxTextChanged);
			// 
			// endDatePicker
			// 
			this.endDatePicker.Dock = System.Windows.Forms.DockStyle.Fill;
			this.endDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.Short;
			this.endDatePicker.Location = new System.Drawing.Point(173, 92);
			this.endDatePicker.Margin = new System.Windows.Forms.Padding(6, 3, 6, 3);
			this.endDatePicker.MaxDate = new System.DateTime(9998, 12, 31, 0, 0, 0, 0);
			this.endDatePicker.MinDate = new System.DateTime(((long)(0)));
			this.endDatePicker.Name = "endDatePicker";
			this.endDatePicker.NullableValue = new System.DateTime(2012, 5, 22, 4, 55, 35, 892);
			this.endDatePicker.NullDate = new System.DateTime(((long)(0)));
			this.endDatePicker.Size = new System.Drawing.Size(241, 20);
			this.endDatePicker.TabIndex = 12;
			this.endDatePicker.TabStop = false;
			this.endDatePicker.ValueChanged += new System.EventHandler(this.EndDatePickerValueChanged);
			// 
			// startDatePicker
			// 
			this.startDatePicker.Dock = System.Windows.Forms.DockStyle.Fill;
			this.startDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.Short;
			this.startDatePicker.Location = new System.Drawing.Point(173, 66);
			this.startDatePicker.Margin = new System.Windows.Forms.Padding(6, 3, 6, 3);
			this.startDatePicker.MaxDate = new System.DateTime(9998, 12, 31, 0, 0, 0, 0);
			this.startDatePicker.MinDate = new System.DateTime(((long)(0)));
			this.startDatePicker.Name = "startDatePicker";
			this.startDatePicker.NullableValue = new System.DateTime(2012, 5, 22, 4, 55, 44, 375);
			this.startDatePicker.NullDate = new System.DateTime(((long)(0)));
			this.startDatePicker.Size = new System.Drawing.Size(241, 20);
			this.startDatePicker.TabIndex = 13;
			this.startDatePicker.TabStop = false;
			this.startDatePicker.ValueChanged += new System.EventHandler(this.StartDatePickerValueChanged);
			// 
			// dateRangeButton
			// 
			this.dateRangeButton.Anchor = System.Windows.Forms.AnchorStyles.None;
			this.dateRangeButton.Location = new System.Drawing.Point(423, 73);
			this.dateRangeButton.Margin = new System.Windows.Forms.Padding(3, 3, 12, 3);
			this.dateRangeButton.MaximumSize = new System.Drawing.Size(32, 32);
			this.dateRangeButton.MinimumSize = new System.Drawing.Size(32, 32);
			this.dateRangeButton.Name = "dateRangeButton";
			this.dateRangeButton.RootElement.MaxSize = new System.Drawing.Size(32, 32);
			this.dateRangeButton.RootElement.MinSize = new System.Drawing.Size(32, 32);
			tableLayoutPanel.SetRowSpan(this.dateRangeButton, 2);
			this.dateRangeButton.Size = new System.Drawing.Size(32, 32);
			this.dateRangeButton.TabIndex = 14;
			this.dateRangeButton.Text = ActivityLogs.ActivityMessages.ActivityLogSearchParametersInputForm_DateRangeEllipsis;
			this.dateRangeButton.Click += new System.EventHandler(this.DateRangeButtonClick);
			// 
			// radLabel1
			// 
			tableLayoutPanel.SetColumnSpan(this.radLabel1, 3);
			this.radLabel1.Font = new System.Drawing.Font("Segoe UI", 8.25F);
			this.radLabel1.Location = new System.Drawing.Point(3, 42);
			this.radLabel1.Name = "radLabel1";
			this.radLabel1.Size = new System.Drawing.Size(110, 18);
			this.radLabel1.TabIndex = 15;
			this.radLabel1.Text = ActivityLogs.ActivityMessages.ActivityLogSearchParametersInputForm_SearchForItemsThat;
			// 
			// dateRangeContextMenu
			// 
			this.dateRangeContextMenu.Items.AddRange(new Telerik.WinControls.RadItem[] {
            this.todayMenuItem,
            this.thisWeekMenuItem,
            this.thisMonthMenuItem,
            this.thisYearMenuItem,
            this.anyTimeMenuItem});
			// 
			// todayMenuItem
			// 
			this.todayMenuItem.AccessibleDescription = ActivityLogs.ActivityMessages.ActivityLogSearchParametersInputForm_Today;
			this.todayMenuItem.AccessibleName = ActivityLogs.ActivityMessages.ActivityLogSearchParametersInputForm_Today;
			this.todayMenuItem.Name = "todayMenuItem";
			this.todayMenuItem.Text = ActivityLogs.ActivityMessages.ActivityLogSearchParametersInputForm_Today;
			this.todayMenuItem.Visibility = Telerik.WinControls.ElementVisibility.Visible;
			// 
			// thisWeekMenuItem
			// 
			this.thisWeekMenuItem.AccessibleDescription = ActivityLogs.ActivityMessages.ActivityLogSearchParametersInputForm_ThisWeek;
			this.thisWeekMenuItem.AccessibleName = ActivityLogs.ActivityMessages.ActivityLogSearchParametersInputForm_ThisWeek;
			this.thisWeekMenuItem.Name = "thisWeekMenuItem";
			this.thisWeekMenuItem.Text = ActivityLogs.ActivityMessages.ActivityLogSearchParametersInputForm_ThisWeek;
			this.thisWeekMenuItem.Visibility = Telerik.WinControls.ElementVisibility.Visible;
			// 
			// thisMonthMenuItem
			// 
			this.thisMonthMenuItem.AccessibleDescription = ActivityLogs.ActivityMessages.ActivityLogSearchParametersInputForm_ThisMonth;
			this.thisMonthMenuItem.AccessibleName = ActivityLogs.ActivityMessages.ActivityLogSearchParametersInputForm_ThisMonth;
			this.thisMonthMenuItem.Name = "thisMonthMenuItem";
			this.thisMonthMenuItem.Text = ActivityLogs.ActivityMessages.ActivityLogSearchParametersInputForm_ThisMonth;
			this.thisMonthMenuItem.Visibility = Telerik.WinControls.ElementVisibility.Visible;
			// 
			// thisYearMenuItem
			// 
			this.thisYearMenuItem.AccessibleDescription = ActivityLogs.ActivityMessages.ActivityLogSearchParametersInputForm_ThisYear;
			this.thisYearMenuItem.AccessibleName = ActivityLogs.ActivityMessages.ActivityLogSearchParametersInputForm_ThisYear;
			this.thisYearMenuItem.Name = "thisYearMenuItem";
			this.thisYearMenuItem.Text = ActivityLogs.ActivityMessages.ActivityLogSearchParametersInputForm_ThisYear;
			this.thisYearMenuItem.Visibility = Telerik.WinControls.ElementVisibility.Visible;
			// 
			// anyTimeMenuItem
			// 
			this.anyTimeMenuItem.AccessibleDescription = ActivityLogs.ActivityMessages.ActivityLogSearchParametersInputForm_AnyTime;
			this.anyTimeMenuItem.AccessibleName = ActivityLogs.ActivityMessages.ActivityLogSearchParametersInputForm_AnyTime;
			this.anyTimeMenuItem.Name = "anyTimeMenuItem";
			this.anyTimeMenuItem.Text = ActivityLogs.ActivityMessages.ActivityLogSearchParametersInputForm_AnyTime;
			this.anyTimeMenuItem.Visibility = Telerik.WinControls.ElementVisibility.Visible;
			// 
			// ActivityLogSearchParametersInputForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(467, 249);
			this.Controls.Add(tableLayoutPanel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
			this.MinimumSize = new System.Drawing.Size(483, 283);
			this.Name = "ActivityLogSearchParametersInputForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = ActivityLogs.ActivityMessages.ActivityLogSearchParametersInputForm_SearchActivityLog;
			((System.ComponentModel.ISupportInitialize)(okButton)).EndInit();
			tableLayoutPanel.ResumeLayout(false);
			tableLayoutPanel.PerformLayout();
			bottomPanel.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(cancelButton)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.startDateCheck)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.endDateCheck)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.endStatusCheck)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.titleContainsCheck)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.messageContainsCheck)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.endStatusDropDown)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.titleContainsTextBox)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.messageContainsTextBox)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.endDatePicker)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.startDatePicker)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.dateRangeButton)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel1)).EndInit();
			this.ResumeLayout(false);
		}

		/// <summary>
		/// The components container owns the date-range context menu, which was created with it in
		/// InitializeComponent, so disposing the container also releases the menu.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if ( disposing && ( components != null ) ) {
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Each check box gates the input on its own table row, and SelectedParameters reads only
		/// the inputs whose box is checked.
		/// </summary>
		private Telerik.WinControls.UI.RadCheckBox startDateCheck;
		private Telerik.WinControls.UI.RadCheckBox endDateCheck;
		private Telerik.WinControls.UI.RadCheckBox endStatusCheck;
		private Telerik.WinControls.UI.RadCheckBox titleContainsCheck;
		private Telerik.WinControls.UI.RadCheckBox messageContainsCheck;
		private Telerik.WinControls.UI.RadDropDownList endStatusDropDown;
		private Telerik.WinControls.UI.RadTextBox titleContainsTextBox;
		private Telerik.WinControls.UI.RadTextBox messageContainsTextBox;
		private Telerik.WinControls.UI.RadDateTimePicker endDatePicker;
		private Telerik.WinControls.UI.RadDateTimePicker startDatePicker;
		private Telerik.WinControls.UI.RadButton dateRangeButton;

		private Telerik.WinControls.UI.RadContextMenu dateRangeContextMenu;
		private Telerik.WinControls.UI.RadMenuItem todayMenuItem;
		private Telerik.WinControls.UI.RadMenuItem thisWeekMenuItem;
		private Telerik.WinControls.UI.RadMenuItem thisMonthMenuItem;
		private Telerik.WinControls.UI.RadMenuItem thisYearMenuItem;
		private Telerik.WinControls.UI.RadMenuItem anyTimeMenuItem;
		private Telerik.WinControls.UI.RadLabel radLabel1;
	}
}
