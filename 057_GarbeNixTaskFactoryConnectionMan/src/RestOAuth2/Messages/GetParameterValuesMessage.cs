/*
 * Carries a loaded REST connection configuration through the MVVM Light messenger to whichever
 * handler collects values for the configuration's parameters.
 */
using System.Threading.Tasks;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.Messages
{
    public class GetParameterValuesMessage
    {
        public GetParameterValuesMessage(RestConnectionConfiguration configuration)
        {
            this.Configuration = configuration;
        }

        public RestConnectionConfiguration Configuration { get; set; }
    }
}
