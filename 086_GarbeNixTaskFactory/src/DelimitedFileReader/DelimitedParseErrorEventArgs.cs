/*
 * Wraps a malformed-delimited-input error for event handlers, along with a writable action that
 * starts at the supplied default, so a handler can inspect the error and replace that action.
 */
using System;

namespace GarbeNix.TaskFactory.DelimitedFileReader
{
	public class DelimitedParseErrorEventArgs : EventArgs
	{
		public DelimitedParseErrorEventArgs(MalformedDelimitedException error, ParseErrorAction defaultAction)
		{
			_error = error;
			_action = defaultAction;
		}

		public MalformedDelimitedException Error
		{
			get { return _error; }
		}

		public ParseErrorAction Action
		{
			get { return _action; }
			set { _action = value; }
		}

		private MalformedDelimitedException _error;
		private ParseErrorAction _action;
	}
}
