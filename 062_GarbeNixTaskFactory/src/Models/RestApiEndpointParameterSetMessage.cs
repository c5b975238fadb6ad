/*
 * Bundles a list of parameters that carry values with the endpoint they belong to, so both travel
 * as one message. The constructor stores the given references through the setters without null
 * checks or copying, so later changes to the list show through.
 */
using System.Collections.Generic;
using System.Threading.Tasks;

namespace GarbeNix.TaskFactory.Models
{
    public class RestApiEndpointParameterSetMessage
    {
        private IList<RestApiParameterWithValue> _parameters;
        private IRestApiEndPoint _endpoint;

        public RestApiEndpointParameterSetMessage(IList<RestApiParameterWithValue> parameters, IRestApiEndPoint endpoint)
        {
            this.Parameters = parameters;
            this.Endpoint = endpoint;
        }

        public IList<RestApiParameterWithValue> Parameters
        {
            get { return this._parameters; }
            set { this._parameters = value; }
        }
        
        public IRestApiEndPoint Endpoint
        {
            get { return this._endpoint; }
            set { this._endpoint = value; }
        }
    }
}
