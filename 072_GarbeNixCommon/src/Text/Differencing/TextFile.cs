/*
 * Splits text into lines, each wrapped as a TextLine, so differencing code can count them and
 * fetch them by index through IDiffList. The lines are read once in the constructor and never
 * change afterwards.
 */
using System.Collections.Generic;
using System.IO;

namespace GarbeNix.Common.Text.Differencing
{
    public class TextFile : IDiffList
    {
        private readonly List<TextLine> _textLines = new List<TextLine>();

        public TextFile(string text)
        {
            // Null or empty text yields zero lines rather than one empty line.
            if (string.IsNullOrEmpty(text))
            {
                return;
            }

            using (StringReader reader = new StringReader(text))
            {
                string readString;
                // ReadLine strips \r\n, \n or \r terminators, and a trailing terminator adds no
                // empty line, so "a\nb\n" gives two lines.
                while ((readString = reader.ReadLine()) != null)
                {
                    TextLine textLine = new TextLine(readString);
                    _textLines.Add(textLine);
                }
            }
        }

        public int Count()
        {
            return _textLines.Count;
        }

        public ITextLine GetByIndex(int index)
        {
            // An index outside 0..Count()-1 throws.
            return _textLines[index];
        }
    }
}
