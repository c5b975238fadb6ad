// The CRM 2011 sign-in settings the project's discovery and organization clients use (missing from the project):
// it reads the authentication kind the server publishes in its service description and gives the token to send.
namespace GarbeNix.TaskFactory.Dynamics.Dynamics2011
{
    using System;
    using System.IdentityModel.Tokens;
    using System.IO;
    using System.Net;
    using System.Text.RegularExpressions;

    internal class CrmAuthentication
    {
        private readonly bool _online;
        private string _authenticationType;

        public CrmAuthentication(bool online)
        {
            _online = online;
        }

        public string DeviceFolder { get; set; }
        public string ServerUrl { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }

        /// <summary>
        /// "AD" for Windows (on-premise) sign-in, otherwise the claims kind the service names in its
        /// &lt;ms-xrm:Authentication&gt; policy element (Federation, LiveId, OnlineFederation).
        /// </summary>
        public string AuthenticationType
        {
            get
            {
                if (_authenticationType == null)
                {
                    _authenticationType = ReadAuthenticationType();
                }
                return _authenticationType;
            }
        }

        /// <summary>
        /// Windows sign-in needs no issued token (null). Claims sign-in needs a token from the security token
        /// service named in the policy, which no client here can reach: that is refused.
        /// </summary>
        public SecurityToken GetToken()
        {
            if (AuthenticationType == "AD")
            {
                return null;
            }
            throw new NotSupportedException(string.Format("The server at {0} asks for {1} sign-in; only Windows (Active Directory) sign-in is supported.", ServerUrl, AuthenticationType));
        }

        private string ReadAuthenticationType()
        {
            if (_online)
            {
                return "LiveId";
            }

            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(ServerUrl + "?wsdl");
            request.Credentials = CredentialCache.DefaultCredentials;
            using (WebResponse response = request.GetResponse())
            using (StreamReader reader = new StreamReader(response.GetResponseStream()))
            {
                Match match = Regex.Match(reader.ReadToEnd(), "<ms-xrm:Authentication[^>]*>([^<]*)</ms-xrm:Authentication>");
                if (!match.Success || match.Groups[1].Value == "ActiveDirectory")
                {
                    return "AD";
                }
                return match.Groups[1].Value;
            }
        }
    }
}
