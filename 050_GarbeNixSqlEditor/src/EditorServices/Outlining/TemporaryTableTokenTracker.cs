/*
 * A token tracker that keeps a tracked range only while its translated text still starts with "#"
 * or "[#".
 */
using System;
using ActiproSoftware.Text;

namespace GarbeNix.SqlEditor.EditorServices.Outlining
{
    internal class TemporaryTableTokenTracker : TokenTracker
    {
        protected override bool IsTokenStillValid(TextSnapshotRange oldRange, TextSnapshotRange newRange)
        {
            // Only the new range is inspected; the old range is ignored. The text is read with
            // CRLF line terminators.
            string text = newRange.GetText(LineTerminator.CarriageReturnNewline);
            return text.StartsWith("#", StringComparison.Ordinal) || text.StartsWith("[#", StringComparison.Ordinal);
        }
    }
}
