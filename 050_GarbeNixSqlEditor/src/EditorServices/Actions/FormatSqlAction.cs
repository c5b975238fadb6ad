/*
 * Binds the FormatSql routed command on the SyntaxEditor to SqlFormatter.LayoutSql, which
 * SqlAction runs against the ISqlEditor attached to the view.
 */
namespace GarbeNix.SqlEditor.EditorServices.Actions
{
    using System.Windows.Input;
    using ActiproSoftware.Windows.Controls.SyntaxEditor;
    using Refactoring;

    public class FormatSqlAction : SqlAction
    {
        public static ICommand Command { get; } = new RoutedCommand("FormatSql", typeof(SyntaxEditor));

        public FormatSqlAction()
            :base
            (
                Command,
                SqlFormatter.LayoutSql
            )
        {

        }
    }
}
