/*
 * View model behind an editor for a DirectoryListAction. The constructor copies the action's
 * settings into local fields and computes the two validity flags. The setters for the target key,
 * file match, wildcard and recursion write each change through to the action, raise
 * CommitRequired, then notify bindings. The pattern setters also recompute their validity flag.
 * Three commands open dialogs, each working from the action's effective owning suite: one picks
 * the directory reference asset, one edits that asset, and one edits the filter expression.
 */
using System;
using System.IO;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.Actions
{
    public class DirectoryListActionEditorViewModel : ViewModelBase
    {
        /// <summary>
        /// Raised after a change has been written into the action, so the owner can persist it.
        /// ConnectionName and the two validity flags never raise it.
        /// </summary>
        public event EventHandler<EventArgs> CommitRequired;

        private readonly DirectoryListAction _action;
        private readonly IExtendedDialogProvider _dialogProvider;

        private string _connectionName;
        private string _targetResourceKey;
        private string _fileMatch;
        private string _wildcard;
        private bool _recursive;
        private bool _fileMatchIsValid;
        private bool _wildcardIsValid;

        public DirectoryListActionEditorViewModel(DirectoryListAction action, IExtendedDialogProvider dialogProvider)
        {
            if (action == null)
                throw new ArgumentNullException("action");

            if (dialogProvider == null)
                throw new ArgumentNullException("dialogProvider");

            this._action = action;
            this._dialogProvider = dialogProvider;

            // If the stored asset id resolves to nothing, _connectionName stays null.
            var asset = this._action.GetAsset(_action.DirectoryReferenceAssetUniqueId);
            if (asset != null)
            {
                this._connectionName = asset.GetDescriptivePath();
            }

            this._targetResourceKey = this._action.TargetResourceKey;

            this._wildcard = this._action.Wildcard;
            // ValidateWildCard reads the _wildcard field, so the field must be assigned on the
            // line above before validating.
            this._wildcardIsValid = ValidateWildCard();

            this._fileMatch = this._action.FileMatch;
            this._fileMatchIsValid = RegexHelper.IsValid(this._fileMatch);

            this._recursive = this._action.Recursive;
            this.ChooseConnectionCommand = new RelayCommand(this.ChooseConnection);
            this.EditAssetCommand = new RelayCommand(this.EditAsset);
            this.EditFilterCommand = new RelayCommand(this.EditFilter);
        }

        private void EditAsset()
        {
            var suite = this._action.EffectiveOwningSuite();
            // A null suite, or a found object that is not an ITestAsset, gives null here, and no
            // dialog is shown.
            var asset = suite?.FindTestObject(this._action.DirectoryReferenceAssetUniqueId) as ITestAsset;
            if (asset == null)
                return;

            new AssetEditorDialog(suite, asset).ShowVsDialog();
        }

        /// <summary>
        /// These are read straight from the action on each get and have no change notification of
        /// their own.
        /// </summary>
        public bool HasImplicitConnection { get { return this._action.HasImplicitConnection; } }

        public bool HasImplicitResourceKey { get { return this._action.HasImplicitResourceKey; } }

        public string ConnectionName
        {
            get { return this._connectionName; }
            // This setter only updates the display text. The asset id itself is changed in
            // ChooseConnection.
            set
            {
                // The equality guard stops a rebinding of the same value from raising
                // notifications again.
                if (this._connectionName == value)
                    return;

                this._connectionName = value;
                this.RaisePropertyChanged(() => ConnectionName);
            }
        }

        public string TargetResourceKey
        {
            get { return this._targetResourceKey; }
            set
            {
                if (this._targetResourceKey == value)
                    return;

                _targetResourceKey = value;
                // The action is updated before CommitRequired is raised, so handlers see the new
                // value.
                this._action.TargetResourceKey = value;
                CommitRequired.Raise(this);
                this.RaisePropertyChanged(() => TargetResourceKey);
            }
        }

        public string FileMatch
        {
            get { return this._fileMatch; }
            set
            {
                if (this._fileMatch == value)
                    return;

                this._fileMatch = value;
                this._action.FileMatch = value;
                CommitRequired.Raise(this);
                this.RaisePropertyChanged(() => FileMatch);
                // Validity is recomputed after the value notification. The flag's setter notifies
                // only when the result flips, for example valid to invalid.
                FileMatchIsValid = RegexHelper.IsValid(_fileMatch);
            }
        }

        public string Wildcard
        {
            get { return this._wildcard; }
            set
            {
                if (this._wildcard == value) return;

                this._wildcard = value;
                this._action.Wildcard = value;
                CommitRequired.Raise(this);
                this.RaisePropertyChanged(() => Wildcard);
                // Uses the updated _wildcard field assigned above.
                WildcardIsValid = ValidateWildCard();
            }
        }

        public bool Recursive
        {
            get { return this._recursive; }
            set
            {
                if (this._recursive == value) return;

                this._recursive = value;
                this._action.Recursive = value;
                CommitRequired.Raise(this);
                this.RaisePropertyChanged(() => Recursive);
            }
        }

        public bool FileMatchIsValid
        {
            get { return this._fileMatchIsValid; }
            set
            {
                if (this._fileMatchIsValid == value) return;

                this._fileMatchIsValid = value;
                this.RaisePropertyChanged(() => FileMatchIsValid);
            }
        }

        private bool ValidateWildCard()
        {

            // A null or empty wildcard counts as valid. Otherwise it is valid only when none of
            // its characters is returned by Path.GetInvalidPathChars. For example, "*.txt" passes,
            // because '*' is not among them.
            return string.IsNullOrEmpty(_wildcard) || _wildcard.IndexOfAny(Path.GetInvalidPathChars()) < 0;
        }

        public bool WildcardIsValid
        {
            get { return this._wildcardIsValid; }
            set
            {
                if (this._wildcardIsValid == value) return;

                this._wildcardIsValid = value;
                this.RaisePropertyChanged(() => WildcardIsValid);
            }
        }

        public RelayCommand EditAssetCommand { get; private set; }

        public RelayCommand ChooseConnectionCommand { get; private set; }

        private void ChooseConnection()
        {
            var suite = this._action.EffectiveOwningSuite();
            ITestAsset asset;
            var message = Strings.DirectoryListActionEditorViewModel_ChooseConnection_Choose_Directory_Reference_Asset;
            var assetTypes = new[] { DirectoryReferenceAsset.UniqueAssetTypeId };
            // When PickAsset returns false, nothing is changed and no commit is raised.
            if (TestAssetPickerOptionEditor.PickAsset(suite, _action, message, assetTypes, out asset) == false)
                return;

            // Sets the id first, then the display name through the setter, and raises
            // CommitRequired once for both.
            this._action.DirectoryReferenceAssetUniqueId = asset.UniqueId;
            this.ConnectionName = asset.GetDescriptivePath();
            CommitRequired.Raise(this);
        }

        public RelayCommand EditFilterCommand { get; private set; }

        private void EditFilter()
        {
            var testSuite = this._action.EffectiveOwningSuite();
            // Without an owning suite, the filter dialog is not opened.
            if (testSuite == null)
                return;

			var dlg = new GridFilterEditorWindow(this._action, testSuite, this._action.FilterExpression);
            // The owner is applied before the modal dialog is shown.
            this._dialogProvider.ApplyOwner(dlg);
            dlg.ShowVsDialog();
            
			// Once the dialog returns, its expression is compared with the action's. The action is
			// updated and a commit raised only when they differ.
			if (_action.FilterExpression != dlg.FilterExpression)
            {
                _action.FilterExpression = dlg.FilterExpression;
                CommitRequired.Raise(this);
            }
        }
    }
}
