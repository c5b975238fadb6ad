/*
 * Defines a serializable, message-only exception that derives from Exception rather than from
 * ExcelException.
 */
namespace GarbeNix.TaskFactory.Components.Sources.Excel.Exceptions
{
    using System;
    
    [Serializable]
    public class SheetNotFoundException : Exception
    {
        public SheetNotFoundException(string message)
            : base(message)
        {
        }
    }
}
