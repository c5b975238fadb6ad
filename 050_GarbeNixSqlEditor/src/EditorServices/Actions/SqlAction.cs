/*
 * Base for the editor's SQL commands, pairing a routed command with a delegate that takes an
 * ISqlEditor. ApplyToEditor registers a command binding and a key binding on a SyntaxEditor, so
 * the gesture raises the command and reaches Execute. Execute looks up the ISqlEditor attached to
 * the view and runs the delegate through its Attempt method.
 */
namespace GarbeNix.SqlEditor.EditorServices.Actions
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Windows.Input;
    using ActiproSoftware.Windows.Controls.SyntaxEditor;
    using ActiproSoftware.Windows.Controls.SyntaxEditor.Implementation;

    public abstract class SqlAction : EditActionBase
    {
        private readonly ICommand _command;
        private readonly Action<ISqlEditor> _action;

        /// <summary>
        /// Both arguments are required up front, so Execute and ApplyToEditor never have to check
        /// for null later.
        /// </summary>
        protected SqlAction(ICommand command, Action<ISqlEditor> action)
        {
            if (command == null)
            {
                throw new ArgumentNullException("command");
            }

            if (action == null)
            {
                throw new ArgumentNullException("action");
            }

            _command = command;
            _action = action;
        }

        public sealed override void Execute(IEditorView view)
        {
            var editor = DocumentProperties.GetEditor(view);

            // When no ISqlEditor is attached to the view the command does nothing; otherwise the
            // call goes through Attempt with the label "executing command".
            editor?.Attempt(() => _action(editor), "executing command");
        }

        [SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters", Justification = "Increases clarity")]
        public void ApplyToEditor(SyntaxEditor editor, KeyGesture gesture)
        {
            if (editor == null)
            {
                throw new ArgumentNullException("editor");
            }

            // The command binding, from EditActionBase, links the command to this action; the key
            // binding then lets the gesture raise that command.
            editor.CommandBindings.Add(CreateCommandBinding(_command));
            editor.InputBindings.Add(new KeyBinding(_command, gesture));
        }
    }
}
