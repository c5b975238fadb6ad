/*
 * Data contracts for annotation types and annotations as the service returns them in JSON. An
 * annotation embeds its whole type object rather than a type id. Each DataMember fixes the JSON
 * member name. With EmitDefaultValue false, a contract-aware serializer leaves out a member that
 * holds its default, such as an Id of 0 or a null Message.
 */
using System.Runtime.Serialization;

// ReSharper disable InconsistentNaming

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    [DataContract]
    public class AnnotationTypeResponseModel
    {
        [DataMember(Name = "id", EmitDefaultValue = false)]
        public long Id { get; set; }

        [DataMember(Name = "typeName", EmitDefaultValue = false)]
        public string TypeName { get; set; }

        [DataMember(Name = "description", EmitDefaultValue = false)]
        public string Description { get; set; }
    }

    [DataContract]
    public class AnnotationResponseModel
    {
        [DataMember(Name = "id", EmitDefaultValue = false)]
        public long Id { get; set; }

        [DataMember(Name = "runId", EmitDefaultValue = false)]
        public long RunId { get; set; }

        [DataMember(Name = "message", EmitDefaultValue = false)]
        public string Message { get; set; }

        [DataMember(Name = "type", EmitDefaultValue = false)]
        public AnnotationTypeResponseModel Type { get; set; }
    }
}
