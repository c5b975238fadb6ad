/*
 * Carries a malformed-input exception to parse-error handlers, together with an action that starts
 * as the caller's default and that a handler may overwrite through Action.
 */
using System;

namespace GarbeNix.TaskFactory.DelimitedFileReader
{
    public class DelimitedParseErrorEventArgs : EventArgs
    {
        private MalformedDelimitedException _error;
        private ParseErrorAction _actionTaken;

        public DelimitedParseErrorEventArgs(MalformedDelimitedException error, ParseErrorAction defaultAction)
        {
            _error = error;
            _actionTaken = defaultAction;
        }

        public MalformedDelimitedException Error
        {
            get { return _error; }
        }

        public ParseErrorAction Action
        {
            get { return _actionTaken; }
            set { _actionTaken = value; }
        }
    }
}
