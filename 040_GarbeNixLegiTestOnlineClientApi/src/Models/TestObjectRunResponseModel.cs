using System;
using System.Runtime.Serialization;

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    /// <summary>
    /// Model for object runs.
    /// </summary>
    [DataContract]
    public class TestObjectRunResponseModel
    {
        #region Members

        /// <summary>
        /// Gets or sets the object ID.
        /// </summary>
        [DataMember(Name = "objectId", EmitDefaultValue = false)]
        public long ObjectId { get; set; }

        /// <summary>
        /// Gets or sets the object GUID.
        /// </summary>
        [DataMember(Name = "objectGuid", EmitDefaultValue = false)]
        public Guid ObjectGuid { get; set; }

        /// <summary>
        /// Gets or sets the run ID.
        /// </summary>
        [DataMember(Name = "runId", EmitDefaultValue = false)]
        public long RunId { get; set; }

        #endregion
    }
}
