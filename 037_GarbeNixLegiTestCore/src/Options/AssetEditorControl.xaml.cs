namespace GarbeNix.LegiTest.Core.Options
{
    using System.Windows;
    using System.Windows.Controls;
    using Contracts.Core;

    /// <summary>
    ///     Editor control to be used by option editors
    /// </summary>
    public partial class AssetEditorControl : UserControl, IAssetEditorControl
    {
        private readonly AssetEditorControlViewModel _viewModel;

        public static readonly DependencyProperty EmptyPromptProperty =
            DependencyProperty.Register("EmptyPrompt", typeof(string), typeof(AssetEditorControl), new PropertyMetadata(
                    null, OnEmptyPromptChanged));

        private static void OnEmptyPromptChanged(DependencyObject d,
            DependencyPropertyChangedEventArgs e)
        {
            var control = d as AssetEditorControl;

            // Only AssetEditorControl registers this property, so the cast fails only if another
            // type is passed in.
            if (control != null)
            {
                // Set what it should be in the view model
                control._viewModel.DefaultControl.Text = (string)e.NewValue;
            }
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="AssetEditorControl" /> class.
        /// </summary>
        public AssetEditorControl()
        {
            InitializeComponent();

            // Hook up the data context to the view model
            rootGrid.DataContext = _viewModel = new AssetEditorControlViewModel();
        }

        /// <summary>
        ///     Prompt shown on the default control
        /// </summary>
        public string EmptyPrompt
        {
            get { return (string)GetValue(EmptyPromptProperty); }
            set
            {
                SetValue(EmptyPromptProperty, value);
            }
        }

        /// <summary>
        ///     The selected asset
        /// </summary>
        public ITestAsset Asset
        {
            get { return _viewModel.Asset; }
        }

        /// <summary>
        ///     Sets the test asset that should be edited.  Let the control decide if it can
        ///     edit the specified control.  If the control cannot edit it the user will see
        ///     the default control that shows that they need to select an asset to edit.
        /// </summary>
        /// <param name="owningSuite">The owning tests if this is used inside a test</param>
        /// <param name="asset">Asset to edit or null if no asset is being edited</param>
        public void SetAsset(ITestSuite owningSuite, ITestAsset asset)
        {
            // Asset is updated even when no custom editor can be created, so Asset may be non-null
            // while the default control is shown.
            _viewModel.SetAsset(owningSuite, asset);
        }
    }
}
