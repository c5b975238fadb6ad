/*
 * Wraps one page of results of any reference type with its links and the total count across all
 * pages. Unlike most models here, no member leaves out default values.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace GarbeNix.LegiTest.Online.ClientApi.Models
{
    [DataContract]
    public class PagedResultsResponseModel<T>
        where T : class
    {
        [DataMember(Name = "totalResultCount")]
        public int TotalResultCount { get; set; }

        [DataMember(Name = "links")]
        public List<LinkResponseModel> Links { get; set; }

        [DataMember(Name = "data")]
        public List<T> Data { get; set; }
    }
}
