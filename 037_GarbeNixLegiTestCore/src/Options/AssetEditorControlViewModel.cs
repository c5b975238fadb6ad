namespace GarbeNix.LegiTest.Core.Options
{
    using System.Windows;
    using System.Windows.Controls;
    using Composition;
    using Contracts.Core;
    using GalaSoft.MvvmLight;

    /// <summary>
    ///     Represents the view model for <see cref="AssetEditorControl" />.
    /// </summary>
    internal class AssetEditorControlViewModel : ViewModelBase
    {
        /// <summary>
        ///     The editor for the asset.
        /// </summary>
        private AssetEditor _editor;

        /// <summary>
        ///     The currently active control.
        /// </summary>
        private UserControl _activeControl;

        /// <summary>
        ///     Initializes a new instance of the <see cref="AssetEditorControlViewModel" /> class.
        /// </summary>
        public AssetEditorControlViewModel()
        {
            // Both references point to the same instance, so ActiveControl starts on the default
            // prompt with no change notification needed.
            _activeControl = DefaultControl = new ElementEditorDefaultContentControl();
        }

        /// <summary>
        ///     Gets the default editor control.
        /// </summary>
        public ElementEditorDefaultContentControl DefaultControl { get; }

        /// <summary>
        ///     Gets or sets the active control.
        /// </summary>
        public UserControl ActiveControl
        {
            get
            {
                return _activeControl;
            }
            set
            {
                // Setting the same control again raises no PropertyChanged, so the ContentControl
                // does not reload it.
                if (Equals(_activeControl, value)) return;
                _activeControl = value;
                RaisePropertyChanged(() => ActiveControl);
            }
        }

        /// <summary>
        ///     Gets the asset being edited.
        /// </summary>
        public ITestAsset Asset { get; private set; }

        /// <summary>
        ///     Sets the test asset that should be edited.  Let the control decide if it can
        ///     edit the specified control.  If the control cannot edit it the user will see
        ///     the default control that shows that they need to select an asset to edit.
        /// </summary>
        /// <param name="owningSuite">The owning tests if this is used inside a test</param>
        /// <param name="asset">Asset to edit or null if no asset is being edited</param>
        public void SetAsset(ITestSuite owningSuite, ITestAsset asset)
        {
            // Asset is recorded before the editor lookup. It reflects the caller's asset whichever
            // control ends up active.
            Asset = asset;
            if (asset != null)
            {
                var gatherer = ElementManager.GetAssetGatherer(asset);
                if (gatherer != null)
                {
                    // A new editor is created on each call, even for the same asset. _editor is
                    // overwritten, and on a null result it remains null.
                    _editor = gatherer.CreateUserEditorControl(owningSuite, asset);
                    if (_editor != null)
                    {
                        ActiveControl = _editor;
                        return;
                    }
                }
            }

            // Ended up with the default content control
            ActiveControl = DefaultControl;
        }
    }
}
