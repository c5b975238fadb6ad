/*
 * Runs a wizard that licenses the product either online, with an activation key or serial number,
 * or manually, by pasting a license block. Each notebook page is one wizard step, and four
 * dictionaries keyed by page say what Back, Next and Cancel do there and what Next is captioned;
 * ReviewEnabledState enables a button only where its page maps to a non-null action. Online
 * activation builds an ActivationRequest and sends it from a worker thread, then marshals the
 * response or exception back to the UI thread. Success in either mode goes through CommitLicence,
 * and failures land on the failure page, whose Back target is held in _failBackPage.
 */
namespace GarbeNix.UI.SoftSecure {
    using GarbeNix.Common.SoftSecure.Client;
    using GarbeNix.UI.CommandLinks;
    using GarbeNix.UI.Helper;
    using GarbeNix.UI.PagedContainers;
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Text;
    using System.Text.RegularExpressions;
    using System.Threading;
    using System.Web.Services.Protocols;
    using System.Windows.Forms;
    using GarbeNix.Common.SoftSecure;
    using GarbeNix.UI.Dialog;
    using GarbeNix.UI.DisplayElements;
    using GarbeNix.UI.Events;

    /// <summary>
    /// Form to license some software. Intended to be called up when the Licensing Software option
    /// is clicked. Presents options for on-line and manual activation.
    /// </summary>
    public partial class LicenseSoftware : Form
    {
        #region private fields

        /// <summary>
        /// Matches a whole entry of five hyphen-separated groups of word characters sized 3, 5, 5,
        /// 4 and 4, such as "AB1-CDE23-FGH45-IJKL-MNOP" (25 characters, within the key box's
        /// 30-character limit); letters, digits and underscores all count as word characters.
        /// </summary>
        private const string SerialNumberRegex = @"^\w{3}-\w{5}-\w{5}-\w{4}-\w{4}$";
        /// <summary>
        /// A null entry disables the Back button on that page. Every page needs an entry in each of
        /// these dictionaries, because lookups use the indexer and a missing page would throw
        /// KeyNotFoundException.
        /// </summary>
        private readonly Dictionary<NotebookPage, Action> _backButtonActions = new Dictionary<NotebookPage, Action>();
        private readonly Dictionary<NotebookPage, Action> _cancelButtonActions = new Dictionary<NotebookPage, Action>();
        private readonly Dictionary<NotebookPage, Action> _nextButtonActions = new Dictionary<NotebookPage, Action>();
        private readonly Dictionary<NotebookPage, string> _nextButtonCaptions = new Dictionary<NotebookPage, string>();
        /// <summary>
        /// Set by AbortActivation so HandleActivationException can tell a user abort from a real
        /// failure and skip the error dialog; StartActivation clears it before each attempt.
        /// </summary>
        private bool _aborted;
        /// <summary>
        /// Holds the running activation thread; the thread sets it back to null itself when it
        /// finishes.
        /// </summary>
        private Thread _activationThread;
        /// <summary>
        /// The page that Back returns to from the failure page: the key page after online failures,
        /// the manual page after a manual commit fails.
        /// </summary>
        private NotebookPage _failBackPage;

        #endregion

        #region .ctor

        /// <summary>
        /// Initializes a new instance of the <see cref="LicenseSoftware"/> class.
        ///	</summary>
        public LicenseSoftware() {
            // Must run before the dictionaries are filled, because the keys are the page instances
            // it creates; before this call those fields are null, and a null dictionary key throws
            // ArgumentNullException.
            InitializeComponent();
            _backButtonActions[_selectModePage] = null;
            _backButtonActions[_actKeyPage] = delegate { _notebook.ActivePage = _selectModePage; };
            _backButtonActions[_manualPage] = delegate { _notebook.ActivePage = _selectModePage; };
            // Back during activation aborts instead of navigating; the abort surfaces in
            // ActivateThread as an exception, and HandleActivationException then returns to the
            // key page without a dialog.
            _backButtonActions[_activatingPage] = AbortActivation;
            _backButtonActions[_activationCompletePage] = null;
            _backButtonActions[_activationFailurePage] = delegate { _notebook.ActivePage = _failBackPage; };

            _nextButtonCaptions[_selectModePage] = Properties.Strings.LicenseSoftwareFrm_OK;
            _nextButtonCaptions[_actKeyPage] = Properties.Strings.LicenseSoftware_Activate;
            _nextButtonCaptions[_manualPage] = Properties.Strings.LicenseSoftwareFrm_OK;
            _nextButtonCaptions[_activatingPage] = Properties.Strings.LicenseSoftwareFrm_OK;
            _nextButtonCaptions[_activationCompletePage] = Properties.Strings.LicenseSoftwareFrm_OK;
            _nextButtonCaptions[_activationFailurePage] = Properties.Strings.LicenseSoftwareFrm_OK;

            // The mode page has no Next action, so Next is disabled there; the user moves on
            // through the two command links instead.
            _nextButtonActions[_selectModePage] = null;
            _nextButtonActions[_actKeyPage] = StartActivation;
            _nextButtonActions[_manualPage] = CommitManualLicense;
            _nextButtonActions[_activatingPage] = null;
            // On the completion page only Next (OK) closes the form, since Cancel maps to null and
            // is disabled.
            _nextButtonActions[_activationCompletePage] = Close;
            _nextButtonActions[_activationFailurePage] = null;

            _cancelButtonActions[_selectModePage] = Close;
            _cancelButtonActions[_actKeyPage] = Close;
            _cancelButtonActions[_manualPage] = Close;
            _cancelButtonActions[_activatingPage] = AbortActivation;
            _cancelButtonActions[_activationCompletePage] = null;
            _cancelButtonActions[_activationFailurePage] = Close;

            // Prefills the environment name from the persisted value and falls back to the machine
            // name when that value is null or empty; StartActivation writes the box's text back.
            var preferredName = PersistedEnvironmentName.Name;
            if (String.IsNullOrEmpty(preferredName))
            {
                preferredName = Environment.MachineName;
            }

            _environmentIdentifierTextBox.Text = preferredName;
        }

        #endregion

        #region private methods

        /// <summary>
        /// Sets the flag before aborting so that, by the time the exception reaches the UI thread,
        /// the handler already sees it. The thread field is null when no activation has started or
        /// the last one has finished.
        /// </summary>
        private void AbortActivation() {
            _aborted = true;
            if (_activationThread != null) {
                _activationThread.Abort();
            }
        }

        [SuppressMessage(
            "Microsoft.Design",
            "CA1031:DoNotCatchGeneralExceptionTypes",
            Justification = "Exception is marshalled.")]
        private void ActivateThread(GarbeNix.Common.SoftSecure.Model.ActivationRequest ar) {
            // Runs on the worker thread and touches the form only through
            // ControlHelper.InvokeSafe, so the response and error handlers run on the UI thread.
            try {
                using (var asp = new AppServicesProxy()) {
                    // The service address comes from the license manager's constants rather than
                    // from the proxy's default.
                    asp.Url = ClientLicenseManager.Instance.Constants.AppServicesUrl.OriginalString;
                    var activationResponse = asp.PerformActivation(ar);
                    ControlHelper.InvokeSafe(this, delegate { HandleActivationResponse(activationResponse); });
                }
            } catch (Exception exc) {
                // Any failure, including the abort raised by AbortActivation, is handed to
                // HandleActivationException on the UI thread.
                ControlHelper.InvokeSafe(this, delegate { HandleActivationException(exc); });
            } finally {
                // Cleared on the worker thread whether the call succeeds or fails, so a later
                // AbortActivation does not target a finished thread.
                _activationThread = null;
            }
        }

        private void ActKeyCmdLinkClick(object sender, EventArgs e) {
            _notebook.ActivePage = _actKeyPage;
        }

        /// <summary>
        /// Shared by the activation key box and the environment name box, so edits to either one
        /// refresh the validity icon and button states.
        /// </summary>
        private void ActKeyEditTextChanged(object sender, EventArgs e) {
            ReviewEnabledState();
        }

        private void BackButtonClick(object sender, EventArgs e) {
            FireButtonAction(_backButtonActions);
        }

        private void CancelButtonClick(object sender, EventArgs e) {
            FireButtonAction(_cancelButtonActions);
        }

        /// <summary>
        /// Commits the block, reloads the list with every installed license, shows the completion
        /// page and then warns if maintenance has expired. A LicenseException from the commit shows
        /// the failure page instead, and failureTargetPage becomes that page's Back target.
        /// </summary>
        private void CommitLicence(GarbeNix.Common.SoftSecure.Model.LicenseBlock licenceBlock, NotebookPage failureTargetPage) {
            try {
                ClientLicenseManager.Instance.CommitNewLicenseBlock(licenceBlock);
                _licensedApplicationsList.Items.Clear();
                foreach (var licenseDetails in ClientLicenseManager.Instance.GetAllLicenses()) {
                    _licensedApplicationsList.Items.Add(
                        string.Format(
                            CultureInfo.CurrentCulture,
                            Properties.Strings.LicenseSoftware_Name_Edition,
                            licenseDetails.AppLicense.Name,
                            licenseDetails.AppLicense.EditionName,
                            licenseDetails.MaintenanceExpiry));
                }

                _notebook.ActivePage = _activationCompletePage;

                // Both labels are reset on each commit because an earlier commit with expired
                // maintenance may have replaced their text.
                _licenseAcceptedLabel.Text = Properties.Strings.LicenseSoftwareFrm_License_Accepted;
                _activationSuccessLabel.Text = Properties.Strings.LicenseSoftwareFrm_Thank_you_for_your_purchase__The_following_applications_are_now_licensed_;

                // Restores the list to its designer position and height. The width keeps 11 pixels
                // on each side: for a 772-pixel client width it is 750.
                _licensedApplicationsList.Location = new System.Drawing.Point(11, 45);
                _licensedApplicationsList.Size = new System.Drawing.Size(ClientSize.Width - 22, 336);

                // Reading back the committed block only adjusts the message; a LicenseException
                // here is swallowed so that a successful commit still shows the completion page.
                try {
                    var constants = new GarbeNixSoftSecureConstants();
                    // Extract unpacks the block using the password and salt bytes supplied by the
                    // SoftSecure constants.
                    var license = GarbeNix.Common.SoftSecure.Model.LicenseBlock.Extract(licenceBlock, constants.GetLicenseBlockPasswordBytes(), constants.GetLicenseBlockSaltBytes());
                    if (license != null) {
                        var maintenanceExpiresOn = license.EnvironmentLicense.License.OwnedBundle.MaintenanceExpiry;
                        if (maintenanceExpiresOn < DateTime.UtcNow) {
                            _licenseAcceptedLabel.Text = Properties.Strings.LicenseSoftware_License_with_expired_maintenance_installed;
                            _activationSuccessLabel.Text = String.Format(
                                CultureInfo.CurrentCulture,
                                Properties.Strings.LicenseSoftware_The_maintenance_for_the_entered_license_expired,
                                maintenanceExpiresOn);

                            // Moves the list below the wrapped expiry message with a 12-pixel gap
                            // while keeping its bottom at 381, the designer bottom (45 + 336). For
                            // example, label top 27 plus height 30 gives top 69 and height 381 -
                            // 69 = 312.
                            var licencedApplicationsTop = _activationSuccessLabel.Top + _activationSuccessLabel.Height
                                                          + 12;
                            var licencedApplicationsHeight = 381 - licencedApplicationsTop;

                            _licensedApplicationsList.Location = new System.Drawing.Point(11, licencedApplicationsTop);
                            _licensedApplicationsList.Size = new System.Drawing.Size(
                                ClientSize.Width - 22,
                                licencedApplicationsHeight);
                        }
                    }
                } catch (LicenseException) {
                    // Don't care.
                }
            } catch (LicenseException exc) {
                // The caption is overwritten here, so the failure page keeps this text until
                // something sets it again.
                _failedCaptionLabel.Text = Properties.Strings.LicenseSoftwareFrm_Licensing_failure;
                _activationFailedErrorMessageLabel.Text = exc.Message;
                _notebook.ActivePage = _activationFailurePage;
                _failBackPage = failureTargetPage;
            }
        }

        [SuppressMessage(
            "Microsoft.Usage",
            "CA1806:DoNotIgnoreMethodResults",
            MessageId = "GarbeNix.SoftSecure.Common.HashedKey",
            Justification = "Used for format detection.")]
        private void CommitManualLicense() {
            // Input made only of whitespace counts as empty.
            if (string.IsNullOrEmpty(_licenceBlockEdit.Text.Trim())) {
                ErrorDialog.Show(Properties.Strings.LicenseSoftware_No_Manual_License_Entered, Properties.Strings.LicenseSoftware_PleaseEnterManualLicenseBlock, Application.ProductName, this);
                return;
            }

            // A pasted activation key or serial number is redirected to the online page with the
            // text copied across, rather than being parsed as a license block.
            if (HashedKey.IsValid(_licenceBlockEdit.Text) || Regex.IsMatch(_licenceBlockEdit.Text, SerialNumberRegex)) {
                InfoDialog.Show(
                    Properties.Strings.LicenseSoftware_Activation_Key_Entered,
                    Properties.Strings.LicenseSoftware_It_appears_that_you_have_entered_an_on_line_activation_key__You_will_now_be_taken_to_the_on_line_activation_form_,
                    Application.ProductName,
                    this);
                _actKeyEdit.Text = _licenceBlockEdit.Text;
                _notebook.ActivePage = _actKeyPage;
                return;
            }

            // The block is validated before CommitLicence, so a malformed paste gets a
            // typing-error dialog and the user stays on the manual page.
            var licenceBlock = new GarbeNix.Common.SoftSecure.Model.LicenseBlock(_licenceBlockEdit.Text);
            if (!ClientLicenseManager.Instance.LicenseBlockIsValid(licenceBlock)) {
                ErrorDialog.Show(Properties.Strings.LicenseSoftware_Invalid_license_block, Properties.Strings.LicenseSoftware_The_license_block_you_ve_entered_is_not_valid__Please_check_for_typing_errors_, Application.ProductName, this);
                return;
            }

            // Passing the manual page makes Back on the failure page return there with the pasted
            // text still in place.
            CommitLicence(licenceBlock, _manualPage);
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Reviewed.")]
        private void CopyLicensingDetails(object sender, EventArgs e) {
            // Builds a plain-text request containing the machine name and the displayed
            // environment key, and puts it on the clipboard. Any exception, such as the clipboard
            // being unavailable, is reported in an error dialog instead of escaping the click
            // handler.
            try {
                var content = new StringBuilder();
                content.AppendLine(Properties.Strings.LicenseSoftware_EmailContentHeader);
                content.AppendLine();
                content.AppendLine(Properties.Strings.LicenseSoftware_Activation_Key__);
                content.Append(Properties.Strings.LicenseSoftware_Environment_Identifier__).AppendLine(Environment.MachineName);
                content.Append(Properties.Strings.LicenseSoftware_Environment_Key__).AppendLine(_environmentKeyEdit.Text);
                content.AppendLine();
                content.AppendLine(Properties.Strings.LicenseSoftware_EmailContentFooter);

                Clipboard.SetText(content.ToString());
                InfoDialog.Show(
                    Properties.Strings.LicenseSoftware_Details_copied_to_clipboard,
                    Properties.Strings.LicenseSoftware_TextSuccessfullyCopied,
                    Application.ProductName,
                    this);
            } catch (Exception exc) {
                ErrorDialog.Show(
                    Properties.Strings.LicenseSoftware_Could_Not_Copy_Text,
                    String.Format(
                        CultureInfo.CurrentCulture,
                        Properties.Strings.LicenseSoftware_ErrorCopyingClipboard,
                        exc.Message),
                    Application.ProductName,
                    this);
            }
        }

        /// <summary>
        /// Looks up the action for the page that is active at click time, so one handler per button
        /// covers every wizard step; it is used for all three buttons.
        /// </summary>
        private void FireButtonAction(IDictionary<NotebookPage, Action> backButtonActions) {
            GarbeNix.Common.Helper.ActionExtensions.Raise(backButtonActions[_notebook.ActivePage]);
        }

        /// <summary>
        /// Whether or not a dialog is shown, the wizard returns to the key page, so an aborted
        /// activation leaves the entered key available for a retry.
        /// </summary>
        private void HandleActivationException(Exception exc) {
            if (!_aborted) {
                ErrorDialog.Show(
                    Properties.Strings.LicenseSoftware_Error_Activating_Software, 
                    string.Format(
                        CultureInfo.CurrentCulture,
                        Properties.Strings.LicenseSoftware_Error,
                        exc.Message), 
                    Application.ProductName, 
                    this);
            }

            _notebook.ActivePage = _actKeyPage;
        }

        private void HandleActivationResponse(GarbeNix.Common.SoftSecure.Model.ActivationResponse response) {
            // On success, the key page is passed as the failure target, so if the commit fails
            // Back returns the user to retry the key.
            if (response.Result == GarbeNix.Common.SoftSecure.Model.ActivationResult.Success) {
                CommitLicence(response.License, _actKeyPage);
                // Runs after CommitLicence even when that call caught a LicenseException and
                // showed the failure page.
                ClientLicenseManager.Instance.RefreshLicense();
            } else {
                // Each non-success result gets its own message. For KeyNotFound and unrecognised
                // results, an entry shaped like a serial number gets the upgrade message instead
                // of the generic one.
                switch (response.Result) {
                    case GarbeNix.Common.SoftSecure.Model.ActivationResult.KeyNotFound:
                        // For KeyNotFound and unknown results, an entry shaped like a serial number
                        // gets the upgrade message instead of the generic one.
                        _activationFailedErrorMessageLabel.Text = Regex.IsMatch(_actKeyEdit.Text.Trim(), SerialNumberRegex) ? Properties.Strings.LicenseSoftware_The_serial_number_you_have_entered_is_not_able_to_be_upgraded_at_this_time__Please_contact_GarbeNix_to_receive_an_upgraded_activation_key_ : Properties.Strings.LicenseSoftwareFrm_The_activation_key_you_ve_entered_is_not_valid_;
                        break;
                    case GarbeNix.Common.SoftSecure.Model.ActivationResult.BundleDoesNotIncludeActivatingApp:
                        _activationFailedErrorMessageLabel.Text = Properties.Strings.LicenseSoftwareFrm_The_specified_activation_key_is_not_for_this_application_;
                        break;
                    case GarbeNix.Common.SoftSecure.Model.ActivationResult.NoLicensesLeft:
                        _activationFailedErrorMessageLabel.Text = Properties.Strings.LicenseSoftwareFrm_There_are_no_licences_left_to_activate_this_application_;
                        break;
                    case GarbeNix.Common.SoftSecure.Model.ActivationResult.LicenseExpired:
                        _activationFailedErrorMessageLabel.Text = Properties.Strings.LicenseSoftwareFrm_The_licence_has_expired_;
                        break;
                    case GarbeNix.Common.SoftSecure.Model.ActivationResult.ServiceUnavailable:
                        _activationFailedErrorMessageLabel.Text = Properties.Strings.LicenseSoftwareFrm_The_activation_service_is_currently_unavailable__Please_try_again_later_;
                        break;

                    default:
                        _activationFailedErrorMessageLabel.Text = Regex.IsMatch(_actKeyEdit.Text.Trim(), SerialNumberRegex) ? Properties.Strings.LicenseSoftware_The_serial_number_you_have_entered_is_not_able_to_be_upgraded_at_this_time__Please_contact_GarbeNix_to_receive_an_upgraded_activation_key_ : Properties.Strings.LicenseSoftwareFrm_Could_not_activate;
                        break;
                }

                // The target is set before the page switch so that Back on the failure page
                // returns to the key entry.
                _failBackPage = _actKeyPage;
                _notebook.ActivePage = _activationFailurePage;
            }
        }

        /// <summary>
        /// KeyPreview lets the form see Escape before the focused control; SuppressKeyPress stops
        /// the key from reaching that control. This closes the form from any page.
        /// </summary>
        private void LicenceSoftwareFrmKeyDown(object sender, KeyEventArgs e) {
            if (e.KeyCode == Keys.Escape) {
                e.SuppressKeyPress = true;
                Close();
            }
        }

        /// <summary>
        /// The environment key is filled on Load rather than in the constructor;
        /// CopyLicensingDetails reads it from this box.
        /// </summary>
        private void LicenceSoftwareFrmLoad(object sender, EventArgs e) {
            _environmentKeyEdit.Text = EnvironmentInterrogator.Instance.Fingerprint.ToString();
        }

        private void ManualCmdLinkClick(object sender, EventArgs e) {
            _notebook.ActivePage = _manualPage;
        }

        private void NextButtonClick(object sender, EventArgs e) {
            FireButtonAction(_nextButtonActions);
        }

        /// <summary>
        /// Focuses and selects the input on the entry pages. AcceptButton makes Enter press Next on
        /// the key and completion pages and Back on the failure page, and leaves Enter unbound
        /// elsewhere. The button states are then refreshed for the new page.
        /// </summary>
        private void NotebookActivePageChanged(object sender, NotebookActivePageChangedEventArgs e) {
            if (e.NewPage == _actKeyPage) {
                _actKeyEdit.Focus();
                _actKeyEdit.SelectAll();
                AcceptButton = nextButton;
            } else if (e.NewPage == _manualPage) {
                _licenceBlockEdit.Focus();
                _licenceBlockEdit.SelectAll();
            } else if (e.NewPage == _activationFailurePage) {
                AcceptButton = backButton;
            } else if (e.NewPage == _activationCompletePage) {
                AcceptButton = nextButton;
            } else {
                AcceptButton = null;
            }

            ReviewEnabledState();
        }

        [SuppressMessage(
            "Microsoft.Usage",
            "CA1806:DoNotIgnoreMethodResults",
            MessageId = "GarbeNix.SoftSecure.Common.HashedKey",
            Justification = "Method result is irrelevant - it's the presence or not of an exception that gives the result here.")]
        private void ReviewEnabledState() {
            // The tick or cross shows only once the trimmed key is non-empty. It ticks when the
            // text is a valid hashed key or matches the serial pattern, so
            // "AB1-CDE23-FGH45-IJKL-MNOP" ticks and "abc" shows a cross.
            var actKey = _actKeyEdit.Text.Trim();
            _validityIcon.Visible = actKey.Length > 0;
            var isValid = HashedKey.IsValid(actKey) || Regex.IsMatch(actKey, SerialNumberRegex);
            _validityIcon.Image = isValid ? Properties.Resources.tick : Properties.Resources.cross;

            // Each button is enabled exactly when the active page maps it to a non-null action;
            // the Next caption also follows the page.
            backButton.Enabled = _backButtonActions[_notebook.ActivePage] != null;
            cancelButton.Enabled = _cancelButtonActions[_notebook.ActivePage] != null;
            nextButton.Enabled = _nextButtonActions[_notebook.ActivePage] != null;
            nextButton.Text = _nextButtonCaptions[_notebook.ActivePage];
        }

        private void StartActivation() {
            if (string.IsNullOrEmpty(_actKeyEdit.Text.Trim())) {
                ErrorDialog.Show(Properties.Strings.LicenseSoftware_No_Activation_Key_Entered, Properties.Strings.LicenseSoftware_Please_enter_an_activation_key_in_order_to_activate_software_, Application.ProductName, this);
                return;
            }

            HashedKey actKey;
            string serialNumber = null;
            var entryKey = _actKeyEdit.Text.Trim();
            // The environment name is persisted before the key is parsed, so it is saved even when
            // the key is then rejected.
            PersistedEnvironmentName.Name = _environmentIdentifierTextBox.Text;

            try {
                // The HashedKey constructor signals a malformed key with FormatException; the
                // catch then accepts the text as a serial number if it matches the pattern, and
                // otherwise reports it and returns.
                actKey = new HashedKey(entryKey);
            } catch (FormatException) {
                actKey = null;
                if (Regex.IsMatch(entryKey, SerialNumberRegex)) {
                    serialNumber = entryKey;
                } else {
                    ErrorDialog.Show(
                        Properties.Strings.LicenseSoftware_Invalid_key, 
                        Properties.Strings.LicenseSoftwareFrm_The_activation_key_you_ve_entered_is_not_valid__Please_check_for_typing_errors_, 
                        Application.ProductName, 
                        this);

                    return;
                }
            }

            // Cleared before the new request so that a previous abort does not hide this attempt's
            // errors.
            _aborted = false;
            GarbeNix.Common.SoftSecure.Model.ActivationRequest ar;
            // Exactly one of actKey or serialNumber is set by this point, and the matching
            // constructor is chosen with the same fingerprint and name.
            if (actKey != null) {
                ar = new GarbeNix.Common.SoftSecure.Model.ActivationRequest(actKey, EnvironmentInterrogator.Instance.Fingerprint, _environmentIdentifierTextBox.Text);
            } else {
                ar = new GarbeNix.Common.SoftSecure.Model.ActivationRequest(serialNumber, EnvironmentInterrogator.Instance.Fingerprint, _environmentIdentifierTextBox.Text);
            }

            // The request is captured by the delegate and sent on the new thread. Switching to the
            // activating page then shows the spinner and binds Back and Cancel to AbortActivation.
            _activationThread = new Thread(delegate() { ActivateThread(ar); });
            _activationThread.Start();
            _notebook.ActivePage = _activatingPage;
        }

        #endregion
    }
}
