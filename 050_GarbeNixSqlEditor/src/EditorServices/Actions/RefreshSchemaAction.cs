/*
 * Binds the RefreshSchema routed command to a handler that asks the editor's schema broker to
 * refresh its schema, with no dialog and no connection choice.
 */
namespace GarbeNix.SqlEditor.EditorServices.Actions
{
    using System.Windows.Input;
    using ActiproSoftware.Windows.Controls.SyntaxEditor;

    public class RefreshSchemaAction : SqlAction
    {
        public static ICommand Command { get; } = new RoutedCommand("RefreshSchema", typeof(SyntaxEditor));

        public RefreshSchemaAction()
            :base
            (
                Command,
                Refresh
            )
        {
        }

        private static void Refresh(ISqlEditor editor)
        {
            editor.Broker.RefreshSchema();
        }
    }
}
