/*
 * Queued edit that deletes its range when applied; it carries no text, and a null change throws.
 */
using System;
using ActiproSoftware.Text;

namespace GarbeNix.SqlEditor.Refactoring.ChangeHandling
{
    internal class DeleteTextChangeEntry : TextChangeEntry
    {
        public DeleteTextChangeEntry(TextRange range)
            : base(range, null) { }

        public override void ApplyTo(ITextChange change)
        {
            if(change == null)
            {
                throw new ArgumentNullException("change");
            }

            change.DeleteText(Range);
        }
    }
}
