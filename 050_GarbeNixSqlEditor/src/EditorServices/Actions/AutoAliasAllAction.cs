/*
 * Binds the AutoAliasAll routed command on the SyntaxEditor to AutoAliasHandler.AutoAliasAll,
 * which SqlAction runs against the ISqlEditor attached to the active view.
 */
namespace GarbeNix.SqlEditor.EditorServices.Actions
{
    using System.Windows.Input;
    using ActiproSoftware.Windows.Controls.SyntaxEditor;
    using Refactoring;

    public class AutoAliasAllAction : SqlAction
    {
        public static ICommand Command { get; } = new RoutedCommand("AutoAliasAll", typeof(SyntaxEditor));

        public AutoAliasAllAction()
            :base
            (
                Command,
                AutoAliasHandler.AutoAliasAll
            )
        {

        }
    }
}
