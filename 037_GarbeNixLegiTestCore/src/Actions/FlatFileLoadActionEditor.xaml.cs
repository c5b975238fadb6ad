using System;

using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.Actions
{
    public partial class FlatFileLoadActionEditor : ElementEditor
    {
        /// <summary>
        ///     Initializes a new instance of the <see cref="FlatFileLoadActionEditor" /> class.
        /// </summary>
        /// <param name="action"> An instance of the <see cref="FlatFileLoadAction" /> class. </param>
        public FlatFileLoadActionEditor(FlatFileLoadAction action)
        {
            // Loads the XAML first so the named controls exist before the view model is bound to
            // them.
            InitializeComponent();

            // The dialog provider is created with the default action name as its caption.
            var vm = new FlatFileLoadActionEditorViewModel(
                action,
                VsDialogProviderFactory.CreateDialogProvider(Strings.DelimitedFileLoadAction_DefaultName_Load_Delimited_Data));

            DataContext = vm;

            // Forwards the view model's commit request to the editor host so edits made in the
            // view model reach the saved test.
            vm.CommitRequired += (o, args) => RaiseCommitRequired();
        }

        /// <summary>
        /// Allows the user control to get the parameters being sent to the editor to be changed.
        /// </summary>
        /// <param name="editableParameters">The updated parameters object that will be used when regenerating the component.</param>
        protected override void SetEditableParameters(IOptionGroup editableParameters)
        {
        }

        /// <summary>
        ///     Called when the editor should commit its changes.
        /// </summary>
        /// <param name="onComplete">Callback to set the resulting validation result from the commit request.</param>
        protected override void Commit(Action<IValidationResult> onComplete)
        {
            // Always reports valid, because each property setter in the view model has already
            // written its value to the action.
            onComplete.Invoke(ValidationResult.Valid);
        }
    }
}
