/*
 * Shows an exception and its chain of inner exceptions as an indented list, and lets the user copy
 * the stack traces or submit an error report. The constructor picks one of two layouts. An
 * expected error gets a warning icon and a single OK button. Any other error gets an error icon,
 * Cancel, and a report button wired to ReportErrorAndFindSolution. The report path opens
 * SubmitErrorForm and hands it GetXml as a preview callback. It then persists the user's email
 * address through the store loaded in the constructor, runs SubmitErrorProcess, and either
 * confirms the submission or opens the returned address. Escape closes the dialog and Ctrl+C
 * copies the details.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using ActivityLogs;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Branding;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.ErrorReporting;
using GarbeNix.UI.ErrorReportingService;
using GarbeNix.UI.Helper;
using GarbeNix.UI.Lists;
using Telerik.WinControls.UI;


namespace GarbeNix.UI.ErrorReporting
{
  /// <summary>
  /// A dialog for assisting to report an exception message.
  /// </summary>
  internal class ExceptionDialogForm : Form
  {
    /// <summary>
    /// Loaded once in the constructor. Its address is overwritten and saved only after the user
    /// confirms SubmitErrorForm with OK.
    /// </summary>
    private readonly ErrorReportEmailAddressStore errorReportEmailAddressStore;
    /// <summary>
    /// Passed to every GetErrorMessage call, both for the preview XML and for the submitted report.
    /// </summary>
    private readonly Assembly callingAssembly;
    private readonly Exception exception;

    /// <summary>
    /// Holds the last email address entered by the user.
    /// </summary>
    string enteredEmailAddress;

    /// <summary>
    /// Holds text entered by the user.
    /// </summary>
    string enteredText;

    /// <summary>
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.IContainer components;

    /// <summary>
    /// Holds one ExceptionItem per exception, outermost first, with its depth in the chain as the
    /// indent.
    /// </summary>
    private IndentedListBox exceptionList;
    private TableLayoutPanel tableLayoutPanel2;
    private Label promptLabel;
    private MirrorHeader mirrorHeader;
    private RadButton leftButton;
    private RadButton rightButton;

    /// <summary>
    /// Initializes a new instance of the <see cref="ExceptionDialogForm"/> class.
    /// </summary>
    /// <param name="attemptedOperation">The attempted operation.</param>
    /// <param name="exception">The exception.</param>
    /// <param name="isExpected">if set to <c>true</c> [is expected].</param>
    /// <param name="callingAssembly">The calling assembly.</param>
    public ExceptionDialogForm(string attemptedOperation, Exception exception, bool isExpected, Assembly callingAssembly)
    {
      if (exception == null)
      {
        throw new ArgumentNullException("exception");
      }

      if (callingAssembly == null)
      {
        throw new ArgumentNullException("callingAssembly");
      }

      // Must run before the lines below, because they set properties on controls that
      // InitializeComponent creates; until then those fields are null.
      this.InitializeComponent();

      this.exception = exception;
      this.callingAssembly = callingAssembly;

      this.errorReportEmailAddressStore = new ErrorReportEmailAddressStore();
      this.errorReportEmailAddressStore.Load();
      // Seeds the pre-fill for SubmitErrorForm with the stored address, so the user need not type
      // it again.
      this.enteredEmailAddress = this.errorReportEmailAddressStore.EmailAddress;

      // The expected-error layout hides leftButton and never subscribes to its Click, so no report
      // can be sent from this layout.
      if (isExpected)
      {
        this.mirrorHeader.Image = ImageResources.Warning32;
        this.rightButton.Text = ActivityMessages.Global_OK;
        this.leftButton.Visible = false;
        // The operation is lowercased in the current culture before it goes into the sentence,
        // e.g. "Saving File" becomes "saving file". A null operation falls back to the message
        // that has no placeholder.
        this.promptLabel.Text = attemptedOperation != null
                                  ? string.Format(
                                    System.Globalization.CultureInfo.CurrentCulture,
                                    ActivityMessages.ExceptionDialogForm_An_error_occurred_while__0__,
                                    attemptedOperation.ToLower(System.Globalization.CultureInfo.CurrentCulture))
                                  : ActivityMessages.ExceptionDialogForm_An_error_occurred_;
      }
      else
      {
        this.mirrorHeader.Image = ImageResources.Error32;
        this.rightButton.Text = ActivityMessages.Global_Cancel;
        this.leftButton.Text = ActivityMessages.ExceptionDialogForm_ReportErrorFindSolution;
        this.leftButton.Visible = true;
        // This is the only place leftButton gets a Click handler; the designer code wires only
        // rightButton.
        this.leftButton.Click += this.ReportErrorAndFindSolution;

        this.promptLabel.Text = attemptedOperation != null
                                  ? string.Format(
                                    System.Globalization.CultureInfo.CurrentCulture,
                                    ActivityMessages.ExceptionDialogForm_ErrorOccurred,
                                    attemptedOperation.ToLower(System.Globalization.CultureInfo.CurrentCulture))
                                  : ActivityMessages.ExceptionDialogForm_ErrorOccurredNoOperation;
      }

      // Walks InnerException until null. For example, an InvalidOperationException wrapping an
      // IOException yields two rows, with indent 0 and indent 1.
      Exception currentException = exception;
      int indentLevel = 0;
      while (currentException != null)
      {
        this.exceptionList.Items.Add(new ExceptionItem(currentException.GetType().Name, currentException.Message, indentLevel));
        currentException = currentException.InnerException;
        indentLevel++;
      }
    }

    /// <summary>
    /// Copies the error details.
    /// </summary>
    private void CopyErrorDetails()
    {
      try
      {
        // Clipboard access throws ExternalException when the clipboard cannot be opened. That case
        // is caught below and shown as an error dialog instead of escaping the key handler.
        Clipboard.SetText(this.exception.GetUnwoundStackTraces(true, true));
        InfoDialog.Show(ActivityMessages.ExceptionDialogForm_Error_details_copied_to_clipboard, ActivityMessages.ExceptionDialogForm_The_details_of_the_error_have_been_copied_to_the_clipboard, Application.ProductName, this);
      }
      catch (System.Runtime.InteropServices.ExternalException exx)
      {
        ErrorDialog.Show(ActivityMessages.ExceptionDialogForm_CopyErrorDetails, string.Format(System.Globalization.CultureInfo.CurrentCulture, ActivityMessages.ExceptionDialogForm_ErrorCopying, exx.Message), Application.ProductName, this);
      }
    }

    /// <summary>
    /// Gets the xml.
    /// </summary>
    /// <param name="emailAddress">The email address.</param>
    /// <param name="completeMessage">The complete message.</param>
    /// <returns></returns>
    private string GetXml(string emailAddress, string completeMessage)
    {
      var errorMessage = this.exception.GetErrorMessage(completeMessage, emailAddress, this.callingAssembly);
      // Removes the exact attribute text, including its leading space, so the preview XML carries
      // no default namespace declaration. Any other spacing or namespace is left as is.
      return errorMessage.GetXml().Replace(" xmlns=\"http://tempuri.org/\"", string.Empty);
    }

    /// <summary>
    /// Handles the key down.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.Windows.Forms.KeyEventArgs"/> instance containing the event data.</param>
    private void GenericKeyDown(object sender, KeyEventArgs e)
    {
      if (e.KeyCode == Keys.Escape)
      {
        // SuppressKeyPress keeps Escape from reaching the focused control. The form sees the key
        // first because the designer sets KeyPreview.
        e.SuppressKeyPress = true;
        this.Close();
      }
    }

    /// <summary>
    /// Handles the key up.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.Windows.Forms.KeyEventArgs"/> instance containing the event data.</param>
    private void GenericKeyUp(object sender, KeyEventArgs e)
    {
      // Handled on KeyUp, so holding Ctrl+C copies once on release rather than repeating with key
      // auto-repeat.
      if (e.Control && e.KeyCode == Keys.C)
      {
        this.CopyErrorDetails();
      }
    }

    /// <summary>
    /// Reports the error and find solution.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    private void ReportErrorAndFindSolution(object sender, EventArgs e)
    {
      // GetXml is passed as a delegate so the submit form can build the report preview from the
      // address and text as they are currently entered. The using disposes the child form after it
      // closes.
      using (var errorReportForm = new SubmitErrorForm(this.enteredEmailAddress, this.enteredText, this.GetXml))
      {
        if (errorReportForm.ShowDialog(this) == DialogResult.OK)
        {
          // Kept only on OK. If the submission then fails, reopening the form pre-fills the same
          // text and address.
          this.enteredText = errorReportForm.EnteredText;
          // The chained assignment keeps the field and the store in step.
          this.errorReportEmailAddressStore.EmailAddress = this.enteredEmailAddress = errorReportForm.EnteredEmailAddress;

          ErrorMessage errorMessage =
            this.exception.GetErrorMessage(this.enteredText, this.enteredEmailAddress, this.callingAssembly);

          // Saved before submitting, so the address persists even when the submission fails or is
          // aborted.
          this.errorReportEmailAddressStore.Save();

          // Runs the submission with this form as owner. The result reports Succeeded, Aborted, an
          // ErrorMessage and the string returned by the service.
          var response = ServiceProcess.WaitableProcessHandler<ErrorMessage, string>.HandleWaitableProcess(
            new SubmitErrorProcess(),
            errorMessage,
            this);
          if (response.Succeeded)
          {
            if ((response.ResponseObject.IndexOf("NoReturn", StringComparison.OrdinalIgnoreCase) >= 0) ||
                !response.ResponseObject.StartsWith("http://", StringComparison.OrdinalIgnoreCase))
            {
              InfoDialog.Show(ActivityMessages.ExceptionDialogForm_ErrorReportSubmitted, ActivityMessages.ExceptionDialogForm_SubmittedSuccessfully, Application.ProductName, this);
            }
            else
            {
              InfoDialog.Show(ActivityMessages.ExceptionDialogForm_ErrorReportSubmitted, ActivityMessages.ExceptionDialogForm_SubmittedSuccessfullyAndResolutionFound, Application.ProductName, this);
              // The returned string is handed to Process.Start as-is once the confirmation dialog
              // is dismissed.
              System.Diagnostics.Process.Start(response.ResponseObject);
            }

            // The dialog closes only on success. On failure it stays open so the user can try
            // again.
            this.Close();
          }
          else if (!response.Aborted)
          {
            ErrorDialog.Show(
              ActivityMessages.ExceptionDialogForm_CouldNotSubmit,
              string.Format(System.Globalization.CultureInfo.CurrentCulture, ActivityMessages.ExceptionDialogForm_ErrorMessage, response.ErrorMessage),
              Application.ProductName,
              this);
          }
        }
      }
    }

    /// <summary>
    /// Handles the right button click.
    /// </summary>
    /// <param name="sender">The source of the event.</param>
    /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    private void RightButtonClick(object sender, EventArgs e)
    {
      // Closes in both layouts, where this button reads OK or Cancel.
      this.Close();
    }

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    protected override void Dispose(bool disposing)
    {
      if (disposing && this.components != null)
      {
        this.components.Dispose();
      }

      base.Dispose(disposing);
    }

    /// <summary>
    /// Required method for Designer support.
    /// </summary>
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Designer generated code")]
    private void InitializeComponent()
    {
      this.tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
      this.leftButton = new Telerik.WinControls.UI.RadButton();
      this.rightButton = new Telerik.WinControls.UI.RadButton();
      this.promptLabel = new System.Windows.Forms.Label();
      this.exceptionList = new GarbeNix.UI.Lists.IndentedListBox();
      this.mirrorHeader = new GarbeNix.UI.Branding.MirrorHeader();
      System.Windows.Forms.Panel panel1 = new System.Windows.Forms.Panel();
      System.Windows.Forms.TableLayoutPanel tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
      Telerik.WinControls.UI.RadPanel radPanel1 = new Telerik.WinControls.UI.RadPanel();
      panel1.SuspendLayout();
      this.tableLayoutPanel2.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.leftButton)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.rightButton)).BeginInit();
      tableLayoutPanel1.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(radPanel1)).BeginInit();
      radPanel1.SuspendLayout();
      this.SuspendLayout();
      // 
      // panel1
      // 
      panel1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
      panel1.Controls.Add(this.tableLayoutPanel2);
      panel1.Dock = System.Windows.Forms.DockStyle.Bottom;
      panel1.Location = new System.Drawing.Point(0, 314);
      panel1.Margin = new System.Windows.Forms.Padding(0);
      panel1.Name = "panel1";
      panel1.Size = new System.Drawing.Size(456, 48);
      panel1.TabIndex = 6;
      // 
      // tableLayoutPanel2
      // 
      this.tableLayoutPanel2.ColumnCount = 2;
      this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
      this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
      this.tableLayoutPanel2.Controls.Add(this.leftButton, 0, 0);
      this.tableLayoutPanel2.Controls.Add(this.rightButton, 1, 0);
      this.tableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill;
      this.tableLayoutPanel2.Location = new System.Drawing.Point(0, 0);
      this.tableLayoutPanel2.Margin = new System.Windows.Forms.Padding(0);
      this.tableLayoutPanel2.Name = "tableLayoutPanel2";
      this.tableLayoutPanel2.RowCount = 1;
      this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
      this.tableLayoutPanel2.Size = new System.Drawing.Size(456, 48);
      this.tableLayoutPanel2.TabIndex = 3;
      // 
      // leftButton
      // 
      this.leftButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
      this.leftButton.AutoSize = true;
      this.leftButton.Location = new System.Drawing.Point(203, 12);
      this.leftButton.Margin = new System.Windows.Forms.Padding(12, 12, 0, 12);
      this.leftButton.MinimumSize = new System.Drawing.Size(67, 24);
      this.leftButton.Name = "leftButton";
      this.leftButton.Padding = new System.Windows.Forms.Padding(16, 0, 16, 0);
      this.leftButton.RootElement.MinSize = new System.Drawing.Size(67, 24);
      this.leftButton.RootElement.Padding = new System.Windows.Forms.Padding(16, 0, 16, 0);
      this.leftButton.Size = new System.Drawing.Size(176, 24);
      this.leftButton.TabIndex = 2;
      this.leftButton.Text = ActivityMessages.ExceptionDialogForm_ReportErrorFindSolution;
      // 
      // rightButton
      // 
      this.rightButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
      this.rightButton.AutoSize = true;
      this.rightButton.Location = new System.Drawing.Point(391, 12);
      this.rightButton.Margin = new System.Windows.Forms.Padding(12);
      this.rightButton.MinimumSize = new System.Drawing.Size(50, 24);
      this.rightButton.Name = "rightButton";
      this.rightButton.Padding = new System.Windows.Forms.Padding(16, 0, 16, 0);
      this.rightButton.RootElement.MinSize = new System.Drawing.Size(50, 24);
      this.rightButton.RootElement.Padding = new System.Windows.Forms.Padding(16, 0, 16, 0);
      this.rightButton.Size = new System.Drawing.Size(53, 24);
      this.rightButton.TabIndex = 2;
      this.rightButton.Text = ActivityMessages.Global_OK;
      this.rightButton.Click += new System.EventHandler(this.RightButtonClick);
      // 
      // tableLayoutPanel1
      // 
      tableLayoutPanel1.ColumnCount = 1;
      tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
      tableLayoutPanel1.Controls.Add(this.promptLabel, 0, 0);
      tableLayoutPanel1.Controls.Add(radPanel1, 0, 1);
      tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
      tableLayoutPanel1.Location = new System.Drawing.Point(0, 63);
      tableLayoutPanel1.Name = "tableLayoutPanel1";
      tableLayoutPanel1.RowCount = 2;
      tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
      tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
      tableLayoutPanel1.Size = new System.Drawing.Size(456, 251);
      tableLayoutPanel1.TabIndex = 9;
      // 
      // promptLabel
      // 
      this.promptLabel.AutoSize = true;
      this.promptLabel.Dock = System.Windows.Forms.DockStyle.Fill;
      this.promptLabel.Font = new System.Drawing.Font("Segoe UI", 9.75F);
      this.promptLabel.Location = new System.Drawing.Point(3, 0);
      this.promptLabel.Margin = new System.Windows.Forms.Padding(3, 0, 3, 3);
      this.promptLabel.Name = "promptLabel";
      this.promptLabel.Size = new System.Drawing.Size(450, 17);
      this.promptLabel.TabIndex = 0;
      // 
      // radPanel1
      // 
      radPanel1.Controls.Add(this.exceptionList);
      radPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
      radPanel1.Location = new System.Drawing.Point(0, 20);
      radPanel1.Margin = new System.Windows.Forms.Padding(0);
      radPanel1.Name = "radPanel1";
      radPanel1.Padding = new System.Windows.Forms.Padding(1);
      radPanel1.RootElement.Padding = new System.Windows.Forms.Padding(1);
      radPanel1.Size = new System.Drawing.Size(456, 231);
      radPanel1.TabIndex = 1;
      // 
      // exceptionList
      // 
      this.exceptionList.AllowMultiSelect = false;
      this.exceptionList.AutoFocusOnMouseEnter = false;
      this.exceptionList.AutoScroll = true;
      this.exceptionList.AutoScrollMinSize = new System.Drawing.Size(404, 0);
      this.exceptionList.BackColor = System.Drawing.Color.White;
      this.exceptionList.BorderColor = System.Drawing.Color.Black;
      this.exceptionList.CurrentHoverItem = -1;
      this.exceptionList.Dock = System.Windows.Forms.DockStyle.Fill;
      this.exceptionList.Font = new System.Drawing.Font("Segoe UI", 9F);
      this.exceptionList.Location = new System.Drawing.Point(1, 1);
      this.exceptionList.Name = "exceptionList";
      this.exceptionList.SelectedIndex = -1;
      this.exceptionList.SelectedItem = null;
      this.exceptionList.Size = new System.Drawing.Size(454, 229);
      this.exceptionList.TabIndex = 0;
      this.exceptionList.TooltipAnchorType = GarbeNix.UI.ToolTip.ToolTipWindowAnchorType.BottomTopCentered;
      // 
      // mirrorHeader
      // 
      this.mirrorHeader.BackColor = System.Drawing.Color.White;
      this.mirrorHeader.Dock = System.Windows.Forms.DockStyle.Top;
      this.mirrorHeader.Font = new System.Drawing.Font("Segoe UI", 26.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.mirrorHeader.Image = null;
      this.mirrorHeader.Location = new System.Drawing.Point(0, 0);
      this.mirrorHeader.Margin = new System.Windows.Forms.Padding(0);
      this.mirrorHeader.Name = "mirrorHeader";
      this.mirrorHeader.Size = new System.Drawing.Size(456, 63);
      this.mirrorHeader.TabIndex = 5;
      this.mirrorHeader.Text = ActivityMessages.Global_Error;
      // 
      // ExceptionDialogForm
      // 
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
      this.BackColor = System.Drawing.Color.White;
      this.ClientSize = new System.Drawing.Size(456, 362);
      this.Controls.Add(tableLayoutPanel1);
      this.Controls.Add(this.mirrorHeader);
      this.Controls.Add(panel1);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
      this.KeyPreview = true;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.MinimumSize = new System.Drawing.Size(472, 396);
      this.Name = "ExceptionDialogForm";
      this.ShowInTaskbar = false;
      this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
      this.Text = ActivityMessages.Global_Error;
      this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.GenericKeyDown);
      this.KeyUp += new System.Windows.Forms.KeyEventHandler(this.GenericKeyUp);
      panel1.ResumeLayout(false);
      this.tableLayoutPanel2.ResumeLayout(false);
      this.tableLayoutPanel2.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.leftButton)).EndInit();
      ((System.ComponentModel.ISupportInitialize)(this.rightButton)).EndInit();
      tableLayoutPanel1.ResumeLayout(false);
      tableLayoutPanel1.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(radPanel1)).EndInit();
      radPanel1.ResumeLayout(false);
      this.ResumeLayout(false);
    }

    /// <summary>
    /// Row data for the indented list. The setters are private, so an item is fixed once the
    /// constructor has filled it.
    /// </summary>
    private class ExceptionItem : IIndentedItem
    {
      private string titleField;
      private string messageField;

      public ExceptionItem(string title, string message, int indentLevel)
      {
        this.IndentLevel = indentLevel;
        this.Message = message;
        this.Title = title;
      }

      public int IndentLevel { get; private set; }

      public string Message
      {
        get
        {
          return this.messageField;
        }

        private set
        {
          this.messageField = value;
        }
      }

      public string Title
      {
        get
        {
          return this.titleField;
        }

        private set
        {
          this.titleField = value;
        }
      }
    }
  }
}
