/*
 * Request body for uploading a set of assemblies: one container with a list of items, each
 * carrying the raw assembly bytes plus its name, version, publish date and entry-point flag.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    [DataContract]
    public class AssemblySetRequestModel
    {
        [DataMember(Name = "assemblyItems", EmitDefaultValue = false)]
        public List<AssemblySetItemRequestModel> AssemblyItems { get; set; }
    }

    [DataContract]
    public class AssemblySetItemRequestModel
    {
        [DataMember(Name = "content", EmitDefaultValue = false)]
        public byte[] Content { get; set; }

        /// <summary>
        /// Because EmitDefaultValue is false, a false flag may be missing from the JSON entirely,
        /// so a missing value has to be read as false.
        /// </summary>
        [DataMember(Name = "isEntryPoint", EmitDefaultValue = false)]
        public bool IsEntryPoint { get; set; }

        [DataMember(Name = "name", EmitDefaultValue = false)]
        public string Name { get; set; }

        [DataMember(Name = "assemblyVersion", EmitDefaultValue = false)]
        public string AssemblyVersion { get; set; }

        [DataMember(Name = "lastPublishedDate", EmitDefaultValue = false)]
        public System.DateTime LastPublishedDate { get; set; }
    }
}
