/*
 * Event data for a web service result: two message strings, error and overwrite flags, and an
 * untyped UserState object.
 */
using System;

namespace GarbeNix.UI.Sql.EventArguments
{
    public class WebServiceResultEventArgs : EventArgs
    {
        public string ErrorMessage { get; set; }
        public string ExceptionMessage { get; set; }
        public bool IsErrorPresent { get; set; }
        public bool IsOverwriteRequested { get; set; }
        public object UserState { get; set; }
    }
}
