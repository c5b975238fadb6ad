using System;
using System.Runtime.Serialization;

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    /// <summary>
    /// Model for covered method.
    /// </summary>
    [DataContract]
    public class CoveredItemRequestModel
    {
        #region Members

        /// <summary>
        /// Gets or sets the context ID.
        /// </summary>
        [DataMember(Name = "contextId", EmitDefaultValue = false)]
        public Guid ContextId { get; set; }

        /// <summary>
        /// Gets or sets the path.
        /// </summary>
        [DataMember(Name = "path", EmitDefaultValue = false)]
        public string Path { get; set; }

        #endregion
    }
}
