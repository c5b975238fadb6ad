/*
 * Holds the paging settings of one endpoint. The three strings are null when their attributes are
 * absent, and IsPagingTokenUrl defaults to false.
 */
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using GarbeNix.Common.Rest;
using GarbeNix.TaskFactory.Extensions;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.Models
{
    public class RestApiPaging
    {
        public string PagingToken { get; set; }
        public string IsFinishedPagingValue { get; set; }
        public string PagingQueryStringValue { get; set; }
        public bool IsPagingTokenUrl { get; set; }
    }
}
