/*
 * Mutable carrier pairing a list of parameter values with a REST connection configuration. Neither
 * value is checked, and both can be replaced after construction.
 */
using System.Collections.Generic;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.Messages
{
    public class RestApiParametersSetMessage
    {
        public IList<RestApiParameterWithValue> Parameters { get; set; }
        public RestConnectionConfiguration Configuration { get; set; }
        public RestApiParametersSetMessage(
            IList<RestApiParameterWithValue> parameters,
            RestConnectionConfiguration configuration)
        {
            Parameters = parameters;
            Configuration = configuration;
        }
    }
}
