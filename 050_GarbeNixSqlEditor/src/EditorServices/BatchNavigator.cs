/*
 * Moves the caret between GO-separated batches by scanning lexer tokens from the caret, forward to
 * the next GO or backward to the GO before the current batch. Both directions end in one helper
 * that reads on to the next line break, so the caret lands at the start of the line after the
 * separator.
 */
using ActiproSoftware.Text;
using ActiproSoftware.Text.Lexing;

namespace GarbeNix.SqlEditor.EditorServices
{
    internal static class BatchNavigator
    {
        public static void NextBatch(ISqlEditor editor)
        {
            ITextSnapshotReader ts = editor.CurrentSnapshot.GetReader(editor.CaretOffset);
            // Stops at the first GO token or at the end of the snapshot; the helper then keeps
            // reading from wherever this loop leaves the reader.
            for (IToken token = ts.ReadToken(); token != null && !ts.IsAtSnapshotEnd; token = ts.ReadToken())
            {
                if (token.Id == (int)SqlKeyword.Go)
                    break;
            }
            _positionCursorAfterNextLineBreak(editor, ts);
        }

        public static void PreviousBatch(ISqlEditor editor)
        {
            ITextSnapshotReader ts = editor.CurrentSnapshot.GetReader(editor.CaretOffset);
            int endOffset = -1;
            IToken token = ts.ReadTokenReverse();
            var numTokens = 0;
            while (token != null)
            {
                ++numTokens;
                // two "go" statements END-TO-END intentionally skipped
                if (numTokens > 2)
                {
                    if (token.Id == (int)SqlKeyword.Go)
                        break;
                }
                endOffset = token.StartOffset;
                token = ts.ReadTokenReverse();
            }
            // endOffset is -1 when nothing precedes the caret and 0 when the scan ran back to a
            // token at the document start; both cases put the caret at offset 0.
            if (endOffset > 0)
            {
                _positionCursorAfterNextLineBreak(editor, ts);
            }
            else
            {
                editor.CaretOffset = 0;
            }
        }

        private static void _positionCursorAfterNextLineBreak(ISqlEditor editor, ITextSnapshotReader ts)
        {
            // A zero-length GO just doesn't work to set the offset,
            // so scan past to the beginning of the next line.
            IToken t = ts.ReadToken();
            // When no token follows, the caret is left where it was.
            if (t != null)
            {
                int endOffset = t.EndOffset;
                for (; t != null && !ts.IsAtSnapshotEnd; t = ts.ReadToken())
                {
                    endOffset = t.EndOffset;
                    if (t.Id == (int)SqlKeyword.LineBreak)
                        break;
                }
                editor.CaretOffset = endOffset;
            }
        }
    }
}
