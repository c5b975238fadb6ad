using System.Collections.Generic;
using System.Runtime.Serialization;

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    /// <summary>
    /// Model for reporting a paged test object.
    /// </summary>
    [DataContract]
    public class PagedTestObjectResponseModel
    {
        #region Members

        /// <summary>
        /// Gets or sets the list of links.
        /// </summary>
        [DataMember(Name = "links", EmitDefaultValue = false)]
        public List<LinkResponseModel> Links { get; set; }

        /// <summary>
        /// Gets or sets the page of test objects.
        /// </summary>
        [DataMember(Name = "data", EmitDefaultValue = false)]
        public List<TestObjectExtendedResponseModel> Data { get; set; }

        #endregion
    }
}
