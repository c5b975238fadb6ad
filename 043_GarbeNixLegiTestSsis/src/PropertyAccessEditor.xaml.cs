namespace GarbeNix.LegiTest.Ssis
{
    using System;
    using System.Windows.Controls;
    using Contracts.Core;
    using GarbeNix.UI.VisualStudioExtensibility.Helper;
    using GarbeNix.UI.Helper;

    /// <summary>
    /// Interaction logic for PropertyAccessEditor.xaml
    /// </summary>
    public partial class PropertyAccessEditor : ElementEditor
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="PropertyAccessEditor"/> class.
        /// </summary>
        /// <param name="isSetMode">if set to <c>true</c> then the editor will be in set property mode.</param>
        public PropertyAccessEditor(bool isSetMode)
        {
            InitializeComponent();

            // DataContext and ViewModel point to the same instance. Get or set mode is fixed here
            // for the lifetime of the editor.
            DataContext = ViewModel = new PropertyAccessEditorViewModel(Guid.NewGuid(), new DispatcherWrapper(Dispatcher), VsDialogProviderFactory.CreateDialogProvider(this, Properties.Strings.PropertyAccessEditor_PropertyAccessEditor_SSIS_Properties), isSetMode);
            // Forwards the view model's commit requests to the editor host.
            ViewModel.CommitRequired += ViewModelOnCommitRequired;
        }

        private void ViewModelOnCommitRequired(object sender, EventArgs e)
        {
            RaiseCommitRequired();
        }
        /// <summary>
        /// Gets the view model.
        /// </summary>
        /// <value>
        /// The view model.
        /// </value>
        public PropertyAccessEditorViewModel ViewModel { get; }
        
        /// <summary>
        /// Sets the editable parameters.
        /// </summary>
        /// <param name="editableParameters">The editable parameters.</param>
        protected override void SetEditableParameters(Common.Options.IOptionGroup editableParameters)
        {
            // Any element that is not a PropertiesAction is ignored, and the view model keeps
            // whatever element it already had.
            var action = Element as PropertiesAction;
            if (action != null)
            {
                ViewModel.SetElement(action);
            }
        }

        /// <summary>
        /// Commits the changes.
        /// </summary>
        protected override void Commit(Action<Common.Wrappers.IValidationResult> onComplete)
        {
            // Commit always reports Valid once onComplete is present. The view model's state is
            // not consulted here.
            if (onComplete == null)
            {
                throw new ArgumentNullException(nameof(onComplete));
            }
            onComplete?.Invoke(Common.Wrappers.ValidationResult.Valid);
        }
    }
}
