/*
 * Binds the QualifyObjectNames routed command on the SyntaxEditor to
 * ObjectNameQualifier.QualifyObjectNames, which SqlAction runs against the ISqlEditor attached to
 * the active view.
 */
namespace GarbeNix.SqlEditor.EditorServices.Actions
{
    using System.Windows.Input;
    using ActiproSoftware.Windows.Controls.SyntaxEditor;
    using Refactoring;

    public class QualifyObjectNamesAction : SqlAction
    {
        public static ICommand Command { get; } = new RoutedCommand("QualifyObjectNames", typeof(SyntaxEditor));

        public QualifyObjectNamesAction()
            :base
            (
                Command,
                ObjectNameQualifier.QualifyObjectNames
            )
        {

        }
    }
}
