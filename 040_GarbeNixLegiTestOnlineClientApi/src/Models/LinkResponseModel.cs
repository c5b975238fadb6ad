/*
 * One link returned with a response, given as a relation name, a target address and an action
 * string, each written under a lowercase JSON name.
 */
using System.Runtime.Serialization;

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    [DataContract]
    public class LinkResponseModel
    {
        [DataMember(Name = "rel", EmitDefaultValue = false)]
        public string Rel { get; set; }

        [DataMember(Name = "href", EmitDefaultValue = false)]
        public string Href { get; set; }

        [DataMember(Name = "action", EmitDefaultValue = false)]
        public string Action { get; set; }
    }
}
