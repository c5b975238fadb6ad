/*
 * Data contract for one annotation message together with the name and description of its message
 * type; each string is omitted when null.
 */
using System.Runtime.Serialization;

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    [DataContract]
    public class TestObjectRunAnnotationRequestModel
    {
        [DataMember(Name = "message", EmitDefaultValue = false)]
        public string Message { get; set; }

        [DataMember(Name = "messageTypeName", EmitDefaultValue = false)]
        public string MessageTypeName { get; set; }

        [DataMember(Name = "messageTypeDescription", EmitDefaultValue = false)]
        public string MessageTypeDescription { get; set; }
    }
}
