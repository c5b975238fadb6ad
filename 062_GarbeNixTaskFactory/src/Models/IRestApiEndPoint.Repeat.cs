/*
 * Describes one REST endpoint: URL, HTTP method, post body, parameters, headers, paging, return
 * format, XML namespaces, authentication results and output columns.
 */
using System.Collections.Generic;
using GarbeNix.Common.Rest;

namespace GarbeNix.TaskFactory.Models
{
    public interface IRestApiEndPoint
    {
        /// <summary>
        /// Name, RootJsonPath and ApiHelpUrl have getters only; the other members can also be set.
        /// </summary>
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
