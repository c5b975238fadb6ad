/*
 * Defines a serializable exception derived straight from Exception, not ExcelException.
 */
namespace GarbeNix.TaskFactory.Components.Sources.Excel.Exceptions
{
    using System;

    [Serializable]
    public class RangeNotFoundException : Exception
    {
        public RangeNotFoundException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Keeps the causing exception as the inner exception.
        /// </summary>
        public RangeNotFoundException(string message, Exception innerException)
            : base(message, innerException)
        {
        }
    }
}
