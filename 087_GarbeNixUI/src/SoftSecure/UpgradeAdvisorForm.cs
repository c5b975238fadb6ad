namespace GarbeNix.UI.SoftSecure
{
  using System;
  using System.Collections.Generic;
  using System.ComponentModel;
  using System.Diagnostics;
  using System.Diagnostics.CodeAnalysis;
  using System.Globalization;
  using System.IO;
  using System.Linq;
  using System.Threading;
  using System.Windows.Forms;
  using GarbeNix.Common;
  using GarbeNix.Common.Helper;
  using GarbeNix.Common.SoftSecure;
  using GarbeNix.Common.SoftSecure.Client;
  using GarbeNix.Common.SoftSecure.Model;
  using GarbeNix.UI.Dialog;
  using GarbeNix.UI.DisplayElements;
  using GarbeNix.UI.Events;
  using GarbeNix.UI.Helper;
  using GarbeNix.UI.PagedContainers;
  using Strings = GarbeNix.UI.Properties.Strings;

  /// <summary>
  ///   A dialog that checks for available updates of the installed applications
  ///   and lists the changes they contain.
  ///   In addition, the installer of the selected update can be downloaded.
  /// </summary>
  public partial class UpgradeAdvisorForm : Form
  {
    /// <summary>
    ///   Object used to synchronize access to the cancellation state.
    /// </summary>
    private static readonly object _locker = new object();

    /// <summary>
    ///   List of the applications that might be updated.
    /// </summary>
    private readonly List<AppDetails> _installedApplications;

    /// <summary>
    ///   Dictionary that will be filled with <see cref="Action" /> referring to the correct cancellation process
    ///   for each state (<see cref="NotebookPage" />) of this form.
    /// </summary>
    private readonly Dictionary<NotebookPage, Action> _cancelButtonActions =
      new Dictionary<NotebookPage, Action>();

    /// <summary>
    ///   Dictionary that will be filled with <see cref="Action" /> referring to the correct confirmation process
    ///   for each state (<see cref="NotebookPage" />) of this form.
    /// </summary>
    private readonly Dictionary<NotebookPage, Action> _okButtonActions = new Dictionary<NotebookPage, Action>();

    /// <summary>
    ///   Flag indicating if the process has been cancelled.
    /// </summary>
    private bool _cancelled;

    /// <summary>
    ///   Thread to request updates in.
    /// </summary>
    private Thread _checkThread;

    /// <summary>
    ///   URL for the download of the installer.
    /// </summary>
    private string _downloadUrl = string.Empty;

    /// <summary>
    ///   Flag indicating if the form is being closed.
    /// </summary>
    private bool _formClosing;

    /// <summary>
    ///   Initializes a new instance of the <see cref="UpgradeAdvisorForm" /> class.
    /// </summary>
    /// <param name="appDetails">
    ///   List of current Versions.
    /// </param>
    public UpgradeAdvisorForm(IEnumerable<AppDetails> appDetails)
      : this(appDetails, null)
    {
    }

    /// <summary>
    ///   Initializes a new instance of the <see cref="UpgradeAdvisorForm" /> class.
    /// </summary>
    /// <param name="appDetails">
    ///   List of current Versions.
    /// </param>
    /// <param name="updateList">
    ///   List of updates that are available.
    /// </param>
    public UpgradeAdvisorForm(
      IEnumerable<AppDetails> appDetails, ICollection<AppUpdate> updateList)
    {
      _installedApplications = appDetails.ToList();
      InitializeComponent();

      // A null action marks a button as disabled for that page. The OK button is therefore off
      // while checking, and OkButtonClick is never reached on this page.
      this._okButtonActions[this._checkingPage] = null;
      this._okButtonActions[this._noNewVersionPage] = this.Close;
      this._okButtonActions[this._newVersionPage] = this.Close;

      this._cancelButtonActions[this._checkingPage] = this.Close;
      this._cancelButtonActions[this._noNewVersionPage] = this.Close;
      this._cancelButtonActions[this._newVersionPage] = this.Close;

      // This subscription must come before any ActivePage assignment below. Otherwise the OK and
      // Cancel enabled states would not follow the first page shown, whether that is the checking
      // page or the page chosen by RenderOutput.
      this._formStateNotebook.ActivePageChanged +=
        this.FormStateNotebookOnActivePageChanged;

      if (updateList == null)
        {
        this._formStateNotebook.ActivePage = this._checkingPage;
        // The check runs off the UI thread so the dialog stays responsive. Results come back only
        // through ControlHelper.InvokeSafe, so RenderOutput and CheckFailed always run on the UI
        // thread.
        var thread = new Thread(this.CheckThreadProc) { Name = "Checking Update Thread" };
        thread.Start();
        }
      else
        {
        this.RenderOutput(updateList);
        }
    }

    private void FormStateNotebookOnActivePageChanged(
      object sender, NotebookActivePageChangedEventArgs notebookActivePageChangedEventArgs)
    {
      // Every page shown must have an entry in both dictionaries, or this lookup throws
      // KeyNotFoundException.
      this.okButton.Enabled = this._okButtonActions[notebookActivePageChangedEventArgs.NewPage] != null;
      this.cancelButton.Enabled = this._cancelButtonActions[notebookActivePageChangedEventArgs.NewPage] != null;
    }

    /// <summary>
    ///   Handles the AfterSelect event of the _updateElementsTree control.
    /// </summary>
    /// <param name="sender">
    ///   The source of the event.
    /// </param>
    /// <param name="e">
    ///   The <see cref="System.Windows.Forms.TreeViewEventArgs" /> instance containing the event data.
    /// </param>
    private void UpdateElementsTreeAfterSelect(object sender, TreeViewEventArgs e)
      {
        // Only nodes with a parent, meaning items and sub-texts, show their text. Selecting a
        // category heading, or having no selection, clears the description.
        _fullDescriptionTextBox.Text = (_updateElementsTree.SelectedNode != null && _updateElementsTree.SelectedNode.Parent != null)
          ? _updateElementsTree.SelectedNode.Text
          : string.Empty;

        // This relayout lets the panel follow the resized description box.
        tableLayoutPanel2.PerformLayout();
      }

    /// <summary>
    ///   Handles the SelectedIndexChanged event of the appUpdatesList control.
    /// </summary>
    /// <param name="sender">
    ///   The source of the event.
    /// </param>
    /// <param name="e">
    ///   The <see cref="System.EventArgs" /> instance containing the event data.
    /// </param>
    private void AppUpdatesListSelectedIndexChanged(object sender, EventArgs e)
    {
      // The description is cleared first so text from the previous update's tree does not remain.
      this._fullDescriptionTextBox.Text = string.Empty;
      this.SeedTreeForSelection(this.appUpdatesList.SelectedItem, this._updateElementsTree.Nodes);
    }

    /// <summary>
    ///   Handles the OnShown event of the <see cref="UpgradeAdvisorForm" /> class.
    /// </summary>
    /// <param name="e">
    ///   The <see cref="System.EventArgs" /> instance containing the event data.
    /// </param>
    protected override void OnShown(EventArgs e)
    {
      base.OnShown(e);
      // This runs after base.OnShown, once the form is actually visible. It is balanced by Hidden
      // in the FormClosed handler.
      UpgradeAdvisorVisibilityTracker.Instance.CanShow();
      }

    /// <summary>
    ///   Handles the FormClosing event of the UpgradeAdvisorForm control.
    /// </summary>
    /// <param name="sender">
    ///   The source of the event.
    /// </param>
    /// <param name="e">
    ///   The <see cref="System.Windows.Forms.FormClosingEventArgs" /> instance containing the event data.
    /// </param>
    private void UpgradeAdvisorFormFormClosing(object sender, FormClosingEventArgs e)
    {
      // This is true only when CheckFailed closes the form itself. That close does not count as a
      // user cancellation.
      if (this._formClosing)
        {
        return;
        }

      // This pairs with the worker's lock. After the flag is set, the worker drops its result
      // instead of touching a closing form.
      lock (_locker)
        {
        this._cancelled = true;
        }
    }

    /// <summary>
    ///   Handles the Click event of the okButton control.
    /// </summary>
    /// <param name="sender">
    ///   The source of the event.
    /// </param>
    /// <param name="e">
    ///   The <see cref="System.EventArgs" /> instance containing the event data.
    /// </param>
    private void OkButtonClick(object sender, EventArgs e)
    {
      this._okButtonActions[this._formStateNotebook.ActivePage].Raise();
    }

    /// <summary>
    ///   Handles the Click event of the cancelButton control.
    /// </summary>
    /// <param name="sender">
    ///   The source of the event.
    /// </param>
    /// <param name="e">
    ///   The <see cref="System.EventArgs" /> instance containing the event data.
    /// </param>
    private void CancelButtonClick(object sender, EventArgs e)
    {
      this._cancelButtonActions[this._formStateNotebook.ActivePage].Raise();
    }

    /// <summary>
    ///   Frees all ressources.
    /// </summary>
    /// <param name="disposing">
    ///   Specifies whether the component's managed resources should be disposed.
    /// </param>
    protected override void Dispose(bool disposing)
    {
        if (disposing && (this.components != null))
        {
            this.components.Dispose();
        }

        base.Dispose(disposing);
      }

    /// <summary>
    ///   Checks for updates in a multi-threading context.
    /// </summary>
    [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", 
      Justification = "Exception is marshalled.")]
    private void CheckThreadProc()
    {
      using (var advisor = new UpdateAdvisor())
      {
        IList<AppUpdate> updateList = null;

        // A failure leaves updateList null. After the failure is reported, the second lock block
        // below therefore returns without rendering, so only one of CheckFailed and RenderOutput
        // runs.
        try { updateList = advisor.CheckForUpdates(this._installedApplications).ToList(); }
        catch (Exception exc)
        {
          // The cancelled check and the marshalled call share the lock with
          // UpgradeAdvisorFormFormClosing. Once closing has set the flag, no failure dialog or
          // rendering is posted to the form.
          lock (_locker)
          {
            if (this._cancelled)
            {
              return;
            }

            ControlHelper.InvokeSafe(this, () => this.CheckFailed(exc));
          }
        }

        lock (_locker)
        {
          // This is null when the check threw, whether or not CheckFailed was already posted.
          if (this._cancelled || updateList == null)
          {
            return;
          }

          ControlHelper.InvokeSafe(this, () => this.RenderOutput(updateList));
        }
      }
    }

    /// <summary>
    ///   Reacts to a <see cref="UpdateAdvisor" /> check that failed.
    /// </summary>
    /// <param name="exc">
    ///   The exception that interrupted the update check.
    /// </param>
    private void CheckFailed(Exception exc)
    {
      // Only UnableToConnect is treated as a temporary outage and shown as a warning. Every other
      // advisor result, and any other exception type, is shown as an error with the exception
      // message.
      var checkException = exc as UpdateAdvisorException;
      if (checkException != null)
      {
        var result = checkException.Result;
        if (result == AdvisorResult.UnableToConnect)
        {
          WarningDialog.Show(
            Strings.UpgradeAdvisorForm_Check_For_Update_Unavailable,
            Strings.UpgradeAdvisorForm_The_check_for_updates_service_is_currently_unavailable__Please_check_for_updates_again_later_,
            Application.ProductName,
            this);
        }
        else
        {
          ErrorDialog.Show(
            Strings.UpgradeAdvisorForm_Check_For_Updates_Failed,
            string.Format(
              CultureInfo.CurrentCulture,
              Strings.UpgradeAdvisorForm_CheckForUpdatesNotSuccessful,
              checkException.Message),
            Application.ProductName,
            this);
        }
      }
      else
      {
        ErrorDialog.Show(
          Strings.UpgradeAdvisorForm_Check_For_Updates_Failed,
          string.Format(
            CultureInfo.CurrentCulture, Strings.UpgradeAdvisorForm_CheckForUpdatesNotSuccessful, exc.Message),
          Application.ProductName,
          this);
      }

      // The flag must be set before Close so the FormClosing handler can tell this close apart
      // from a user close.
      this._formClosing = true;
      this.Close();
    }

    /// <summary>
    ///   Displays the output in the form.
    /// </summary>
    /// <param name="updateList">
    ///   The <see cref="ICollection{AppUpdate}" /> containing the resulting update list.
    /// </param>
    private void RenderOutput(ICollection<AppUpdate> updateList)
    {
      if (updateList.Count == 0)
      {
        this._formStateNotebook.ActivePage = this._noNewVersionPage;
        return;
      }

      // get still available updates
      if (!updateList.Any(x => x.UpdateItems.Count > 0))
      {
        this._formStateNotebook.ActivePage = this._noNewVersionPage;
        return;
      }

      // render available updates
      this.appUpdatesList.Items.Clear();
      // Only updates that have items are listed, so the list is never empty here and index 0 is
      // valid.
      this.appUpdatesList.Items.AddRange(updateList.Where(x => x.UpdateItems.Count > 0));
      this.appUpdatesList.SelectedIndex = 0;
      // The page switches only after the list is filled and selected, so the page never shows an
      // empty list.
      this._formStateNotebook.ActivePage = this._newVersionPage;
    }

    /// <summary>
    ///   Seeds the specified <see cref="TreeNodeCollection" /> with the nodes
    ///   extracted from the specified <see cref="AppUpdate" />.
    /// </summary>
    /// <param name="update">
    ///   The <see cref="AppUpdate" /> to extract information from.
    /// </param>
    /// <param name="target">
    ///   The <see cref="TreeNodeCollection" /> to populate.
    /// </param>
    private void SeedTreeForSelection(AppUpdate update, TreeNodeCollection target)
    {
      target.Clear();

      // With no selection, the tree is already cleared above. The licence warning and the download
      // button are reset so they cannot refer to a previous update.
      if (update == null)
      {
        this._updateNotAvailableLabel.Text = string.Empty;
        this.downloadButton.Enabled = false;
        return;
      }

      this._updateNotAvailableLabel.Text = update.IsAvailable ? 
        string.Empty :
        Strings.UpgradeAdvisorForm_The_selected_update_is_not_covered_by_your_current_license___please_contact_GarbeNix_in_order_to_extend_your_maintenance_;

      var updateCategories = new Dictionary<UpdateType, List<UpdateItem>>();
      // The URL is replaced on every selection, so the download button always targets the update
      // currently selected. The update must have a Version with a DownloadUrl, or this line
      // throws.
      this._downloadUrl = update.Version.DownloadUrl.OriginalString;

      foreach (var item in update.UpdateItems)
      {
        UpdateType updateType = item.UType;

        List<UpdateItem> categoryList;
        if (updateCategories.TryGetValue(updateType, out categoryList))
        {
          categoryList.Add(item);
        }
        else
        {
          categoryList = new List<UpdateItem> { item };
          updateCategories.Add(updateType, categoryList);
        }
      }

      TreeNode categoryBugFixed = null,
               categoryMisc = null,
               categoryMinorFeatures = null,
               categoryMajorFeatures = null;

      foreach (var pair in updateCategories)
      {
        // prepare category description - e.g. 'Bugfixes (23 items)'
        string typeCount = string.Format(CultureInfo.CurrentCulture, Strings.UpgradeAdvisorForm____0__item_s_, pair.Value.Count);
        TreeNode currentCatTreeNode;

        // The image indices follow _treeImageList: 0 is Bug, 1 is Information, 2 is Gear and 3 is
        // New. Every type other than bug fix, minor feature and major feature goes into the
        // miscellaneous category.
        switch (pair.Key)
        {
          case UpdateType.Fix:
            categoryBugFixed = currentCatTreeNode = new TreeNode(string.Format(CultureInfo.CurrentCulture, Strings.UpgradeAdvisorForm_Bugs_Fixed_0_, typeCount), 0, 0);
            break;

          default:
            categoryMisc = currentCatTreeNode = new TreeNode(string.Format(CultureInfo.CurrentCulture, Strings.UpgradeAdvisorForm_Miscellaneous_Changes_0_, typeCount), 1, 1);
            break;

          case UpdateType.MinorFeature:
            categoryMinorFeatures = currentCatTreeNode = new TreeNode(string.Format(CultureInfo.CurrentCulture, Strings.UpgradeAdvisorForm_Minor_Features_0_, typeCount), 2, 2);
            break;

          case UpdateType.MajorFeature:
            categoryMajorFeatures = currentCatTreeNode = new TreeNode(string.Format(CultureInfo.CurrentCulture, Strings.UpgradeAdvisorForm_Major_Features_0_, typeCount), 3, 3);
            break;
        }

        // add individual bugs and features together with their subtexts
        foreach (var item in pair.Value)
        {
          // Image 4 is the dot image, used for item and sub-text nodes.
          var itemNode = new TreeNode(item.Text, 4, 4);

          foreach (string subText in item.SubTexts)
          {
            itemNode.Nodes.Add(new TreeNode(subText, 4, 4));
          }

          currentCatTreeNode.Nodes.Add(itemNode);
        }
      }

      // add in top down explicit order (e.g. user may see child nodes, but this should be the preferred order)
      if (categoryMajorFeatures != null)
      {
        target.Add(categoryMajorFeatures);
      }

      if (categoryMinorFeatures != null)
      {
        target.Add(categoryMinorFeatures);
      }

      if (categoryMisc != null)
      {
        target.Add(categoryMisc);
      }

      if (categoryBugFixed != null)
      {
        target.Add(categoryBugFixed);
      }

      // The button stays disabled when the URL is empty, so DownloadButtonClick never starts an
      // empty target.
      this.downloadButton.Enabled = !string.IsNullOrEmpty(this._downloadUrl);
    }

    /// <summary>
    ///   Handles the Click event of the downloadButton control.
    /// </summary>
    /// <param name="sender">
    ///   The source of the event.
    /// </param>
    /// <param name="e">
    ///   The <see cref="System.EventArgs" /> instance containing the event data.
    /// </param>
    private void DownloadButtonClick(object sender, EventArgs e)
    {
      try
      {
        // Passing the URL to Process.Start opens it with the shell's default handler. The three
        // catch blocks below report a failed start in a dialog instead of letting the exception
        // escape the click handler.
        Process.Start(this._downloadUrl);
      }
      catch (Win32Exception x)
      {
        ErrorDialog.Show(
          Strings.UpgradeAdvisorForm_Could_Not_Start_Download,
          string.Format(CultureInfo.CurrentCulture, 
          Strings.UpgradeAdvisorForm_DownloadCouldNotBeStarted, x.Message),
          Application.ProductName, this);
      }
      catch (FileNotFoundException x)
      {
        ErrorDialog.Show(
          Strings.UpgradeAdvisorForm_Could_Not_Start_Download,
          string.Format(CultureInfo.CurrentCulture,
          Strings.UpgradeAdvisorForm_DownloadCouldNotBeStarted, x.Message),
          Application.ProductName, this);
      }
      catch (ObjectDisposedException x)
      {
        ErrorDialog.Show(
          Strings.UpgradeAdvisorForm_Could_Not_Start_Download,
          string.Format(CultureInfo.CurrentCulture,
          Strings.UpgradeAdvisorForm_DownloadCouldNotBeStarted, x.Message),
          Application.ProductName, this);
      }
    }

    /// <summary>
    ///   Handles the key up event.
    /// </summary>
    /// <param name="sender">
    ///   The source of the event.
    /// </param>
    /// <param name="e">
    ///   The <see cref="System.Windows.Forms.KeyEventArgs" /> instance containing the event data.
    /// </param>
    private void UpgradeAdvisorFormKeyUp(object sender, KeyEventArgs e)
    {
      if (e.KeyCode == Keys.Escape)
      {
        // This works for the whole form because KeyPreview is true, so the form receives key
        // events before its child controls do.
        this.Close();
      }
    }

    /// <summary>
    ///   Handles the FormClosed event of the UpgradeAdvisorForm control.
    /// </summary>
    /// <param name="sender">
    ///   The source of the event.
    /// </param>
    /// <param name="e">
    ///   The <see cref="System.Windows.Forms.FormClosedEventArgs" /> instance containing the event data.
    /// </param>
    private void UpgradeAdvisorFormFormClosed(object sender, FormClosedEventArgs e)
    {
      if (this._checkThread != null)
      {
        this._checkThread.Abort();
        this._checkThread = null;
      }

      // This call pairs with CanShow in OnShown, so the tracker sees each shown dialog as hidden
      // again when it closes.
      UpgradeAdvisorVisibilityTracker.Instance.Hidden();
    }

    /// <summary>
    ///   Reacts to text changes in the update description text box.
    /// </summary>
    /// <param name="sender">Control that sent the event.</param>
    /// <param name="eventArgs">Event information.</param>
    private void FullDescriptionTextBoxOnTextChanged(object sender, EventArgs eventArgs)
    {
      // The width of 363 matches the tree column. A height of 1 effectively hides the box while it
      // is empty, and 120 gives room for a description.
      this._fullDescriptionTextBox.Size = new System.Drawing.Size(
        363, // we want to maintain horizontal size - the textbox is size-changed automatically (content, max. number of lines)
        string.IsNullOrEmpty(this._fullDescriptionTextBox.Text) ? 1 : 120
      );
    }
  }
}
