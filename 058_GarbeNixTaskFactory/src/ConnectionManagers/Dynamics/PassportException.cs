/*
 * A sealed, serializable exception that can carry an integer code alongside its message and an
 * optional inner exception.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    using System;
    using System.Runtime.Serialization;

    [Serializable]
    public sealed class PassportException : Exception
    {
        /// <summary>
        /// Stays zero unless one of the constructors that take a code is used.
        /// </summary>
        private int _code;

        public PassportException()
        {
        }

        public PassportException(string message) : base(message)
        {
        }

        private PassportException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        public PassportException(string message, Exception innerException) : base(message, innerException)
        {
        }

        public PassportException(string message, int code) : base(message)
        {
            this._code = code;
        }

        public PassportException(string message, Exception innerException, int code) : base(message, innerException)
        {
            this._code = code;
        }

        /// <summary>
        /// Read-only; the value is fixed when the exception is constructed.
        /// </summary>
        public int Code
        {
            get
            {
                return this._code;
            }
        }
    }
}
