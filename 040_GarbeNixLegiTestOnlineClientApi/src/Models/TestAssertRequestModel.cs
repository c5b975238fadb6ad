using System;
using System.Runtime.Serialization;

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    /// <summary>
    /// Model for reporting a test assert.
    /// </summary>
    [DataContract]
    public class TestAssertRequestModel
    {
        #region Members

        /// <summary>
        /// Gets or sets the actual object type.
        /// </summary>
        [DataMember(Name = "actualObjectType", EmitDefaultValue = false)]
        public string ActualObjectType { get; set; }

        /// <summary>
        /// Gets or sets the actual result.
        /// </summary>
        [DataMember(Name = "actualResult", EmitDefaultValue = false)]
        public byte[] ActualResult { get; set; }

        /// <summary>
        /// Gets or sets the expected object type.
        /// </summary>
        [DataMember(Name = "expectedObjectType", EmitDefaultValue = false)]
        public string ExpectedObjectType { get; set; }

        /// <summary>
        /// Gets or sets the expected result.
        /// </summary>
        [DataMember(Name = "expectedResult", EmitDefaultValue = false)]
        public byte[] ExpectedResult { get; set; }

        /// <summary>
        /// Gets or sets the pass.
        /// </summary>
        [DataMember(Name = "pass", EmitDefaultValue = false)]
        public bool Pass { get; set; }

        /// <summary>
        /// Gets or sets the timestamp.
        /// </summary>
        [DataMember(Name = "timestamp", EmitDefaultValue = false)]
        public DateTime Timestamp { get; set; }

        #endregion
    }
}
