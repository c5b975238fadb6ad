/*
 * Reads a REST connection manager's basic-authentication settings from XML into a typed
 * configuration object. The loader override takes the user name, password and a header flag from
 * child elements of the given element. Each missing value gets a default rather than causing a
 * failure.
 */
namespace GarbeNix.TaskFactory.Models
{
    using System.Xml.Linq;

    public class BasicRestConnectionConfiguration : RestConnectionConfiguration
    {
        public string UserName { get; set; }

        public string Password { get; set; }

        public bool UseBase64AuthenticationHeader { get; set; }
    }

    public class BasicRestConnectionConfigurationLoader : RestConnectionConfigurationLoader
    {
        protected override RestConnectionConfiguration GetConnectionConfiguration(XElement cmElement)
        {
            BasicRestConnectionConfiguration connectionConfig = new BasicRestConnectionConfiguration();

            // An absent UserName or Password child yields an empty string, never null.
            connectionConfig.UserName = (cmElement.Element("UserName") != null) ? cmElement.Element("UserName").Value : string.Empty;
            connectionConfig.Password = (cmElement.Element("Password") != null) ? cmElement.Element("Password").Value : string.Empty;

            // bool.TryParse sets b to false on failure, so a missing, empty or non-boolean value
            // such as "yes" leaves the flag false, while "True" or "false" parse in any letter
            // case.
            bool b = false;
            if (cmElement.Element("UseBase64AuthenticationHeader") != null)
            {
                bool.TryParse(cmElement.Element("UseBase64AuthenticationHeader").Value, out b);
            }
            connectionConfig.UseBase64AuthenticationHeader = b;
            return connectionConfig;
        }

        /// <summary>
        /// Returns a fresh instance with every property at its default: null strings and a false
        /// flag.
        /// </summary>
        protected override RestConnectionConfiguration GetBaseConnectionConfiguration()
        {
            return new BasicRestConnectionConfiguration();
        }

        protected override string ConnectionManagerElementPath
        {
            get { return "./Configuration/RestConnectionManager"; }
        }

    }
}
