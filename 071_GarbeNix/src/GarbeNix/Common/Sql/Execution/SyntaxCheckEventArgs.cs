/*
 * Event data carrying a list of SQL execution errors, kept as the same list passed in.
 */
namespace GarbeNix.Common.Sql.Execution
{
	using System;
	using System.Collections.Generic;

	public class SyntaxCheckEventArgs : EventArgs
	{
		public SyntaxCheckEventArgs(IList<SqlExecutionError> errors)
		{
			Errors = errors;
		}

		public IList<SqlExecutionError> Errors { get; private set; }
	}
}
