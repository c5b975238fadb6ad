/*
 * Data contract for one string key and one string value; a null key or value is left out when
 * serialized.
 */
using System.Runtime.Serialization;

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    [DataContract]
    public class KeyValuePairRequestModel
    {
        [DataMember(Name = "key", EmitDefaultValue = false)]
        public string Key { get; set; }

        [DataMember(Name = "value", EmitDefaultValue = false)]
        public string Value { get; set; }
    }
}
