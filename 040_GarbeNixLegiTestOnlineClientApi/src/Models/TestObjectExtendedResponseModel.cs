/*
 * Data contract for a test object node that nests its children recursively and carries its latest
 * run, tags and a count of available tests.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    [DataContract]
    public class TestObjectExtendedResponseModel
    {
        /// <summary>
        /// ParentId and UniqueId have no EmitDefaultValue setting, so a null parent or an empty
        /// Guid is still written, unlike the members below.
        /// </summary>
        [DataMember(Name = "parentId")]
        public Guid? ParentId { get; set; }

        [DataMember(Name = "uniqueId")]
        public Guid UniqueId { get; set; }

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

        /// <summary>
        /// Each child is the same type, so a whole tree serializes in one pass; a null list is
        /// omitted rather than written as empty.
        /// </summary>
        [DataMember(Name = "children", EmitDefaultValue = false)]
        public List<TestObjectExtendedResponseModel> Children { get; set; }

        [DataMember(Name = "mostRecentRun", EmitDefaultValue = false)]
        public TestRunResponseModel MostRecentRun { get; set; }

        [DataMember(Name = "tags", EmitDefaultValue = false)]
        public List<string> Tags { get; set; }
    }
}
