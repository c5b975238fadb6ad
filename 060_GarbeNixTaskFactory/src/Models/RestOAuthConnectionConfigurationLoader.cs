/*
 * Supplies RestOAuthConnectionConfiguration instances to RestConnectionConfigurationLoader and
 * points it at the OAuthConnectionManager element; no settings are read from the XML.
 */
#region Using Directives

using System.Xml.Linq;

#endregion

namespace GarbeNix.TaskFactory.Models
{
    public class RestOAuthConnectionConfigurationLoader : RestConnectionConfigurationLoader
    {

        #region Protected Members

        /// <summary>
        /// The element is ignored, so this returns the same empty object as
        /// GetBaseConnectionConfiguration.
        /// </summary>
        protected override RestConnectionConfiguration GetConnectionConfiguration(XElement doc)
        {
            var connectionConfiguration = new RestOAuthConnectionConfiguration();

            return connectionConfiguration;
        }

        protected override RestConnectionConfiguration GetBaseConnectionConfiguration()
        {
            return new RestOAuthConnectionConfiguration();
        }

        protected override string ConnectionManagerElementPath
        {
            get { return "./Configuration/OAuthConnectionManager"; }
        }

        #endregion
    }
}
