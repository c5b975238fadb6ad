using System.Runtime.Serialization;

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    /// <summary>
    /// Model for run annotations.
    /// </summary>
    [DataContract]
    public class TestRunAnnotationRequestModel
    {
        #region Members

        /// <summary>
        /// Gets or sets the message.
        /// </summary>
        [DataMember(Name = "message", EmitDefaultValue = false)]
        public string Message { get; set; }

        /// <summary>
        /// Gets or sets the message type name.
        /// </summary>
        [DataMember(Name = "messageTypeName", EmitDefaultValue = false)]
        public string MessageTypeName { get; set; }

        /// <summary>
        /// Gets or sets the message type description.
        /// </summary>
        [DataMember(Name = "messageTypeDescription", EmitDefaultValue = false)]
        public string MessageTypeDescription { get; set; }

        #endregion
    }
}
