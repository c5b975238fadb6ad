/*
 * Data contract for an assert outcome on a run: expected and actual results as bytes with their
 * type names, a pass flag and a time.
 */
using System;
using System.Runtime.Serialization;

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    [DataContract]
    public class TestObjectRunAssertRequestModel
    {
        [DataMember(Name = "actualObjectType", EmitDefaultValue = false)]
        public string ActualObjectType { get; set; }

        [DataMember(Name = "actualResult", EmitDefaultValue = false)]
        public byte[] ActualResult { get; set; }

        [DataMember(Name = "expectedObjectType", EmitDefaultValue = false)]
        public string ExpectedObjectType { get; set; }

        [DataMember(Name = "expectedResult", EmitDefaultValue = false)]
        public byte[] ExpectedResult { get; set; }

        [DataMember(Name = "pass", EmitDefaultValue = false)]
        public bool Pass { get; set; }

        [DataMember(Name = "timestamp", EmitDefaultValue = false)]
        public DateTime Timestamp { get; set; }

        /// <summary>
        /// Name lacks EmitDefaultValue, so it is always written, as null if unset, while a false
        /// Pass above is dropped.
        /// </summary>
        [DataMember(Name = "name")]
        public string Name { get; set; }
    }
}
