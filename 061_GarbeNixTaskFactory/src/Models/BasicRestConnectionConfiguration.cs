/*
 * Extends RestConnectionConfiguration with a user name, a password and a flag for using a Base64
 * authentication header, each stored in a plain backing field.
 */
namespace GarbeNix.TaskFactory.Models
{
    public class BasicRestConnectionConfiguration : RestConnectionConfiguration
    {
        private string _userName;
        private string _password;
        private bool _useBase64AuthenticationHeader;
        
        public string UserName { get { return _userName; } set { _userName = value; } }
        public string Password { get { return _password; } set { _password = value; } }
        public bool UseBase64AuthenticationHeader { get { return _useBase64AuthenticationHeader; } set { _useBase64AuthenticationHeader = value; } }
    }
}
