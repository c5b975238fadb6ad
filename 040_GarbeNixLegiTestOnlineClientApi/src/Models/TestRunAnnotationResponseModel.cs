using System.Runtime.Serialization;

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    /// <summary>
    /// Model for run annotations.
    /// </summary>
    [DataContract]
    public class TestRunAnnotationResponseModel
    {
        #region Members

        /// <summary>
        /// Gets or sets the ID.
        /// </summary>
        [DataMember(Name = "id", EmitDefaultValue = false)]
        public long Id { get; set; }

        /// <summary>
        /// Gets or sets the run ID.
        /// </summary>
        [DataMember(Name = "runId", EmitDefaultValue = false)]
        public long RunId { get; set; }

        /// <summary>
        /// Gets or sets the message.
        /// </summary>
        [DataMember(Name = "message", EmitDefaultValue = false)]
        public string Message { get; set; }

        /// <summary>
        /// Gets or sets the type.
        /// </summary>
        [DataMember(Name = "type", EmitDefaultValue = false)]
        public AnnotationTypeResponseModel Type { get; set; }

        #endregion
    }
}
