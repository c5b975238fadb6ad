using System;
using System.Runtime.Serialization;

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    /// <summary>
    /// Model for reporting a test assert.
    /// </summary>
    [DataContract]
    public class TestAssertResponseModel
    {
        #region Members

        /// <summary>
        /// Gets or sets the ID.
        /// </summary>
        [DataMember(Name = "id", EmitDefaultValue = false)]
        public long Id { get; set; }

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        [DataMember(Name = "name", EmitDefaultValue = false)]
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the test object run ID.
        /// </summary>
        [DataMember(Name = "testObjectRunId", EmitDefaultValue = false)]
        public long TestObjectRunId { get; set; }

        /// <summary>
        /// Gets or sets the pass.
        /// </summary>
        [DataMember(Name = "pass", EmitDefaultValue = false)]
        public bool Pass { get; set; }

        /// <summary>
        /// Gets or sets the expected object type.
        /// </summary>
        [DataMember(Name = "expectedObjectType", EmitDefaultValue = false)]
        public string ExpectedObjectType { get; set; }

        /// <summary>
        /// Gets or sets the actual object type.
        /// </summary>
        [DataMember(Name = "actualObjectType", EmitDefaultValue = false)]
        public string ActualObjectType { get; set; }

        /// <summary>
        /// Gets or sets the expected result.
        /// </summary>
        [DataMember(Name = "expectedResult", EmitDefaultValue = false)]
        public byte[] ExpectedResult { get; set; }

        /// <summary>
        /// Gets or sets the actual result.
        /// </summary>
        [DataMember(Name = "actualResult", EmitDefaultValue = false)]
        public byte[] ActualResult { get; set; }

        /// <summary>
        /// Gets or sets the time stamp.
        /// </summary>
        [DataMember(Name = "timestamp", EmitDefaultValue = false)]
        public DateTime Timestamp { get; set; }

        #endregion
    }
}
