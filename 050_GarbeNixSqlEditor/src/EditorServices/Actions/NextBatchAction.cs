/*
 * Binds the NextBatch routed command to BatchNavigator.NextBatch, run by SqlAction against the
 * ISqlEditor attached to the view.
 */
namespace GarbeNix.SqlEditor.EditorServices.Actions
{
    using System.Windows.Input;
    using ActiproSoftware.Windows.Controls.SyntaxEditor;

    public class NextBatchAction : SqlAction
    {
        public static ICommand Command { get; } = new RoutedCommand("NextBatch", typeof(SyntaxEditor));

        public NextBatchAction()
            : base(Command, BatchNavigator.NextBatch)
        {

        }
    }
}
