/*
 * Runs a multi-page software activation wizard with three routes: an activation key, a pasted
 * manual license block, or account credentials exchanged for a token. The Activate button
 * dispatches through a per-page action table, and each action validates its input before doing any
 * work. Key and account activations run on a background task, and their results are marshalled
 * back through the dispatcher to HandleActivationResponse. That handler either commits the
 * license, offers a list of keys to choose from, or shows the failure page. The Page setter owns
 * the back stack, the button caption and a reset of ActivateAvailable, which the input property
 * setters then recompute.
 */
namespace GarbeNix.UI.SoftSecure {
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Linq;
    using System.Text;
    using System.Text.RegularExpressions;
    using System.Threading.Tasks;
    using System.Windows;
    using GalaSoft.MvvmLight;
    using GalaSoft.MvvmLight.Command;
    using NotebookDesigners;
    using GarbeNix.Common;
    using GarbeNix.Common.Helper;
    using GarbeNix.Common.SoftSecure;
    using GarbeNix.Common.SoftSecure.Client;
    using GarbeNix.Common.SoftSecure.Model;
    using GarbeNix.UI.Dialog;
    using GarbeNix.UI.Helper;
    using GarbeNix.UI.Properties;

    using System.Windows.Input;

    public class SoftwareActivationViewModel : ViewModelBase {
        /// <summary>
        /// Legacy serial shape is five hyphen-separated groups of 3, 5, 5, 4 and 4 word characters,
        /// for example "ABC-12345-ABCDE-1234-ABCD"; \w also admits underscores.
        /// </summary>
        private const string LegacyKeyPattern = @"^\w{3}-\w{5}-\w{5}-\w{4}-\w{4}$";
        /// <summary>
        /// Maps a page to what the Activate button does on it; ChooseMethod has no entry, so
        /// Activate does nothing there.
        /// </summary>
        private readonly Dictionary<SoftwareActivationPage, Action> _nextButtonActions = new Dictionary<SoftwareActivationPage, Action>();
        /// <summary>
        /// Any page assigned to Page needs an entry here, because the Page setter indexes this
        /// dictionary directly and a missing key throws KeyNotFoundException.
        /// </summary>
        private readonly Dictionary<SoftwareActivationPage, string> _nextButtonCaptions = new Dictionary<SoftwareActivationPage, string>();
        private readonly IActivationHandler _activationHandler;
        private readonly IClientLicenseManager _clientLicenseManager;
        private readonly IDialogProvider _dialogProvider;
        private readonly IDispatcher _dispatcher;
        /// <summary>
        /// Only sent with account-based requests; unlike the other constructor arguments it is not
        /// null-checked.
        /// </summary>
        private readonly string _requestedApplicationCode;
        private readonly ITokenProvider _tokenProvider;
        /// <summary>
        /// Gates ActivateCommand; several setters overwrite it, so the most recent input change
        /// decides whether the button is enabled.
        /// </summary>
        private bool _activateAvailable;
        private string _activationButtonCaption;
        /// <summary>
        /// Starts empty rather than null because HandleActivationResponse calls
        /// ActivationKey.Trim() even after an account activation where no key was typed.
        /// </summary>
        private string _activationKey = string.Empty;
        private bool _activationKeyInvalid;
        private bool _activationKeyValid;
        /// <summary>
        /// True only while Back runs, so the Page setter does not push the page being left back
        /// onto the stack.
        /// </summary>
        private bool _backingUp;
        private bool _cancelEnabled = true;
        private string _environmentIdentifier;
        private bool _isBusy;
        private string _licenseAcceptedSubText;
        private string _licenseAcceptedText;
        private string _licensingErrorDescription;
        /// <summary>
        /// Starts empty so CommitManualLicense can call Trim before the user has typed anything.
        /// </summary>
        private string _manualActivationBlock = string.Empty;
        /// <summary>
        /// Holds the enum default until the first navigation, and that default value is what the
        /// first push onto BackPages records.
        /// </summary>
        private SoftwareActivationPage _page;
        private string _password;
        private bool _saveAccountDetails = true;
        private ActivationResponseKey _selectedKeyChoice;
        private string _userName;

        public ObservableCollection<ActivationResponseKey> KeyChoices { get; } = new ObservableCollection<ActivationResponseKey>();

        public ObservableCollection<string> LicensedApplications { get; } = new ObservableCollection<string>();

        /// <summary>
        /// Read once at construction; later changes to the store are not reflected.
        /// </summary>
        public bool UserBasedActivationEnabled { get; } = PwAccountStore.UserBasedActivationEnabled;

        public SoftwareActivationViewModel(string requestedApplicationCode, IDispatcher dispatcher, IDialogProvider dialogProvider,
            IClientLicenseManager clientLicenseManager, IActivationHandler activationHandler,ITokenProvider tokenProvider) {
            // The null checks come before any field is assigned, so a half-built instance never
            // exists.
            if(dispatcher == null) {
                throw new ArgumentNullException("dispatcher");
            }
            if(dialogProvider == null) {
                throw new ArgumentNullException("dialogProvider");
            }
            if(clientLicenseManager == null) {
                throw new ArgumentNullException("clientLicenseManager");
            }
            if(activationHandler == null) {
                throw new ArgumentNullException("activationHandler");
            }
            if (tokenProvider == null) {
                throw new ArgumentNullException("tokenProvider");
            }
            _requestedApplicationCode = requestedApplicationCode;
            _dispatcher = dispatcher;
            _dialogProvider = dialogProvider;
            _clientLicenseManager = clientLicenseManager;
            _activationHandler = activationHandler;
            _tokenProvider = tokenProvider;
            // BackPages must exist before BackCommand's can-execute lambda is first evaluated.
            BackPages = new Stack<SoftwareActivationPage>();
            BackCommand = new RelayCommand(Back, () => BackPages.Count > 0);
            ActivateCommand = new RelayCommand(Activate, () => ActivateAvailable);
            // The fingerprint is captured once as text for display and copying; requests fetch the
            // fingerprint object again.
            EnvironmentKey = EnvironmentInterrogator.Instance.Fingerprint.ToString();
            // These commands only assign Page, so the Page setter pushes the current page and Back
            // can return to the method choice.
            ActivateManuallyCommand = new RelayCommand(() => Page = SoftwareActivationPage.EnterManualActivationDetails);
            UseAccountCommand = new RelayCommand(() => Page = SoftwareActivationPage.EnterUserNameDetails);
            UseActivationKeyCommand = new RelayCommand(() => Page = SoftwareActivationPage.EnterActivationKey);
            CopyCommand = new RelayCommand(CopyLicensingDetails);
            string savedName = PersistedEnvironmentName.Name;
            // A previously saved environment name wins; otherwise the machine name is offered.
            // Both Start methods write the current value back.
            _environmentIdentifier = string.IsNullOrEmpty(savedName) ? Environment.MachineName : savedName;
            _activationButtonCaption = Strings.LicenseSoftwareFrm_OK;
            // Pre-fills credentials from the account store so the user page can be enabled
            // immediately.
            _userName = PwAccountStore.UserName;
            _password = PwAccountStore.Password;

            // ChooseMethod and the two end pages show the OK caption, and the input pages show
            // Activate.
            _nextButtonCaptions[SoftwareActivationPage.ChooseMethod] = Strings.LicenseSoftwareFrm_OK;
            _nextButtonCaptions[SoftwareActivationPage.EnterActivationKey] = Strings.LicenseSoftware_Activate;
            _nextButtonCaptions[SoftwareActivationPage.EnterManualActivationDetails] = Strings.LicenseSoftware_Activate;
            _nextButtonCaptions[SoftwareActivationPage.EnterUserNameDetails] = Strings.LicenseSoftware_Activate;
            _nextButtonCaptions[SoftwareActivationPage.ActivationChoice] = Strings.LicenseSoftware_Activate;
            _nextButtonCaptions[SoftwareActivationPage.ActivationComplete] = Strings.LicenseSoftwareFrm_OK;
            _nextButtonCaptions[SoftwareActivationPage.ActivationFailed] = Strings.LicenseSoftwareFrm_OK;

            // Choosing a method is done through the Use and ActivateManually commands, so
            // ChooseMethod needs no action here.
            _nextButtonActions[SoftwareActivationPage.EnterActivationKey] = StartActivation;
            _nextButtonActions[SoftwareActivationPage.EnterManualActivationDetails] = CommitManualLicense;
            _nextButtonActions[SoftwareActivationPage.EnterUserNameDetails] = StartUserActivation;
            _nextButtonActions[SoftwareActivationPage.ActivationChoice] = ActivateChosenLicense;
            // On the end pages the button closes the view instead of navigating.
            _nextButtonActions[SoftwareActivationPage.ActivationComplete] = () => CloseRequested.Raise(this);
            _nextButtonActions[SoftwareActivationPage.ActivationFailed] = () => CloseRequested.Raise(this);
        }

        /// <summary>
        /// Fired when the view should be closed.
        /// </summary>
        public event EventHandler<EventArgs> CloseRequested;

        /// <summary>
        /// The setter also raises CanExecuteChanged so the bound button re-queries ActivateCommand.
        /// </summary>
        public bool ActivateAvailable {
            get {
                return _activateAvailable;
            }
            set {
                if(_activateAvailable == value) {
                    return;
                }
                _activateAvailable = value;
                RaisePropertyChanged("ActivateAvailable");
                ActivateCommand.RaiseCanExecuteChanged();
            }
        }

        public RelayCommand ActivateCommand { get; }

        public RelayCommand ActivateManuallyCommand { get; }

        public string ActivationButtonCaption {
            get {
                return _activationButtonCaption;
            }
            set {
                if(_activationButtonCaption == value) {
                    return;
                }
                _activationButtonCaption = value;
                RaisePropertyChanged("ActivationButtonCaption");
            }
        }

        /// <summary>
        /// Each change revalidates. Empty or whitespace input sets neither flag, so no error is
        /// shown; "abc" sets Invalid; a hashed or legacy-shaped key sets Valid and enables
        /// Activate.
        /// </summary>
        public string ActivationKey {
            get {
                return _activationKey;
            }
            set {
                if(_activationKey == value) {
                    return;
                }
                _activationKey = value;

                RaisePropertyChanged("ActivationKey");
                bool empty = string.IsNullOrWhiteSpace(value);
                // The regex is tried only when HashedKey.IsValid rejects the value, and never on
                // empty input.
                bool valid = !empty && (HashedKey.IsValid(value) || Regex.IsMatch(value, LegacyKeyPattern));
                ActivationKeyValid = valid;
                ActivationKeyInvalid = !empty && !valid;
                ActivateAvailable = ActivationKeyValid;
            }
        }

        public bool ActivationKeyInvalid {
            get {
                return _activationKeyInvalid;
            }
            set {
                if(_activationKeyInvalid == value) {
                    return;
                }
                _activationKeyInvalid = value;
                RaisePropertyChanged("ActivationKeyInvalid");
            }
        }

        public bool ActivationKeyValid {
            get {
                return _activationKeyValid;
            }
            set {
                if(_activationKeyValid == value) {
                    return;
                }
                _activationKeyValid = value;
                RaisePropertyChanged("ActivationKeyValid");
            }
        }

        public RelayCommand BackCommand { get; }

        public bool CancelEnabled {
            get {
                return _cancelEnabled;
            }
            set {
                if(_cancelEnabled == value) {
                    return;
                }
                _cancelEnabled = value;
                RaisePropertyChanged("CancelEnabled");
            }
        }

        public string EnvironmentIdentifier {
            get {
                return _environmentIdentifier;
            }
            set {
                if(_environmentIdentifier == value) {
                    return;
                }
                _environmentIdentifier = value;
                RaisePropertyChanged("EnvironmentIdentifier");
            }
        }

        public string EnvironmentKey { get; }

        public bool IsBusy {
            get {
                return _isBusy;
            }
            set {
                if(_isBusy == value) {
                    return;
                }
                _isBusy = value;
                RaisePropertyChanged("IsBusy");
            }
        }

        public string LicenseAcceptedSubText {
            get {
                return _licenseAcceptedSubText;
            }
            set {
                if(_licenseAcceptedSubText == value) {
                    return;
                }
                _licenseAcceptedSubText = value;
                RaisePropertyChanged("LicenseAcceptedSubText");
            }
        }

        public string LicenseAcceptedText {
            get {
                return _licenseAcceptedText;
            }
            set {
                if(_licenseAcceptedText == value) {
                    return;
                }
                _licenseAcceptedText = value;
                RaisePropertyChanged("LicenseAcceptedText");
            }
        }

        public string LicensingErrorDescription {
            get {
                return _licensingErrorDescription;
            }
            set {
                if(_licensingErrorDescription == value) {
                    return;
                }
                _licensingErrorDescription = value;
                RaisePropertyChanged("LicensingErrorDescription");
            }
        }

        public string ManualActivationBlock {
            get {
                return _manualActivationBlock;
            }
            set {
                if(_manualActivationBlock == value) {
                    return;
                }
                _manualActivationBlock = value;
                // Any non-whitespace text enables Activate; the content itself is only checked in
                // CommitManualLicense.
                ActivateAvailable = !string.IsNullOrWhiteSpace(_manualActivationBlock);
                RaisePropertyChanged("ManualActivationBlock");
            }
        }

        /// <summary>
        /// The order matters: reset availability, update the back stack, assign, then set the
        /// caption and page-specific availability.
        /// </summary>
        public SoftwareActivationPage Page {
            get {
                return _page;
            }
            set {
                if(_page == value) {
                    return;
                }
                // default is cannot save
                ActivateAvailable = false;
                // If on last page, do not allow navigating back
                if(value == SoftwareActivationPage.ActivationComplete) {
                    // Clearing the stack disables Back on the completion page, and Activate stays
                    // enabled because OK closes the view. Cancel is turned off once the license is
                    // committed.
                    BackPages.Clear();
                    ActivateAvailable = true;
                    CancelEnabled = false;
                }
                else if(!_backingUp) {
                    // The outgoing page is pushed before _page changes. ActivationFailed is pushed
                    // like any other page, so Back from a failure returns to the input page.
                    BackPages.Push(Page);
                }
                _page = value;
                BackCommand.RaiseCanExecuteChanged();
                // Page now returns the new value, so the caption matches the page being shown.
                ActivationButtonCaption = _nextButtonCaptions[Page];
                RaisePropertyChanged("Page");
                // With stored credentials the user page is usable at once, without the user
                // editing either field.
                if(Page == SoftwareActivationPage.EnterUserNameDetails) {
                    ActivateAvailable = (!string.IsNullOrEmpty(UserName) && !string.IsNullOrEmpty(Password));
                }
            }
        }

        public string Password {
            get {
                return _password;
            }
            set {
                if(_password == value) {
                    return;
                }
                _password = value;
                // Recomputed on every change whatever page is showing; both fields must be
                // non-empty.
                ActivateAvailable = (!string.IsNullOrEmpty(UserName) && !string.IsNullOrEmpty(Password));
                RaisePropertyChanged("Password");
            }
        }

        public bool SaveAccountDetails {
            get {
                return _saveAccountDetails;
            }
            set {
                if(_saveAccountDetails == value) {
                    return;
                }
                _saveAccountDetails = value;
                RaisePropertyChanged("SaveAccountDetails");
            }
        }

        public ActivationResponseKey SelectedKeyChoice {
            get {
                return _selectedKeyChoice;
            }
            set {
                // Reference comparison means an equal but distinct key object still counts as a
                // new selection.
                if(ReferenceEquals(_selectedKeyChoice, value)) {
                    return;
                }
                _selectedKeyChoice = value;
                RaisePropertyChanged("SelectedKeyChoice");
                // Clearing the selection disables Activate on the choice page.
                ActivateAvailable = (_selectedKeyChoice != null);
            }
        }

        public RelayCommand UseAccountCommand { get; }

        public RelayCommand UseActivationKeyCommand { get; }

        public RelayCommand CopyCommand { get; }

        public string UserName {
            get {
                return _userName;
            }
            set {
                if(_userName == value) {
                    return;
                }
                _userName = value;
                ActivateAvailable = (!string.IsNullOrEmpty(UserName) && !string.IsNullOrEmpty(Password));
                RaisePropertyChanged("UserName");
            }
        }

        /// <summary>
        /// Pages visited before the current one, most recent on top; Back pops from it.
        /// </summary>
        private Stack<SoftwareActivationPage> BackPages { get; }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Exception is marshalled.")]
        private void Activate(ActivationRequest request) {
            try {
                ActivationResponse activationResponse = _activationHandler.Activate(_clientLicenseManager, request);
                _dispatcher.BeginInvoke(() => HandleActivationResponse(activationResponse));
            }
            catch(Exception exc) {
                // The exception text is wrapped in a localized message and shown on the UI thread.
                _dispatcher.BeginInvoke(() => _dialogProvider.ShowError(Strings.LicenseSoftware_Error_Activating_Software,
                    string.Format(CultureInfo.CurrentCulture, Strings.LicenseSoftware_Error, exc.Message)));
            }
            finally {
                _dispatcher.BeginInvoke(() => IsBusy = false);
            }
        }

        /// <summary>
        /// Bound to ActivateCommand; it dispatches on the current page, so one button drives every
        /// step.
        /// </summary>
        private void Activate() {
            Action action;
            if(_nextButtonActions.TryGetValue(Page, out action)) {
                action.Raise();
            }
        }

        /// <summary>
        /// Reached from the choice page after the service has offered several keys.
        /// </summary>
        private void ActivateChosenLicense() {
            if(SelectedKeyChoice == null) {
                _dialogProvider.ShowError(Strings.SoftwareActivationViewModel_ActivateChosenLicense_No_key_selected,
                    Strings.SoftwareActivationViewModel_ActivateChosenLicense_Please_choose_an_available_license_in_order_to_activate_software_);
            }
            else {
                // Setting ActivationKey reruns validation, and StartActivation then parses the
                // chosen key like a typed one.
                ActivationKey = SelectedKeyChoice.Key;
                StartActivation();
            }
        }

        /// <summary>
        /// Pop would throw on an empty stack; BackCommand's can-execute stops that case. Setting
        /// Page with _backingUp true keeps the popped page from being pushed again.
        /// </summary>
        private void Back() {
            _backingUp = true;
            Page = BackPages.Pop();
            BackCommand.RaiseCanExecuteChanged();
            _backingUp = false;
        }

        /// <summary>
        /// Commits the block, then rebuilds the license list sorted by application name. It moves
        /// to the completion page before setting the texts, then may replace them with an
        /// expired-maintenance notice.
        /// </summary>
        private void CommitLicence(LicenseBlock licenseBlock) {
            try {
                _clientLicenseManager.CommitNewLicenseBlock(licenseBlock);
                LicensedApplications.Clear();
                // The list shows every license held, not just the one just committed.
                foreach(LicenseDetails license in _clientLicenseManager.GetAllLicenses().OrderBy(x => x.AppLicense.Name)) {
                    LicensedApplications.Add(string.Format(CultureInfo.CurrentCulture, Strings.LicenseSoftware_Name_Edition,
                        license.AppLicense.Name, license.AppLicense.EditionName, license.MaintenanceExpiry));
                }
                Page = SoftwareActivationPage.ActivationComplete;
                LicenseAcceptedText = Strings.LicenseSoftwareFrm_License_Accepted;
                LicenseAcceptedSubText = Strings.LicenseSoftwareFrm_Thank_you_for_your_purchase__The_following_applications_are_now_licensed_;
                // Failing to extract the signed license is ignored, because the commit already
                // succeeded and only the maintenance warning depends on it.
                try {
                    SignedLicense license = LicenseBlock.Extract(licenseBlock, _clientLicenseManager.Constants.GetLicenseBlockPasswordBytes(),
                        _clientLicenseManager.Constants.GetLicenseBlockSaltBytes());
                    if(license != null) {
                        DateTime expiry = license.EnvironmentLicense.License.OwnedBundle.MaintenanceExpiry;
                        // Expiry is compared with UTC now; a past date keeps the license but
                        // changes the message.
                        if(expiry < DateTime.UtcNow) {
                            LicenseAcceptedText = Strings.LicenseSoftware_License_with_expired_maintenance_installed;
                            LicenseAcceptedSubText = string.Format(CultureInfo.CurrentCulture, Strings.LicenseSoftware_The_maintenance_for_the_entered_license_expired,
                                expiry);
                        }
                    }
                }
                catch(LicenseException) {
                }
            }
            catch(LicenseException exp) {
                // A commit failure shows the exception message on the failure page instead of a
                // dialog.
                LicensingErrorDescription = exp.Message;
                Page = SoftwareActivationPage.ActivationFailed;
            }
        }

        /// <summary>
        /// Handles the manual page. Empty input is rejected, text shaped like an online key is
        /// redirected to the key page, and anything else must pass the license manager's block
        /// check before it is committed.
        /// </summary>
        private void CommitManualLicense() {
            string blockText = ManualActivationBlock.Trim();
            if(string.IsNullOrEmpty(blockText)) {
                _dialogProvider.ShowError(Strings.LicenseSoftware_No_Manual_License_Entered,
                    Strings.LicenseSoftware_PleaseEnterManualLicenseBlock);
                return;
            }
            // Uses the same key test as the ActivationKey setter, on the trimmed text.
            if(HashedKey.IsValid(blockText) || Regex.IsMatch(blockText, LegacyKeyPattern)) {
                _dialogProvider.ShowInfo(Strings.LicenseSoftware_Activation_Key_Entered,
                    Strings.LicenseSoftware_It_appears_that_you_have_entered_an_on_line_activation_key__You_will_now_be_taken_to_the_on_line_activation_form_);
                // Assigning the key first lets its setter validate it before the page switch.
                ActivationKey = ManualActivationBlock;
                Page = SoftwareActivationPage.EnterActivationKey;
                return;
            }
            // Block parsing happens only after the key tests, so a pasted key is never treated as
            // a block.
            LicenseBlock licenseBlock = new LicenseBlock(blockText);
            if(!_clientLicenseManager.LicenseBlockIsValid(licenseBlock)) {
                _dialogProvider.ShowError(Strings.LicenseSoftware_Invalid_license_block,
                    Strings.LicenseSoftware_The_license_block_you_ve_entered_is_not_valid__Please_check_for_typing_errors_);
                return;
            }
            CommitLicence(licenseBlock);
        }

        /// <summary>
        /// Runs on the UI thread via the dispatcher. Success commits and then refreshes the
        /// manager's license. ChoiceAvailable lists the keys sorted by bundle name. Any other
        /// result maps to a message and the failure page.
        /// </summary>
        private void HandleActivationResponse(ActivationResponse response) {
            if(response.Result == ActivationResult.Success) {
                CommitLicence(response.License);
                _clientLicenseManager.RefreshLicense();
            }
            else if(response.Result == ActivationResult.ChoiceAvailable) {
                // Cleared first so repeated attempts do not add duplicate choices.
                KeyChoices.Clear();
                response.AvailableKeys.OrderBy(x => x.BundleName).Each(KeyChoices.Add);
                Page = SoftwareActivationPage.ActivationChoice;
            }
            else {
                switch(response.Result) {
                case ActivationResult.KeyNotFound:
                    // Legacy-shaped keys get an upgrade notice instead of the generic invalid-key
                    // text; after account activation ActivationKey may be empty and so matches
                    // neither.
                    LicensingErrorDescription = Regex.IsMatch(ActivationKey.Trim(), LegacyKeyPattern)
                        ? Strings.LicenseSoftware_The_serial_number_you_have_entered_is_not_able_to_be_upgraded_at_this_time__Please_contact_GarbeNix_to_receive_an_upgraded_activation_key_
                        : Strings.LicenseSoftwareFrm_The_activation_key_you_ve_entered_is_not_valid_;
                    break;
                case ActivationResult.BundleDoesNotIncludeActivatingApp:
                    LicensingErrorDescription = Strings.LicenseSoftwareFrm_The_specified_activation_key_is_not_for_this_application_;
                    break;
                case ActivationResult.NoLicensesLeft:
                    LicensingErrorDescription = Strings.LicenseSoftwareFrm_There_are_no_licences_left_to_activate_this_application_;
                    break;
                case ActivationResult.LicenseExpired:
                    LicensingErrorDescription = Strings.LicenseSoftwareFrm_The_licence_has_expired_;
                    break;
                case ActivationResult.ServiceUnavailable:
                    LicensingErrorDescription = Strings.LicenseSoftwareFrm_The_activation_service_is_currently_unavailable__Please_try_again_later_;
                    break;
                default:
                    // Unlisted results use the same legacy test, falling back to a generic failure
                    // message.
                    LicensingErrorDescription = Regex.IsMatch(ActivationKey.Trim(), LegacyKeyPattern)
                        ? Strings.LicenseSoftware_The_serial_number_you_have_entered_is_not_able_to_be_upgraded_at_this_time__Please_contact_GarbeNix_to_receive_an_upgraded_activation_key_
                        : Strings.LicenseSoftwareFrm_Could_not_activate;
                    break;
                }
                Page = SoftwareActivationPage.ActivationFailed;
            }
        }

        /// <summary>
        /// Shared by the key page and the choice page. Blank keys are rejected with a dialog. The
        /// key is parsed as a hashed key first, with legacy-shaped text as a fallback. The request
        /// is sent on a background task while IsBusy is set.
        /// </summary>
        private void StartActivation() {
            if(string.IsNullOrWhiteSpace(ActivationKey)) {
                _dialogProvider.ShowError(Strings.LicenseSoftware_No_Activation_Key_Entered,
                    Strings.LicenseSoftware_Please_enter_an_activation_key_in_order_to_activate_software_);
                return;
            }
            HashedKey newKey;
            string legacyKey = null;
            string inputKey = ActivationKey.Trim();
            // The environment name is saved before parsing, so it persists even when the key is
            // then rejected.
            PersistedEnvironmentName.Name = EnvironmentIdentifier;
            try {
                // The HashedKey constructor signals a non-hashed key with FormatException, which
                // the catch turns into the legacy path.
                newKey = new HashedKey(inputKey);
            }
            catch(FormatException) {
                newKey = null;
                if(Regex.IsMatch(inputKey, LegacyKeyPattern)) {
                    legacyKey = inputKey;
                }
                else {
                    _dialogProvider.ShowError(Strings.LicenseSoftware_Invalid_key,
                        Strings.LicenseSoftwareFrm_The_activation_key_you_ve_entered_is_not_valid__Please_check_for_typing_errors_);
                    return;
                }
            }
            // Exactly one of newKey or legacyKey is set at this point, and that picks the request
            // overload.
            var request = newKey != null
                ? new ActivationRequest(newKey, EnvironmentInterrogator.Instance.Fingerprint, EnvironmentIdentifier)
                : new ActivationRequest(legacyKey, EnvironmentInterrogator.Instance.Fingerprint, EnvironmentIdentifier);
            IsBusy = true;
            // Not awaited; Activate(request) catches its own exceptions and resets IsBusy through
            // the dispatcher.
            Task.Factory.StartNew(() => Activate(request));
        }

        /// <summary>
        /// Both fields must be non-blank. Credentials are stored before the request and only when
        /// SaveAccountDetails is true, so they are kept even if login later fails.
        /// </summary>
        private void StartUserActivation() {
            if(string.IsNullOrWhiteSpace(UserName)) {
                _dialogProvider.ShowError(Strings.SoftwareActivationViewModel_StartUserActivation_No_user_name_entered,
                    Strings.SoftwareActivationViewModel_StartUserActivation_Please_enter_a_user_name_in_order_to_activate_software_);
                return;
            }
            if(string.IsNullOrWhiteSpace(Password)) {
                _dialogProvider.ShowError(Strings.SoftwareActivationViewModel_StartUserActivation_No_password_entered,
                    Strings.SoftwareActivationViewModel_StartUserActivation_Please_enter_a_password_in_order_to_activate_software_);
                return;
            }

            if(SaveAccountDetails) {
                PwAccountStore.UserName = UserName;
                PwAccountStore.Password = Password;
            }
           
            PersistedEnvironmentName.Name = EnvironmentIdentifier;
            IsBusy = true;
            Task.Factory.StartNew(UserActivation);
        }

        /// <summary>
        /// Runs on a background thread. It appends the token path with exactly one slash: "base"
        /// and "base/" both become "base/connect/token".
        /// </summary>
        private void UserActivation() {
            string endpoint = _clientLicenseManager.Constants.AccountServicesUrl.OriginalString;
            if(endpoint.EndsWith("/",StringComparison.Ordinal)) {
                endpoint += "connect/token";
            }
            else {
                endpoint += "/connect/token";
            }

            // This call blocks until the token service answers.
            var response = _tokenProvider.GetTokenResponse(endpoint, UserName, Password, _clientLicenseManager);
            // Token failure never reaches Activate(request), so IsBusy must be cleared here.
            if(response.IsError) {
                _dispatcher.BeginInvoke(() => {
                    // The service error text is preferred, with the HTTP reason used when it is
                    // empty.
                    string error = string.IsNullOrEmpty(response.Error) ? response.HttpErrorReason : response.Error;
                    _dialogProvider.ShowError(Strings.SoftwareActivationViewModel_UserActivation_Could_not_activate,
                        string.Format(CultureInfo.CurrentCulture, Strings.SoftwareActivationViewModel_UserActivation_Please_check_your_user_name_and_password_and_try_again__The_error_returned_was___0_, error));
                    IsBusy = false;
                });
            }
            else {
                // The access token and requested application code go only into this account-based
                // request.
                var request = new ActivationRequest(UserName, EnvironmentInterrogator.Instance.Fingerprint, EnvironmentIdentifier, response.AccessToken, _requestedApplicationCode);
                // Called directly on the same background thread; it marshals its own results and
                // clears IsBusy.
                Activate(request);
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Reviewed.")]
        private void CopyLicensingDetails() {
            try {
                StringBuilder builder = new StringBuilder();
                builder.AppendLine(Strings.LicenseSoftware_EmailContentHeader);
                builder.AppendLine();
                builder.AppendLine(Strings.LicenseSoftware_Activation_Key__);
                builder.Append(Strings.LicenseSoftware_Environment_Identifier__).AppendLine(Environment.MachineName);
                // The fingerprint text captured at construction, matching what the page displays.
                builder.Append(Strings.LicenseSoftware_Environment_Key__).AppendLine(EnvironmentKey);
                builder.AppendLine();
                builder.AppendLine(Strings.LicenseSoftware_EmailContentFooter);
                Clipboard.SetText(builder.ToString());
                _dialogProvider.ShowInfo(Strings.LicenseSoftware_Details_copied_to_clipboard, Strings.LicenseSoftware_TextSuccessfullyCopied);
            }
            catch(Exception ex) {
                _dialogProvider.ShowError(Strings.LicenseSoftware_Could_Not_Copy_Text, string.Format(CultureInfo.CurrentCulture, Strings.LicenseSoftware_ErrorCopyingClipboard, ex.Message));
            }
        }
    }
}
