/*
 * Shows a connect dialog seeded with the broker's primary connection details, and loads a schema
 * for the chosen connection only when the user confirms.
 */
namespace GarbeNix.SqlEditor.EditorServices.Actions
{
    using System.Windows.Forms;
    using System.Windows.Input;
    using ActiproSoftware.Windows.Controls.SyntaxEditor;
    using UI.Sql.Dialog;

    public class ConnectForSchemaAction : SqlAction
    {
        public static ICommand Command { get; } = new RoutedCommand("ConnectForSchema", typeof(SyntaxEditor));

        public ConnectForSchemaAction()
            :base
            (
                Command,
                Connect
            )
        {
        }

        private static void Connect(ISqlEditor editor)
        {
            using (var dialog = new ConnectToDatabase(editor.Broker.PrimaryConnectionDetails))
            {
                // GetOwner parents the modal dialog to the editor's window; any result other than
                // OK leaves the current schema as it is.
                if (dialog.ShowDialog(editor.GetOwner()) == DialogResult.OK)
                {
                    editor.Broker.LoadSchema(dialog.Result, false);
                }
            }
        }
    }
}
