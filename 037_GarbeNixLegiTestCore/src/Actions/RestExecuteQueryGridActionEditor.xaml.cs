/*
 * Hosts the editor for a scalar-result REST query action. The constructor builds a view model
 * around the action, gives it a new Guid, a wrapper over this control's Dispatcher and a dialog
 * provider, and makes it the DataContext. The view model's commit requests are forwarded to the
 * base editor. Committing always reports a valid result, and editable parameters are ignored.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Controls;
using Telerik.Windows.Controls;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using ValidationResult = GarbeNix.Common.Wrappers.ValidationResult;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.UI.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.Actions
{
    public partial class RestExecuteQueryGridActionEditor : ElementEditor
    {
        public RestExecuteQueryGridActionEditor(RestExecuteQueryGridAction action)
        {
            InitializeComponent();

            // Each editor instance gets a fresh Guid. The dialog provider is parented to this
            // control and titled with the grid action's string resource.
            var viewModel = new RestExecuteQueryGridActionEditorViewModel(
                                Guid.NewGuid(),
                                new DispatcherWrapper(Dispatcher),
                                VsDialogProviderFactory.CreateDialogProvider(
                                    this,
                                    Strings.RestExecuteQueryGridAction),
                                action);

            DataContext = viewModel;

            // The anonymous delegate drops the event arguments and can't be unsubscribed later.
            // Every request from the view model becomes a base-class commit-required notification.
            viewModel.CommitRequiredHandler += delegate { RaiseCommitRequired(); };
        }

        protected override void SetEditableParameters(IOptionGroup editableParameters)
        {   
            
        }

        protected override void Commit(Action<IValidationResult> onComplete)
        {
            // Calls back synchronously with a valid result, so this editor's commit never fails
            // validation.
            onComplete(ValidationResult.Valid);
        }

    }
}
