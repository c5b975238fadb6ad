using System;
using System.ComponentModel;
using System.Linq;
using GalaSoft.MvvmLight.Command;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.LegiTest.Core.Options
{
    /// <summary>
    /// Provides a view model for editing an asset.
    /// </summary>
    public class AssetEditorDialogViewModel : MessengerViewModel
    {
        private readonly ITestSuite _targetSuite;
        private readonly IAssetEditorControl _assetEditorInstance;
        private Boolean? _dialogResult;

        /// <summary>
        /// Initializes a new instance of the <see cref="AssetEditorDialogViewModel" /> class.
        /// </summary>
        /// <param name="token">The token.</param>
        /// <param name="dispatcher">The dispatcher.</param>
        /// <param name="dialogProvider">The dialog provider.</param>
        /// <param name="targetSuite">The target suite.</param>
        /// <param name="asset">The asset.</param>
        /// <param name="assetEditorInstance">The asset editor instance.</param>
        /// <exception cref="System.ArgumentNullException">
        /// <paramref name="targetSuite"/> is <see langword="null" />.
        /// <para>- or -</para>
        /// <paramref name="asset"/> is <see langword="null" />.
        /// <para>- or -</para>
        /// <paramref name="assetEditorInstance"/> is <see langword="null" />.
        /// </exception>
        public AssetEditorDialogViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider,
            ITestSuite targetSuite, ITestAsset asset, IAssetEditorControl assetEditorInstance)
            : base(token, dispatcher, dialogProvider)
        {
            if (targetSuite == null)
            {
                throw new ArgumentNullException("targetSuite");
            }
            if (asset == null)
            {
                throw new ArgumentNullException("asset");
            }
            if (assetEditorInstance == null)
            {
                throw new ArgumentNullException("assetEditorInstance");
            }

            _targetSuite = targetSuite;
            _assetEditorInstance = assetEditorInstance;
            EditableAsset = asset;

            // The editor gets the same asset instance that the name box binds to, so edits change
            // the asset directly and Cancel does not undo them.
            _assetEditorInstance.SetAsset(targetSuite, asset);
            OkCommand = new RelayCommand(OK);
            CancelCommand = new RelayCommand(Cancel);
        }

        /// <summary>
        /// Gets the editable asset.
        /// </summary>
        /// <value>The edit asset.</value>
        public ITestAsset EditableAsset { get; }

        /// <summary>
        /// Gets the command for the OK button.
        /// </summary>
        /// <value>The OK command.</value>
        public RelayCommand OkCommand { get; }

        /// <summary>
        /// Gets the command for the cancel button.
        /// </summary>
        /// <value>The cancel command.</value>
        public RelayCommand CancelCommand { get; }

        /// <summary>
        /// Gets the dialog result.
        /// </summary>
        /// <value>The dialog result.</value>
        [Localizable(false)]
        public Boolean? DialogResult
        {
            get { return _dialogResult; }
            private set
            {
                if (_dialogResult == value)
                {
                    return;
                }

                _dialogResult = value;
                RaisePropertyChanged(nameof(DialogResult));
            }
        }

        private void Cancel()
        {
            DialogResult = false;
        }

        private void OK()
        {
            // The name is checked before revalidation, so an empty name shows its own message
            // instead of the validation errors.
            if (String.IsNullOrWhiteSpace(EditableAsset.Name))
            {
                DialogProvider.ShowError(Strings.AssetPickerDialogViewModel_OK_No_name_entered,
                    Strings.AssetPickerDialogViewModel_OK_Please_enter_a_name_for_this_asset);
                return;
            }

            // Revalidates against a fresh parameter provider from the suite, so the checks reflect
            // the suite's current parameters.
            EditableAsset.Revalidate(_targetSuite.CreateParameterProvider());
            // An asset that is invalid but reports no errors is still accepted. The Any check also
            // keeps Aggregate from throwing on an empty sequence.
            if (!EditableAsset.IsValid && EditableAsset.ValidationErrors.Any())
            {
                DialogProvider.ShowError(Strings.AssetPickerDialogViewModel_OK_Please_correct_the_following_issues_,
                    EditableAsset.ValidationErrors.Aggregate((x, y) => x + Environment.NewLine + y));

                return;
            }
            DialogResult = true;
        }
    }
}
