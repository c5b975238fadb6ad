/*
 * Queued edit that replaces its range with its text when applied; a null change throws
 * ArgumentNullException.
 */
using System;
using ActiproSoftware.Text;

namespace GarbeNix.SqlEditor.Refactoring.ChangeHandling
{
    internal class ReplaceTextChangeEntry : TextChangeEntry
    {
        public ReplaceTextChangeEntry(TextRange range, string text)
            : base(range, text) { }

        public override void ApplyTo(ITextChange change)
        {
            if (change == null)
            {
                throw new ArgumentNullException("change");
            }

            change.ReplaceText(Range, Text);
        }
    }
}
