/*
 * Hosts the editing control for a TableRowCountAction: the constructor binds a new view model as
 * data context and forwards its commit requests to RaiseCommitRequired, and SetEditableParameters
 * hands the edited action to that view model.
 */
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.UI.VisualStudioExtensibility.Helper;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.UI.Helper;
using System;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Categories;

namespace GarbeNix.LegiTest.Core.Actions
{
    public partial class TableRowCountActionEditor : ElementEditor
    {
        private readonly TableRowCountActionEditorViewModel _viewModel;

        public TableRowCountActionEditor()
        {
            InitializeComponent();
            // The chained assignment stores the view model in the field and sets it as the data
            // context in one step.
            DataContext = _viewModel = new TableRowCountActionEditorViewModel(Guid.NewGuid(), new DispatcherWrapper(Dispatcher), VsDialogProviderFactory.CreateDialogProvider("Table Row Count"));
            _viewModel.CommitRequiredHandler += (o, args) => { RaiseCommitRequired(); };
        }

        protected override void SetEditableParameters(IOptionGroup editableParameters)
        {
            var action = Element as TableRowCountAction;
            // The passed option group is not used; if Element is not a TableRowCountAction, the
            // view model is not updated.
            if (action == null) return;

            _viewModel.SetAction(action);
        }

        protected override void Commit(Action<IValidationResult> onComplete)
        {
            // Reports success at once and synchronously, with no checks of its own.
            onComplete(ValidationResult.Valid);
        }
    }
}
