using System;
using System.Runtime.Serialization;

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    /// <summary>
    /// Model for run exceptions.
    /// </summary>
    [DataContract]
    public class TestRunExceptionRequestModel
    {
        #region Members

        /// <summary>
        /// Gets or sets the ID.
        /// </summary>
        [DataMember(Name = "id", EmitDefaultValue = false)]
        public long Id { get; set; }

        /// <summary>
        /// Gets or sets the test object run ID.
        /// </summary>
        [DataMember(Name = "testObjectRunId", EmitDefaultValue = false)]
        public long TestObjectRunId { get; set; }

        /// <summary>
        /// Gets or sets the exception message.
        /// </summary>
        [DataMember(Name = "exceptionMessage", EmitDefaultValue = false)]
        public string ExceptionMessage { get; set; }

        /// <summary>
        /// Gets or sets the stack trace.
        /// </summary>
        [DataMember(Name = "stackTrace", EmitDefaultValue = false)]
        public string StackTrace { get; set; }

        /// <summary>
        /// Gets or sets the source location.
        /// </summary>
        [DataMember(Name = "sourceLocation", EmitDefaultValue = false)]
        public string SourceLocation { get; set; }

        /// <summary>
        /// Gets or sets the timestamp.
        /// </summary>
        [DataMember(Name = "timestamp", EmitDefaultValue = false)]
        public DateTime Timestamp { get; set; }

        #endregion
    }
}
