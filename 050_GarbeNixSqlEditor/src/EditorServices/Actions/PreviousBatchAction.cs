/*
 * Binds the PreviousBatch routed command to BatchNavigator.PreviousBatch, run by SqlAction against
 * the ISqlEditor attached to the view.
 */
namespace GarbeNix.SqlEditor.EditorServices.Actions
{
    using System.Windows.Input;
    using ActiproSoftware.Windows.Controls.SyntaxEditor;

    public class PreviousBatchAction : SqlAction
    {
        public static ICommand Command { get; } = new RoutedCommand("PreviousBatch", typeof(SyntaxEditor));

        public PreviousBatchAction()
            : base(Command, BatchNavigator.PreviousBatch)
        {

        }
    }
}
