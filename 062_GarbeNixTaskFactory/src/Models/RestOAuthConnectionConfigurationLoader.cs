/*
 * Loader for OAuth1 connections that reads no settings. Both overridden factory methods return a
 * new, empty RestOAuthConnectionConfiguration regardless of the XML element, so only the element
 * path distinguishes this loader.
 */
using System.Xml.Linq;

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
