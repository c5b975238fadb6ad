using System.Text;

using GarbeNix.Common.Collections.Generic;

namespace GarbeNix.SqlEditor.Refactoring
{
    ///<summary>
    /// Extracts out a lot of the repetitive processing that is done to manage a stringbuilder with indentation, alignment and 
    /// marking an emergency column location.
    ///</summary>
    public class MarkableStringBuilder
    {
        #region Fields

        /// <summary>
        /// Stack of alignment columns paired with their names; only the top entry drives
        /// indentation and can be popped.
        /// </summary>
        private readonly System.Collections.Generic.Stack<PairedEntry<int, string>> _alignmentPoints =
            new System.Collections.Generic.Stack
                <PairedEntry<int, string>>();

        private readonly System.Text.StringBuilder _stringBuilder =
            new System.Text.StringBuilder();

        /// <summary>
        /// Tracks the column after the last appended text, since StringBuilder itself knows nothing
        /// about lines.
        /// </summary>
        private int _currentColumn;

        #endregion

        #region Methods

        ///<summary>
        /// Adds text to the string builder and keeps track of the new length after appending
        ///</summary>
        public void Add(string value)
        {
            if(value == null)
            {
                return;
            }

            // If the text contains a newline, the column restarts at the characters after the last
            // one. For "ab\ncd" the column becomes 5 - 3 = 2.
            var index = value.LastIndexOf('\n');
            if(index >= 0)
            {
                _currentColumn = value.Length - (index + 1);
                if(_currentColumn < 0)
                {
                    _currentColumn = 0;
                }
            }
            else
            {
                _currentColumn += value.Length;
            }

            _stringBuilder.Append(value);
        }

        ///<summary>
        /// Adds a new line and also keeps track of the new current position and indents it to the current alignment point
        /// if it has any positions to align to in the context of the string builder.
        ///</summary>
        public void NewLineAndIndent()
        {
            // The new column comes from the most recent alignment point, so nested points indent
            // to the innermost one.
            _stringBuilder.AppendLine();
            if(_alignmentPoints.Count > 0)
            {
                _currentColumn = _alignmentPoints.Peek()
                                                 .Entry;
                _stringBuilder.Append(new string(' ', _currentColumn));
            }
            else
            {
                _currentColumn = 0;
            }
        }

        ///<summary>
        /// Marks an alignment point on the current line
        ///</summary>
        ///<param name="pointName">Name of the alignment point so we can check and remove it later.</param>
        public void MarkAlignmentPoint(string pointName)
        {
            // Records the current column, so text added before this call decides where later lines
            // align.
            _alignmentPoints.Push(new PairedEntry<int, string>(_currentColumn, pointName));
        }

        ///<summary>
        /// Peeks at the string builder's alignment points to see if the passed in alignment point exists as the latest alignment point.
        ///</summary>
        ///<param name="pointName">Name of the point to check for</param>
        ///<returns><see langword="true"/> if the named point is the latest point added to the string builder.</returns>
        public bool PeekAlignmentPoint(string pointName)
        {
            if(_alignmentPoints.Count > 0 && _alignmentPoints.Peek()
                                                             .AssociatedEntry == pointName)
            {
                return true;
            }

            return false;
        }

        ///<summary>
        /// Removes the alignment point based on name.
        ///</summary>
        public void PopAlignmentPoint(string pointName)
        {
            // A name that is not on top is ignored rather than searched for, so points must be
            // popped in reverse order of marking.
            if(_alignmentPoints.Count > 0 && _alignmentPoints.Peek()
                                                             .AssociatedEntry == pointName)
            {
                _alignmentPoints.Pop();
            }
        }

        public override string ToString()
        {
            return _stringBuilder.ToString();
        }

        #endregion

        #region Properties

        ///<summary>
        /// Gets or sets the length of the string builder exposing the StringBuilder property
        ///</summary>
        public int Length
        {
            get
            {
                return _stringBuilder.Length;
            }
            // Setting a shorter length truncates the text but leaves the tracked column unchanged.
            set
            {
                _stringBuilder.Length = value;
            }
        }

        #endregion
    }
}
