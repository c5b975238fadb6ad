/*
 * Queued edit that inserts text at an offset, stored as an empty range there so it sorts with
 * other entries by start offset.
 */
using System;
using ActiproSoftware.Text;

namespace GarbeNix.SqlEditor.Refactoring.ChangeHandling
{
    internal class InsertTextChangeEntry : TextChangeEntry
    {
        public InsertTextChangeEntry(int offset, string text)
            : base(new TextRange(offset), text) { }

        public override void ApplyTo(ITextChange change)
        {
            if (change == null)
            {
                throw new ArgumentNullException("change");
            }

            change.InsertText(Range.StartOffset, Text);
        }
    }
}
