/*
 * Opens a completion list in a syntax editor when the user types a two-character trigger: "{{"
 * offers input column names and "<@" offers variable names. The constructor sorts both name lists
 * once. On each text change, the editor calls NotifyDocumentTextChanged, which picks a handler by
 * the character just typed. That handler reads backwards from the caret with a snapshot reader:
 * the first reverse read steps over the typed character, and the second must be the matching
 * opening character or nothing is shown.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ActiproSoftware.Text;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.Rest
{
    internal class RestAutoCompleteProvider : IEditorDocumentTextChangeEventSink
    {
        private readonly List<string> _inputColumns;
        private readonly List<string> _variables;

        public RestAutoCompleteProvider(List<string> inputColumns, List<string> variables)
        {
            if (inputColumns == null)
                throw new ArgumentNullException("inputColumns");
            if (variables == null)
                throw new ArgumentNullException("variables");

            // These are sorted copies, so items appear alphabetically, and later changes to the
            // caller's lists are not seen here.
            _inputColumns = inputColumns.OrderBy(x => x).ToList();
            _variables = variables.OrderBy(x => x).ToList();
        }

        public void NotifyDocumentTextChanged(SyntaxEditor editor, EditorSnapshotChangedEventArgs e)
        {
            if (editor == null)
                throw new ArgumentNullException("editor");
            if (e == null)
                throw new ArgumentNullException("e");

            // Without an active view there is no caret to read from, so no completion is offered.
            var textSnapshotReader = editor.ActiveView?.GetReader();
            if (textSnapshotReader == null)
                return;

            // Both checks run on every change, but a given typed text can match at most one of
            // them.
            if (e.TypedText == "{")
                HandleInputColumns(editor, textSnapshotReader);

            if (e.TypedText == "@")
                HandleVariables(editor, textSnapshotReader);
        }

        private void HandleVariables(SyntaxEditor editor, ITextSnapshotReader reader)
        {
            reader.ReadCharacterReverse();
            if (reader.ReadCharacterReverse() != '<')
                return;
            var completionSession = new CompletionSession();
            // Each item carries ">" as its closing text, which ends the "<@" token after the
            // chosen variable name.
            _variables.ForEach(x => completionSession.Items.Add(new CompletionItem(x, null, null, x, ">")));
            // The range is empty and sits at the caret, so the list opens just after the trigger
            // characters.
            completionSession.Open(editor.ActiveView, new TextRange(editor.Caret.Offset));
        }

        private void HandleInputColumns(SyntaxEditor editor, ITextSnapshotReader reader)
        {
            reader.ReadCharacterReverse();
            if (reader.ReadCharacterReverse() != '{')
                return;
            var completionSession = new CompletionSession();
            // Column items carry "}}" as closing text to end the "{{" token.
            _inputColumns.ForEach(
                x => completionSession.Items.Add(new CompletionItem(x, null, null, x, "}}")));
            completionSession.Open(editor.ActiveView, new TextRange(editor.Caret.Offset));
        }

        /// <summary>
        /// Only the arguments are checked; nothing is done before a change is applied.
        /// </summary>
        public void NotifyDocumentTextChanging(SyntaxEditor editor, EditorSnapshotChangingEventArgs e)
        {
            if (editor == null)
                throw new ArgumentNullException("editor");
            if (e == null)
                throw new ArgumentNullException("e");
        }
    }
}
