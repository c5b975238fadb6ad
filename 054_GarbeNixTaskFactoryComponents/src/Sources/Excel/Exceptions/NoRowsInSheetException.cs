namespace GarbeNix.TaskFactory.Components.Sources.Excel.Exceptions
{
    using System;

    /// <summary>
    /// Exception that is raised when no rows in the sheet 
    /// </summary>
    [Serializable]
    public class NoRowsInSheetException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="NoRowsInSheetException" /> class.
        /// </summary>
        /// <param name="message">The message.</param>
        public NoRowsInSheetException(string message)
            : base(message)
        {
        }
    }
}
