/*
 * An exception subclass whose single constructor passes its message straight to Exception.
 */
using System;

namespace GarbeNix.TaskFactory.Components.Sources.Excel.Exceptions
{
    public class ExcelException : Exception
    {
        public ExcelException(string message) : base(message)
        {
        }
    }
}
