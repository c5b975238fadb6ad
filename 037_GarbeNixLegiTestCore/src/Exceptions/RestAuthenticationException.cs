/*
 * Serializable exception with the standard constructors, including the protected SerializationInfo
 * one that lets runtime serialization rebuild it; it adds no members beyond Exception.
 */
using System;
using System.Runtime.Serialization;

namespace GarbeNix.LegiTest.Core.Exceptions
{
    [Serializable]
    public class RestAuthenticationException : Exception
    {
        public RestAuthenticationException() { }
        public RestAuthenticationException(string message) : base(message) { }
        public RestAuthenticationException(string message, Exception ex) : base(message, ex) { }
        protected RestAuthenticationException(SerializationInfo info, StreamingContext context) : base(info, context) { }
    }
}
