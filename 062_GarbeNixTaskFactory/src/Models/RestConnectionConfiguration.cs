/*
 * Gathers connection-level settings: shared parameters, two separate header lists and a list of
 * endpoints. The constructor fills all four with empty lists, so a new instance can be added to
 * directly. The setters accept null and replace the reference.
 */
using System.Collections.Generic;
using System.Threading.Tasks;

namespace GarbeNix.TaskFactory.Models
{
    public class RestConnectionConfiguration
    {
        private IList<RestApiEndPointParameter> mParams;
        private IList<RestApiHeader> mHeaders;
        private IList<RestApiHeader> mConnectionManagerHeaders;
        private IList<IRestApiEndPoint> mEndPoints;

        public RestConnectionConfiguration()
        {
            this.Parameters = new List<RestApiEndPointParameter>();
            this.Headers = new List<RestApiHeader>();
            this.ConnectionManagerHeaders = new List<RestApiHeader>();
            // EndPoints is typed on the interface, so any IRestApiEndPoint implementation, not
            // only RestApiEndPoint, can be added.
            this.EndPoints = new List<IRestApiEndPoint>();
        }

        public IList<RestApiEndPointParameter> Parameters
        {
            get { return this.mParams;  }
            set { this.mParams = value; }
        }

        public IList<RestApiHeader> Headers
        {
            get { return this.mHeaders;  }
            set { this.mHeaders = value; }
        }

        public IList<RestApiHeader> ConnectionManagerHeaders
        {
            get { return this.mConnectionManagerHeaders;  }
            set { this.mConnectionManagerHeaders = value; }
        }

        public IList<IRestApiEndPoint> EndPoints
        {
            get { return this.mEndPoints; }
            set { this.mEndPoints = value; }
        }
    }
}
