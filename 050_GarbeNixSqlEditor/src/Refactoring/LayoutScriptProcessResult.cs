/*
 * Holds the outcome of LayoutScriptProcess: the collected parse errors, which are empty on
 * success, and the laid-out script, which is empty when parse errors were found.
 */
using System.Collections.Generic;
using GarbeNix.Common.Sql.Execution;

namespace GarbeNix.SqlEditor.Refactoring
{
    internal class LayoutScriptProcessResult
    {
        private readonly IList<SqlExecutionError> _errors;
        private readonly string _script;

        public LayoutScriptProcessResult(IList<SqlExecutionError> errors, string script)
        {
            _errors = errors;
            _script = script;
        }

        public IList<SqlExecutionError> Errors
        {
            get { return _errors; }
        }

        public string Script
        {
            get { return _script; }
        }
    }
}
