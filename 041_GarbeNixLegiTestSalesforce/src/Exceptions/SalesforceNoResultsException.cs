using System;
using System.Runtime.Serialization;

namespace GarbeNix.LegiTest.Salesforce.Exceptions
{
    /// <summary>
    /// Thrown when a Salesforce query returns nothing to build grid columns from.
    /// </summary>
    [Serializable]
    public class SalesforceNoResultsException : Exception
    {
        public SalesforceNoResultsException()
        {
        }

        public SalesforceNoResultsException(string message)
            : base(message)
        {
        }

        public SalesforceNoResultsException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        protected SalesforceNoResultsException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }
}
