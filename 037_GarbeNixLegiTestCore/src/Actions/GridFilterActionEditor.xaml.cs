/*
 * Hosts the grid filter action's view model as DataContext and relays its CommitRequired to the
 * base editor. Editable parameters are ignored, and Commit reports a valid result at once.
 */
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Helper;

namespace GarbeNix.LegiTest.Core.Actions
{
    /// <summary>
    /// Interaction logic for GridFilterActionEditor.xaml
    /// </summary>
    public partial class GridFilterActionEditor:ElementEditor
    {
        public GridFilterActionEditor(GridFilterAction action)
        {
            InitializeComponent();
            var viewModel = new GridFilterActionEditorViewModel(action);
            DataContext = viewModel;
            // Turns each view-model change into the base editor's commit request.
            viewModel.CommitRequired += (o, args) => RaiseCommitRequired();
        }

        protected override void SetEditableParameters( IOptionGroup editableParameters )
        {
        }

        protected override void Commit(System.Action<IValidationResult> onComplete)
        {
            // Always reports a valid result, without checking anything.
            onComplete(ValidationResult.Valid);
        }
    }
}
