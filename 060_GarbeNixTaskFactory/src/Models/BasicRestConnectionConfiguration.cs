/*
 * Holds the settings of a basic REST connection on top of RestConnectionConfiguration: a user
 * name, a password and a Base64 header flag, each a property over its own private field with no
 * checks.
 */
#region Using Directives


#endregion

namespace GarbeNix.TaskFactory.Models
{
    public class BasicRestConnectionConfiguration : RestConnectionConfiguration
    {
        private string _username;
		public string UserName 
        {
			get { return _username; }
            set { _username = value; }
        }
        
        private string _password;
		public string Password 
        {
			get { return _password; }
            set { _password = value; }
        }

        private bool _useBase64AuthenticationHeader;
		public bool UseBase64AuthenticationHeader 
        {
			get { return _useBase64AuthenticationHeader; }
            set { _useBase64AuthenticationHeader = value; }
        }

    }
}
