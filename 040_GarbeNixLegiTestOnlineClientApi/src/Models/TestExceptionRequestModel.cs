/*
 * Data contract describing a thrown exception by its message, stack trace, source location and
 * time.
 */
using System;
using System.Runtime.Serialization;

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    [DataContract]
    public class TestExceptionRequestModel
    {
        [DataMember(Name = "exceptionMessage", EmitDefaultValue = false)]
        public string ExceptionMessage { get; set; }

        [DataMember(Name = "stackTrace", EmitDefaultValue = false)]
        public string StackTrace { get; set; }

        [DataMember(Name = "sourceLocation", EmitDefaultValue = false)]
        public string SourceLocation { get; set; }

        /// <summary>
        /// A default DateTime counts as a default value, so an unset Timestamp is omitted from the
        /// output.
        /// </summary>
        [DataMember(Name = "timestamp", EmitDefaultValue = false)]
        public DateTime Timestamp { get; set; }
    }
}
