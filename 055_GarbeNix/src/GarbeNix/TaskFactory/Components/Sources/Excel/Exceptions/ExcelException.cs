/*
 * Defines an exception that carries only a message and no inner exception.
 */
namespace GarbeNix.TaskFactory.Components.Sources.Excel.Exceptions
{
    using System;

    public class ExcelException : Exception
    {
        public ExcelException(string message)
            : base(message)
        {
        }
    }
}
