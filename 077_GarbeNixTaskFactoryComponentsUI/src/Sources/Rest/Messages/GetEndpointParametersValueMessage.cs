/*
 * Carries REST endpoint parameters between view models. One message wraps an endpoint's parameters
 * so their values can be requested, and the other returns the filled-in parameters together with a
 * connection configuration.
 */
using System.Collections.Generic;
using System.Linq;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.Components.UI.Sources.Rest.Messages
{
    public class GetEndpointParametersValueMessage
    {
        public IList<RestApiParameterWithValue> Parameters { get; set; }

        public IRestApiEndPoint Endpoint { get; set; }

        /// <summary>
        /// The endpoint and its Parameters collection must not be null, since Select runs on them.
        /// Each parameter is wrapped in a new RestApiParameterWithValue, and ToList copies them
        /// into a new list.
        /// </summary>
        public GetEndpointParametersValueMessage(IRestApiEndPoint endpoint)
        {
            Parameters = endpoint.Parameters.Select(x => new RestApiParameterWithValue(x)).ToList();

            Endpoint = endpoint;
        }
    }
    public class RestApiParametersSetMessage
    {
        public IList<RestApiParameterWithValue> Parameters { get; set; }

        public RestConnectionConfiguration Configuration { get; set; }

        public RestApiParametersSetMessage(IList<RestApiParameterWithValue> parameters, RestConnectionConfiguration configuration)
        {
            Parameters = parameters;
            Configuration = configuration;
        }
    }
}
