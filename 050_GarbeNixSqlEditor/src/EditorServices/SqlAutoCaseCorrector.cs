/*
 * Uppercases keywords as they are typed. After each change, if the character before the caret is
 * whitespace and no completion session is open, it walks back to the nearest token that
 * TokenCategorizer marks as an auto-uppercase word. It then rewrites that token in upper case. It
 * is ordered after the completion and parameter info sinks and acts only after a change, never
 * before one.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Utility;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;
using GarbeNix.SqlEditor.Categorization;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.IntelliPrompt.ParameterInfo;
using GarbeNix.SqlEditor.Tokenization;

namespace GarbeNix.SqlEditor.EditorServices
{
    /// <summary>
    /// Corrects keyword case on the fly.
    /// </summary>
    internal class SqlAutoCaseCorrector : IEditorDocumentTextChangeEventSink
    {
        #region Implementation of IEditorDocumentTextChangeEventSink

        public void NotifyDocumentTextChanged(SyntaxEditor editor, EditorSnapshotChangedEventArgs e)
        {
            if (editor == null)
            {
                throw new ArgumentNullException("editor");
            }

            if (editor.IntelliPrompt.Sessions.OfType<ICompletionSession>().Any(x => x.IsOpen))
            {
                return;
            }

            editor.GetEditor()?.Attempt(() => HandleAutoCaseCorrection(editor), "auto-correcting case");
        }

        private static void HandleAutoCaseCorrection(SyntaxEditor editor)
        {
            var reader = editor.ActiveView.GetReader();

            // Reads the single character before the caret; correction starts only when that
            // character is whitespace, such as the space after "select".
            var typedText = editor.Document.GetSafeSubstring(new ActiproSoftware.Text.TextRange(editor.Caret.Offset - 1, editor.Caret.Offset));
            if (string.IsNullOrEmpty(typedText) || !char.IsWhiteSpace(typedText[0]))
            {
                return;
            }

            // The walk passes over words that don't qualify, so in "SELECT foo " it stops at
            // "SELECT", which is already upper case and left alone.
            var currentToken = InterestingTokenStream.ReadReverse(reader);
            while (currentToken != null)
            {
                if (TokenCategorizer.IsAutoUppercaseWord(currentToken))
                {
                    break;
                }

                currentToken = InterestingTokenStream.ReadReverse(reader);
            }

            if (currentToken != null)
            {
                var originalText = editor.Document.GetSafeSubstring(currentToken.TextRange);
                var upperText = originalText.ToUpperInvariant();

                // The replacement has the same length, and the caret offset is saved and restored
                // so typing continues in place. Example: "select " becomes "SELECT " with the
                // caret still after the space.
                if (originalText != upperText)
                {
                    var caretOffset = editor.Caret.Offset;
                    editor.Document.ReplaceText(TextChangeTypes.AutoFormat, currentToken.TextRange, upperText);
                    editor.Caret.Offset = caretOffset;
                }
            }
        }

        /// <summary>
        /// Nothing happens before a change; correction only reacts to completed edits.
        /// </summary>
        public void NotifyDocumentTextChanging(SyntaxEditor editor, EditorSnapshotChangingEventArgs e)
        {
        }

        #endregion

        #region Implementation of IKeyedObject

        public string Key { get { return "GarbeNix.SqlAutoCaseCorrector"; } }

        #endregion

        #region Implementation of IOrderable

        public IEnumerable<Ordering> Orderings
        {
            get
            {
                return new[]
                    {
                        new Ordering("GarbeNix.SqlCompletion", OrderPlacement.After),
                        new Ordering(SqlParameterInfoProvider.KeyString, OrderPlacement.After),
                    };
            }
        }

        #endregion
    }
}
