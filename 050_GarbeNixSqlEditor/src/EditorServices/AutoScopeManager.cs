/*
 * Auto-closes brackets and quotes as SQL is typed, and lets the user type over the closer it
 * inserted. After a change, NotifyDocumentTextChanged moves every tracked pair onto the new
 * snapshot and drops stale pairs. It also removes a lone auto-inserted closer once its opener is
 * gone, then calls HandleKeyTyped to insert a closer and record an AutoScopeEntry. Before a
 * change, NotifyDocumentTextChanging asks HandleKeyTyping whether the typed character overtypes a
 * recorded closer, and cancels the insertion if so. All entry points share _scopeEntries and first
 * call CheckDocument, which empties the list whenever the editor's document differs from the last
 * one seen.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Lexing;
using ActiproSoftware.Text.Utility;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Implementation;
using GarbeNix.SqlEditor.Categorization;
using GarbeNix.SqlEditor.Helper;

namespace GarbeNix.SqlEditor.EditorServices
{
    public class AutoScopeManager : IEditorDocumentTextChangeEventSink
    {
        public string Key
        {
            get { return "GarbeNix.AutoScopeManager"; }
        }

        /// <summary>
        /// Places this sink after the one keyed "GarbeNix.SqlCompletion" in the editor's ordering.
        /// </summary>
        public IEnumerable<Ordering> Orderings
        {
            get { yield return new Ordering("GarbeNix.SqlCompletion", OrderPlacement.After); }
        }

        /// <summary>
        /// Open pairs still tracked, oldest first. Each range spans the opener and its
        /// auto-inserted closer, and each entry remembers the closing character to watch for.
        /// </summary>
        private readonly List<AutoScopeEntry> _scopeEntries;

        /// <summary>
        /// Shared options for every insert and delete made here, asking the editor to keep its
        /// selection across the change.
        /// </summary>
        private readonly EditorViewTextChangeOptions _retainSelection;

        /// <summary>
        /// Document the entries belong to; CheckDocument compares against it so ranges from another
        /// document are never reused.
        /// </summary>
        private IEditorDocument _lastDocument;

        public AutoScopeManager()
        {
            _scopeEntries = new List<AutoScopeEntry>();
            _retainSelection = new EditorViewTextChangeOptions {RetainSelection = true};
        }

        /// <summary>
        /// Returns true when the typed character should be swallowed because it overtypes a tracked
        /// closer. If GetEditor finds no editor, the result is false.
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "c", Justification = "Perfectly obvious.")]
        public bool HandleKeyTyping(char c, SyntaxEditor editor)
        {
            if (editor == null)
            {
                throw new ArgumentNullException("editor");
            }

            return editor.GetEditor()?.Attempt(() =>
            {
                // This is a workaround for an Actipro bug/unsupported feature where active documents are swapped without this component getting notified.
                this.CheckDocument(editor);

                // The check comes after CheckDocument, so even a null character still resets state
                // on a document switch.
                if (c == default(char))
                {
                    return false;
                }

                int offset = editor.Caret.Offset;

                // Newest entries are tried first, and walking backward keeps RemoveAt from
                // shifting entries not yet visited.
                for (int i = _scopeEntries.Count - 1; i >= 0; i--)
                {
                    AutoScopeEntry entry = _scopeEntries[i];

                    // Example: typing '(' at offset 5 leaves an entry spanning 5..7 with the caret
                    // at 6. Typing ')' there matches EndOffset 7 == 6 + 1, so the entry is removed
                    // and the caret jumps to 7, past the existing closer.
                    if (entry.Range.EndOffset == (offset + 1) &&
                        c == entry.CharToWatch)
                    {
                        _scopeEntries.RemoveAt(i);
                        editor.Caret.Offset = offset + 1;
                        return true;
                    }
                }

                return false;
            }, "managing scopes") ?? false;
        }

        /// <summary>
        /// Inserts the closer matching '(', '[', '"' or '\'' at the caret and tracks the pair; any
        /// other character does nothing. It assumes the caret sits right after the opener just
        /// typed.
        /// </summary>
        [SuppressMessage("Microsoft.Globalization", "CA1303:Do not pass literals as localized parameters", MessageId = "ActiproSoftware.SyntaxEditor.Document.InsertText(ActiproSoftware.SyntaxEditor.DocumentModificationType,System.Int32,System.String,ActiproSoftware.SyntaxEditor.DocumentModificationOptions)", Justification = "Operators are not localised.")]
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "c", Justification = "Perfectly obvious.")]
        public void HandleKeyTyped(char c, SyntaxEditor editor)
        {
            if (editor == null)
            {
                throw new ArgumentNullException("editor");
            }

            editor.GetEditor()?.Attempt(() =>
            {
                // This is a workaround for an Actipro bug/unsupported feature where active documents are swapped without this component getting notified.
                this.CheckDocument(editor);

                int offset = editor.Caret.Offset;

                char match = default(char);
                switch (c)
                {
                    case '(':
                        match = ')';
                        break;
                    case '[':
                        match = ']';
                        break;
                    case '"':
                        match = '"';
                        break;
                    case '\'':
                        match = '\'';
                        break;
                }

                if (match != default(char))
                {
                    editor.Document.InsertText(TextChangeTypes.AutoFormat, offset, match.ToString(), _retainSelection);
                    // The range starts at offset - 1 to cover the opener itself and ends at offset
                    // + 1, past the new closer. So a '(' that leaves the caret at 6 yields range
                    // 5..7 watching ')'.
                    _scopeEntries.Add(new AutoScopeEntry(new TextSnapshotRange(editor.Document.CurrentSnapshot, offset - 1, offset + 1), match));
                }
            }, "managing scopes");
        }

        /// <summary>
        /// Runs after each text change. It refreshes tracked pairs against the new snapshot, then
        /// decides from the tokens around the caret whether the typed text should be auto-closed.
        /// </summary>
        public void NotifyDocumentTextChanged(SyntaxEditor editor, EditorSnapshotChangedEventArgs e)
        {
            if (editor == null)
            {
                throw new ArgumentNullException("editor");
            }

            if (e == null)
            {
                throw new ArgumentNullException("e");
            }

            editor.GetEditor()?.Attempt(() =>
            {
                // This is a workaround for an Actipro bug/unsupported feature where active documents are swapped without this component getting notified.
                this.CheckDocument(editor);

                int offset = editor.Caret.Offset;

                // remove invalid entries
                for (int i = _scopeEntries.Count - 1; i >= 0; i--)
                {
                    // The list can shrink during this pass, so the index is clamped back into
                    // range before use.
                    if (i >= _scopeEntries.Count)
                    {
                        i = _scopeEntries.Count - 1;
                    }

                    AutoScopeEntry entry = _scopeEntries[i];

                    // Moves the entry's range onto the new snapshot so its offsets match the
                    // edited text.
                    entry.Translate(e.NewSnapshot);

                    // A length of one means one character of the pair is gone. For example,
                    // backspacing the '(' at 5 leaves the caret at 5 and the range at 5..6, so the
                    // ')' now at offset 5 is deleted as well. The entry is not removed here.
                    if (entry.Range.Length == 1 && entry.Range.EndOffset == offset + 1)
                    {
                        // someone typed ')' or ']' right before an auto-inserted ')' or ']'
                        e.NewSnapshot.Document.DeleteText(
                            TextChangeTypes.AutoFormat,
                            offset,
                            1,
                            _retainSelection);

                        // The caret is read again after the deletion, and the remaining entries
                        // are compared against that position.
                        offset = editor.Caret.Offset;
                        continue;
                    }

                    // arbitrary edits make the AutoScopeEntry invalid
                    if (entry.Range.IsDeleted ||
                        entry.Range.IsZeroLength || !entry.Contains(offset))
                    {
                        // Besides deleted or empty ranges, an entry is dropped once the caret is
                        // outside it, so overtyping only works while the caret stays inside the
                        // pair.
                        _scopeEntries.RemoveAt(i);
                    }
                }

                // Each probe reads and then steps back, so the reader returns to the caret between
                // the look at the next token and the look at the previous one. Either token
                // disallowing auto-scoping blocks auto-closing.
                bool isInStringLiteralOrOther = false;
                var reader = editor.ActiveView.GetReader();
                var nextToken = reader.ReadToken();
                if (nextToken != null)
                {
                    reader.ReadTokenReverse();
                    isInStringLiteralOrOther = !TokenCategorizer.IsAutoScopingAllowed(nextToken);
                }

                var previousToken = reader.ReadTokenReverse();
                if (previousToken != null)
                {
                    reader.ReadToken();
                    isInStringLiteralOrOther |= !TokenCategorizer.IsAutoScopingAllowed(previousToken);
                }

                // A quote is still closed when a neighbouring token has id 25 and starts one
                // character before the caret, even if those tokens would otherwise block
                // auto-closing.
                if (e.TypedText == "'")
                {
                    if (IsStringStart(editor, previousToken) || IsStringStart(editor, nextToken))
                    {
                        this.HandleKeyTyped('\'', editor);
                    }
                }

                // Only the first typed character is considered, so multi-character text is judged
                // by its first character.
                if (!isInStringLiteralOrOther &&
                    !string.IsNullOrEmpty(e.TypedText))
                {
                    this.HandleKeyTyped(e.TypedText[0], editor);
                }
            }, "managing scopes");
        }

        /// <summary>
        /// True when the token has id 25 and starts exactly one character before the caret; a null
        /// token gives false.
        /// </summary>
        private static bool IsStringStart(SyntaxEditor editor, IToken token)
        {
            return token != null && token.Id == 25 && editor.Caret.Offset == token.StartOffset + 1;
        }

        /// <summary>
        /// Runs before each change and cancels it when HandleKeyTyping reports that the typed
        /// character overtypes a tracked closer.
        /// </summary>
        public void NotifyDocumentTextChanging(SyntaxEditor editor, EditorSnapshotChangingEventArgs e)
        {
            if (editor == null)
            {
                throw new ArgumentNullException("editor");
            }

            if (e == null)
            {
                throw new ArgumentNullException("e");
            }

            editor.GetEditor()?.Attempt(() =>
            {
                // This is a workaround for an Actipro bug/unsupported feature where active documents are swapped without this component getting notified.
                this.CheckDocument(editor);

                if (!string.IsNullOrEmpty(e.TypedText) &&
                    this.HandleKeyTyping(e.TypedText[0], editor))
                {
                    e.Cancel = true;
                }
            }, "managing scopes");
        }

        /// <summary>
        /// Resets the internal cached state of this instance if the editors document is different that the last time an event was raised. 
        /// </summary>
        /// <param name="editor">The editor instance this instance is attached to.</param>
        private void CheckDocument(SyntaxEditor editor)
        {
            if (editor.Document != _lastDocument)
            {
                _scopeEntries.Clear();
                _lastDocument = editor.Document;
            }
        }
    }
}
