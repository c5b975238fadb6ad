/*
 * Keeps a tracked token valid after an edit only while its translated range has the same length
 * and the same text ignoring case, so "begin" turning into "BEGIN" still counts.
 */
using System;
using ActiproSoftware.Text;

namespace GarbeNix.SqlEditor.EditorServices.Outlining
{
    internal class ReservedWordTokenTracker : TokenTracker
    {
        protected override bool IsTokenStillValid(TextSnapshotRange oldRange, TextSnapshotRange newRange)
        {
            if (oldRange.Length != newRange.Length)
            {
                return false;
            }

            return string.Equals(oldRange.GetText(), newRange.GetText(), StringComparison.OrdinalIgnoreCase);
        }
    }
}
