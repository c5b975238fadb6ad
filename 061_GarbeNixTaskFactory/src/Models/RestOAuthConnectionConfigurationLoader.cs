/*
 * Loader for OAuth connections at ./Configuration/OAuthConnectionManager. Both factory overrides
 * return a fresh RestOAuthConnectionConfiguration, and GetConnectionConfiguration reads nothing
 * from the element it receives.
 */
using System.Xml.Linq;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.Models
{
    public class RestOAuthConnectionConfigurationLoader : RestConnectionConfigurationLoader
    {
        protected override RestConnectionConfiguration GetConnectionConfiguration(XElement doc)
        {
            return new RestOAuthConnectionConfiguration();
        }

        protected override RestConnectionConfiguration GetBaseConnectionConfiguration()
        {
            return new RestOAuthConnectionConfiguration();
        }

        protected override string ConnectionManagerElementPath
        {
            get { return "./Configuration/OAuthConnectionManager"; }
        }
    }
}
