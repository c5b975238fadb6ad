/*
 * Turns a connection-manager XML element into a BasicRestConnectionConfiguration by overriding the
 * hooks of RestConnectionConfigurationLoader, and names the element path under which the basic
 * settings sit.
 */
#region Using Directives

using System.Xml.Linq;

#endregion

namespace GarbeNix.TaskFactory.Models
{
    public class BasicRestConnectionConfigurationLoader : RestConnectionConfigurationLoader
    {
        #region Protected Members

        protected override RestConnectionConfiguration GetConnectionConfiguration(XElement cmElement)
        {
            // A missing UserName or Password element yields an empty string rather than null.
            var connectionConfiguration = new BasicRestConnectionConfiguration()
            {
                UserName = (cmElement.Element("UserName") == null ? string.Empty : cmElement.Element("UserName").Value),
                Password = (cmElement.Element("Password") == null ? string.Empty : cmElement.Element("Password").Value)
            };

            bool useBase64 = false;

            if (cmElement.Element("UseBase64AuthenticationHeader") != null)
            {
                // bool.TryParse accepts only the words true or false in any case; other text, such
                // as 1 or yes, leaves useBase64 false.
                bool.TryParse(cmElement.Element("UseBase64AuthenticationHeader").Value, out useBase64);
            }

            connectionConfiguration.UseBase64AuthenticationHeader = useBase64;
            
            return connectionConfiguration;
        }

        protected override RestConnectionConfiguration GetBaseConnectionConfiguration()
        {
            // Returns an instance with every setting at its default: null strings and a false
            // flag.
            return new BasicRestConnectionConfiguration();
        }

        protected override string ConnectionManagerElementPath
        {
            get { return "./Configuration/RestConnectionManager"; }
        }

        #endregion

    }

}
