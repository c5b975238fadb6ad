/*
 * Undo command that also clears refactoring indicators when the step being undone was marked as a
 * refactoring clear point.
 */
namespace GarbeNix.SqlEditor.EditorServices.Actions
{
    using System.Linq;
    using System.Windows.Input;
    using ActiproSoftware.Windows.Controls.SyntaxEditor;
    using Refactoring;

    public class UndoWithRefactoringClearAction : SqlAction
    {
        public static ICommand Command { get; } = new RoutedCommand("UndoWithRefactoringClearAction", typeof(SyntaxEditor));

        public UndoWithRefactoringClearAction()
            :base
            (
                Command,
                Undo
            )
        {
        }

        public override bool CanExecute(IEditorView view)
        {
            // Enabled only with a view, something to undo and a document that is not read-only.
            return view != null && view.SyntaxEditor.Document.UndoHistory.CanUndo && !view.SyntaxEditor.Document.IsReadOnly;
        }

        private static void Undo(ISqlEditor editor)
        {
            // The top undo step is read before Undo runs, since afterwards it is no longer the
            // step that was undone.
            var stack = editor.Document.UndoHistory.UndoStack.FirstOrDefault();

            var rid = stack != null && stack.CustomData is RefactoringMarkerClearPointTag;
            // Indicators are cleared only if the undo succeeded and the undone step carried a
            // RefactoringMarkerClearPointTag.
            if (editor.Document.UndoHistory.Undo() && rid)
            {
                editor.ClearRefactoringIndicators();
            }
        }
    }
}
