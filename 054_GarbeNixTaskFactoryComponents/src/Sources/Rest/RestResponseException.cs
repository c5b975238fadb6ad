using System;

namespace GarbeNix.TaskFactory.Components.Sources.Rest
{
    /// <summary>
    /// Exception thrown when an error is found in the response from a Rest API call. 
    /// </summary>
    public class RestResponseException : Exception
    {
        /// <summary>
        /// Creates a new instance of the <see cref="RestResponseException"/> class. 
        /// </summary>
        public RestResponseException(string message) : base(message)

        {
        }
    }
}
