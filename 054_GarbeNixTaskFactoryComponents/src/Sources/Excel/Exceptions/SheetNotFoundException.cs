namespace GarbeNix.TaskFactory.Components.Sources.Excel.Exceptions
{
    using System;

    /// <summary>
    /// Exception that is raised when no sheet is found in the Excel file.
    /// </summary>
    [Serializable]
    public class SheetNotFoundException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SheetNotFoundException" /> class.
        /// </summary>
        /// <param name="message">The message.</param>
        public SheetNotFoundException(string message)
            : base(message)
        {
        }
    }
}
