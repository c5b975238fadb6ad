using System;
using GarbeNix.TaskFactory.DelimitedFileReader;

namespace GarbeNix.TaskFactory.DelimitedFileReader
{
	/// <summary>
	/// EventArgs for Parse Error events
	/// </summary>
	public class DelimitedParseErrorEventArgs : EventArgs
	{
		/// <summary>
		/// Fixed at construction, so handlers cannot replace the error.
		/// </summary>
		private MalformedDelimitedException _error;
		private ParseErrorAction _action;

		/// <summary>
		/// Initialize a DelimitedParseErrorEventArgs
		/// </summary>
		/// <param name="error">The MalformedDelimitedException</param>
		/// <param name="defaultAction">the default action</param>
		public DelimitedParseErrorEventArgs(MalformedDelimitedException error, ParseErrorAction defaultAction)
		{
			_error = error;
			_action = defaultAction;
		}

		/// <summary>
		/// Gets the MalformedDelimitedException
		/// </summary>
		public MalformedDelimitedException Error
		{
			get{ return _error;}
		}

		/// <summary>
		/// gets and/or sets the action for the parse engine to take after returning from
		/// the event
		/// </summary>
		public ParseErrorAction Action
		{
			get{ return _action;}
			// With several handlers attached, the last one to set Action decides what the parser
			// does next.
			set{ _action = value;}
		}
	}
}
