/*
 * Binds the ExpandAllWildcards routed command on the SyntaxEditor to
 * WildcardExpander.ExpandAllWildcards, which SqlAction runs against the ISqlEditor attached to the
 * active view.
 */
namespace GarbeNix.SqlEditor.EditorServices.Actions
{
    using System.Windows.Input;
    using ActiproSoftware.Windows.Controls.SyntaxEditor;
    using Refactoring;

    public class ExpandAllWildcardsAction : SqlAction
    {
        public static ICommand Command { get; } = new RoutedCommand("ExpandAllWildcards", typeof(SyntaxEditor));

        public ExpandAllWildcardsAction()
            :base
            (
                Command,
                WildcardExpander.ExpandAllWildcards
            )
        {

        }
    }
}
