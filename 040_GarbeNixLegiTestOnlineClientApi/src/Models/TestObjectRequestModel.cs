/*
 * Data contract for sending a test object's identity, its place in the hierarchy, its kind and
 * step type, its test count and its trash flag.
 */
using System;
using System.Runtime.Serialization;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    [DataContract]
    public class TestObjectRequestModel
    {
        /// <summary>
        /// With EmitDefaultValue false, an empty Guid Id, a null ParentId or an enum at its zero
        /// value is left out of the output.
        /// </summary>
        [DataMember(Name = "id", EmitDefaultValue = false)]
        public Guid Id { get; set; }

        [DataMember(Name = "parentId", EmitDefaultValue = false)]
        public Guid? ParentId { get; set; }

        [DataMember(Name = "name", EmitDefaultValue = false)]
        public string Name { get; set; }

        [DataMember(Name = "objectType", EmitDefaultValue = false)]
        public TestObjectType ObjectType { get; set; }

        [DataMember(Name = "stepType", EmitDefaultValue = false)]
        public TestStepType StepType { get; set; }

        [DataMember(Name = "numberOfTestsAvailable", EmitDefaultValue = false)]
        public long NumberOfTestsAvailable { get; set; }

        [DataMember(Name = "isTrash", EmitDefaultValue = false)]
        public bool IsTrash { get; set; }
    }
}
