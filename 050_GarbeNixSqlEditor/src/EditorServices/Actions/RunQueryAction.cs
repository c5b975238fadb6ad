/*
 * Binds the RunQuery routed command to a handler that only calls RequestQueryExecution on the
 * editor, so the editor, not this action, decides how the request is carried out.
 */
namespace GarbeNix.SqlEditor.EditorServices.Actions
{
    using System.Windows.Input;
    using ActiproSoftware.Windows.Controls.SyntaxEditor;

    public class RunQueryAction : SqlAction
    {
        public static ICommand Command { get; } = new RoutedCommand("RunQuery", typeof(SyntaxEditor));

        public RunQueryAction()
            :base
            (
                Command,
                Refresh
            )
        {
        }

        private static void Refresh(ISqlEditor editor)
        {
            editor.RequestQueryExecution();
        }
    }
}
