using System;

namespace GarbeNix.Common.Text.Differencing
{
    /// <summary>
    /// One line of a <see cref="TextFile"/>; two lines compare equal when their text is the same.
    /// </summary>
    public class TextLine : ITextLine
    {
        public TextLine(string line)
        {
            Line = line ?? string.Empty;
        }

        public string Line { get; private set; }

        public int CompareTo(object obj)
        {
            var other = obj as ITextLine;
            if (other == null)
            {
                return 1;
            }

            return string.CompareOrdinal(Line, other.Line);
        }
    }
}
