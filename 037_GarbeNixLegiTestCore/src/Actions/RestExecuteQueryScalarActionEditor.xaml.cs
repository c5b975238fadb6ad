/*
 * Hosts the editor for a scalar-result REST query action. The constructor wraps the action in a
 * view model, which gets a new Guid, a wrapper over this control's Dispatcher and a dialog
 * provider, and binds it as the DataContext. The view model's commit-required event is relayed to
 * the base editor. Committing always completes as valid, and editable parameters are ignored.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Controls;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using ValidationResult = GarbeNix.Common.Wrappers.ValidationResult;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.UI.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.Actions
{
    public partial class RestExecuteQueryScalarActionEditor : ElementEditor
    {
        public RestExecuteQueryScalarActionEditor(RestExecuteQueryScalarAction action)
        {
            InitializeComponent();

            // A new Guid is generated per editor. The dialog provider is owned by this control and
            // titled with the grid action's string resource.
            var viewModel = new RestExecuteQueryScalarActionEditorViewModel(
                                Guid.NewGuid(),
                                new DispatcherWrapper(Dispatcher),
                                VsDialogProviderFactory.CreateDialogProvider(
                                    this, 
                                    Strings.RestExecuteQueryGridAction),
                                action);
            
            DataContext = viewModel;

            // Every commit request raised by the view model becomes a base-class notification. The
            // anonymous handler can't be detached.
            viewModel.CommitRequiredHandler += delegate { RaiseCommitRequired(); };
        }

        protected override void SetEditableParameters(IOptionGroup editableParameters)
        {
        }

        protected override void Commit(Action<IValidationResult> onComplete)
        {
            // Completes immediately with a valid result, so committing this editor never fails.
            onComplete(ValidationResult.Valid);
        }
    }
}
