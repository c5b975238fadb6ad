/*
 * Defines the contract for one REST endpoint description: request settings (URL, HTTP method, post
 * body, headers, paging, parameters) and result settings (root JSON path, return format, output
 * columns, XML namespaces, authentication results). Name, RootJsonPath and ApiHelpUrl are
 * read-only, and every other member can be replaced.
 */
using System.Collections.Generic;
using System.Threading.Tasks;
using GarbeNix.Common.Rest;

namespace GarbeNix.TaskFactory.Models
{
    public interface IRestApiEndPoint
    {
        string Name { get; }
        string Url { get; set; }
        List<RestApiEndPointParameter> Parameters { get; set; }
        List<OutputColumn> OutputColumns { get; set; }
        string RootJsonPath { get; }
        string ApiHelpUrl { get; }
        string PostBody { get; set; }
        WebRequestMethod HttpMethod { get; set; }
        ApiReturnFormat ReturnType { get; set; }
        RestApiPaging Paging { get; set; }
        List<RestApiHeader> Headers { get; set; }
        List<RestApiXmlNamespace> XmlNamespaces { get; set; }
        List<RestApiAuthenticationResult> AuthenticationResults { get; set; }
    }

}
