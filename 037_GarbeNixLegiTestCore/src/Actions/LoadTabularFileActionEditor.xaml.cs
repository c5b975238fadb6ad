/*
 * Code-behind for the editor of a tabular file load step. It creates a view model from a new Guid,
 * a wrapper around this control's dispatcher, a dialog provider and the action, and makes that
 * view model the DataContext. It forwards the view model's CommitRequired event to the base
 * editor. Commit always reports success.
 */
using System;
using GarbeNix.LegiTest.Contracts.Core;
using System.Windows;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.UI.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.Actions
{
    public partial class LoadTabularFileActionEditor
    {
        #region Constructor

        public LoadTabularFileActionEditor(LoadTabularFileAction action)
        {
            InitializeComponent();
            // ViewModel and DataContext hold the same instance, so bindings and code share one
            // view model; it is created after InitializeComponent.
            DataContext = ViewModel = new LoadTabularFileActionEditorViewModel(Guid.NewGuid(), new DispatcherWrapper(Dispatcher), VsDialogProviderFactory.CreateDialogProvider(this, Strings.ReadHistoricalResultsEditor_ReadHistoricalResultsEditor_Read_Historical_Results), action);
            ViewModel.CommitRequired += ViewModelOnCommitRequired;
        }

        private void ViewModelOnCommitRequired(object sender, EventArgs eventArgs)
        {
            RaiseCommitRequired();
        }
        #endregion

        #region Overrides of ElementEditor
        public LoadTabularFileActionEditorViewModel ViewModel { get; private set; }

        /// <summary>
        /// Left empty: editing goes through the view model, not through the option group.
        /// </summary>
        protected override void SetEditableParameters(IOptionGroup editableParameters)
        {
        }

        protected override void Commit(Action<IValidationResult> onComplete)
        {
            // Reports valid without checking, since the action's own ValidateParameters is where
            // missing file, table or key are reported.
            onComplete(ValidationResult.Valid);
        }

        #endregion
    }
}
