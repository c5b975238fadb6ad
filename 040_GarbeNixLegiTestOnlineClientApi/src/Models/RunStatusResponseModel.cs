using System.Runtime.Serialization;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    /// <summary>
    /// Model for run status.
    /// </summary>
    [DataContract]
    public class RunStatusResponseModel
    {
        #region Members

        /// <summary>
        /// Gets or sets the number of tests.
        /// </summary>
        [DataMember(Name = "numberOfTests", EmitDefaultValue = false)]
        public long NumberOfTests { get; set; }

        /// <summary>
        /// Gets or sets the number of passed.
        /// </summary>
        [DataMember(Name = "passed", EmitDefaultValue = false)]
        public long Passed { get; set; }

        /// <summary>
        /// Gets or sets the number of failed.
        /// </summary>
        [DataMember(Name = "failed", EmitDefaultValue = false)]
        public long Failed { get; set; }

        /// <summary>
        /// Gets or sets the number of skipped.
        /// </summary>
        [DataMember(Name = "skipped", EmitDefaultValue = false)]
        public long Skipped { get; set; }

        /// <summary>
        /// Gets or sets the number of inconclusive.
        /// </summary>
        [DataMember(Name = "inconclusive", EmitDefaultValue = false)]
        public long Inconclusive { get; set; }

        /// <summary>
        /// Gets or sets the number of suppressed.
        /// </summary>
        [DataMember(Name = "suppressed", EmitDefaultValue = false)]
        public long Suppressed { get; set; }

        /// <summary>
        /// Gets or sets the worst status.
        /// </summary>
        [DataMember(Name = "worstStatus")]
        public TestObjectStatus WorstStatus { get; set; }

        #endregion
    }
}
