/*
 * Records, at one moment, the editor view, the caret token's range on the current snapshot, its
 * word type, the caret offset, an object noun and a refactoring type. Its properties are set only
 * in the constructor.
 */
using System;
using ActiproSoftware.Text;
using ActiproSoftware.Windows.Controls.SyntaxEditor;
using GarbeNix.SqlEditor.EditorServices;
using GarbeNix.SqlEditor.Refactoring;
using GarbeNix.SqlEditor.Tokenization;

namespace GarbeNix.SqlEditor.IntelliPrompt.SmartTag
{
    internal class SmartTagWatchToken
    {
        public SmartTagWatchToken(ISqlEditor editor, RecursiveTokenStore caretToken, string objectNoun, RefactoringType refactoringType)
        {
            View = editor.ActiveView;
            // Tying the range to CurrentSnapshot fixes which version of the text its offsets refer
            // to.
            Range = new TextSnapshotRange(editor.CurrentSnapshot, caretToken.Range);
            WordType = caretToken.WordType;
            ObjectNoun = objectNoun;
            RefactoringType = refactoringType;

            CaretOffset = editor.CaretOffset;
        }

        public int CaretOffset { get; private set; }
        public TokenWordType WordType { get; private set; }
        public IEditorView View { get; private set; }
        public TextSnapshotRange Range { get; private set; }
        public string ObjectNoun { get; private set; }
        public RefactoringType RefactoringType { get; private set; }
    }
}
