using System.Collections.Generic;

namespace GarbeNix.TaskFactory.Models
{
    /// <summary>
    /// Simply used to communicate to the down stream controls that the parameters
    /// and values have changed
    /// </summary>
    public class RestApiEndpointParameterSetMessage
    {
        public IList<RestApiParameterWithValue> Parameters { get; set; }
        public IRestApiEndPoint Endpoint { get; set; }

        /// <summary>
        /// Lists and endpoint are stored as passed, with no null checks.
        /// </summary>
        public RestApiEndpointParameterSetMessage(IList<RestApiParameterWithValue> parameters, IRestApiEndPoint endpoint)
        {
            Parameters = parameters;
            Endpoint = endpoint;
        }

    }
}
