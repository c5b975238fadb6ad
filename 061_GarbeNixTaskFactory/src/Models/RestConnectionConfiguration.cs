/*
 * Groups the parameters, headers and endpoints of one connection. The constructor starts each as
 * an empty list, so none is null unless a caller assigns null.
 */
using System.Collections.Generic;


namespace GarbeNix.TaskFactory.Models
{
    public class RestConnectionConfiguration
    {
        public RestConnectionConfiguration()
        {
            Parameters = new List<RestApiEndPointParameter>();
            Headers = new List<RestApiHeader>();
            EndPoints = new List<IRestApiEndPoint>();
        }

        public IList<RestApiEndPointParameter> Parameters { get; set; }

        public IList<RestApiHeader> Headers { get; set; }

        public IList<IRestApiEndPoint> EndPoints { get; set; }
    }
}
