/*
 * Hosts a directory-list action's editing UI: it builds a view model from the action and a dialog
 * provider with a titled caption, binds it as DataContext, and relays the view model's commit
 * requests to the base editor. Editable parameters are ignored, and Commit never validates
 * anything.
 */
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.Actions
{
    /// <summary>
    /// Interaction logic for DirectoryListActionEditor.xaml
    /// </summary>
    public partial class DirectoryListActionEditor:ElementEditor
    {
        public DirectoryListActionEditor(DirectoryListAction action)
        {
            InitializeComponent();
            var viewModel = new DirectoryListActionEditorViewModel(action, VsDialogProviderFactory.CreateDialogProvider(Strings.DirectoryListActionEditor_DirectoryListActionEditor_Directory_List_Action));
            DataContext = viewModel;
            // Each change the view model reports is turned into the base editor's commit request,
            // so the action is saved as it is edited.
            viewModel.CommitRequired += (o, args) => RaiseCommitRequired();
        }

        protected override void SetEditableParameters(IOptionGroup editableParameters)
        {
        }

        protected override void Commit(System.Action<IValidationResult> onComplete)
        {
            // The result is always reported as valid, at once.
            onComplete(ValidationResult.Valid);
        }
    }
}
