/*
 * Exception that passes its message to the base Exception and adds nothing else.
 */
using System;

namespace GarbeNix.TaskFactory
{
    public class UnexpectedColumnTypeException : Exception
    {
        public UnexpectedColumnTypeException(string message) : base(message) { }
    }
}
