/*
 * Base for queued text edits. Each holds a range and optional text and writes itself into an
 * ITextChange through ApplyTo.
 */
using System;
using ActiproSoftware.Text;

namespace GarbeNix.SqlEditor.Refactoring.ChangeHandling
{
    public abstract class TextChangeEntry
    {
        protected TextChangeEntry(TextRange range, string text)
        {
            Range = range;
            Text = text;
        }

        public abstract void ApplyTo(ITextChange change);

        public TextRange Range { get; private set; }

        protected string Text { get; private set; }
    }
}
