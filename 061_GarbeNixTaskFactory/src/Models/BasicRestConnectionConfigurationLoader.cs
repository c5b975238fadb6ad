/*
 * Builds a BasicRestConnectionConfiguration from the XML element at
 * ./Configuration/RestConnectionManager by overriding the hooks of
 * RestConnectionConfigurationLoader.
 */
using System.Xml.Linq;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.Models
{
    public class BasicRestConnectionConfigurationLoader : RestConnectionConfigurationLoader
    {
        protected override RestConnectionConfiguration GetConnectionConfiguration(XElement cmElement)
        {
            var retVal = new BasicRestConnectionConfiguration();
            // A missing UserName or Password element becomes an empty string, not null.
            retVal.UserName = cmElement.Element("UserName") == null ? string.Empty : cmElement.Element("UserName").Value;
            retVal.Password = cmElement.Element("Password") == null ? string.Empty : cmElement.Element("Password").Value;

            bool useBase64Header = false;

            if (cmElement.Element("UseBase64AuthenticationHeader") != null)
                bool.TryParse(cmElement.Element("UseBase64AuthenticationHeader").Value, out useBase64Header);

            retVal.UseBase64AuthenticationHeader = useBase64Header;
            return retVal;
        }

        protected override RestConnectionConfiguration GetBaseConnectionConfiguration()
        {
            // Returns an empty instance without reading any XML.
            return new BasicRestConnectionConfiguration();
        }

        protected override string ConnectionManagerElementPath
        {
            get { return "./Configuration/RestConnectionManager"; }
        }
    }
}
