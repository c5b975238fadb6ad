/*
 * Extends the base REST endpoint with four settings that MarketoRestApiConfiguration reads from
 * endpoint XML attributes: a describe endpoint, its JSON root, a field-name map and a paging-token
 * flag.
 */
using System.Collections.Generic;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.Components.UI.Sources.Marketo.Models
{
    public class MarketoApiEndPoint : RestApiEndPoint
    {
        public MarketoApiEndPoint(string name, string url, string rootJsonPath, string apiHelpUrl) : base(name, url, rootJsonPath, apiHelpUrl)
        {
        }

        public string DescribeEndPoint { get; set; }
        
        public string DescribeEndPointRootJson { get; set; }

        public Dictionary<string, string> DescribeEndPointFields { get; set; }

        public bool UsesPagingToken { get; set; }
    }
}
