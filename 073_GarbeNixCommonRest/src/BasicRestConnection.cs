using System;
using System.Globalization;
using System.Net;
using System.Text;

namespace GarbeNix.Common.Rest
{
    /// <summary>
    /// A basic rest implementation which uses Username/Password HTTP authentication.
    /// Basic HTTP authentication is required for Loggly or Zendesk
    /// </summary>
    public class BasicRestConnection : RestConnection
    {
        /// <summary>
        /// Creates a new instance of the <see cref="BasicRestConnection"/> class.
        /// </summary>
        public BasicRestConnection()
        {
            // Empty rather than null, so an unconfigured instance still takes the
            // default-credentials path.
            UserName = string.Empty;
            Password = string.Empty;
        }

        /// <summary>
        /// Gets or sets the Username for Basic Authentication
        /// </summary>
        /// <remarks>
        /// Some services actually require the use of the API token as the username.
        /// <newpara/>
        /// Specifically:
        /// loggly - Username = Accout Name; password = api token
        /// zendesk - Username = email address + "/token" or API token, Password = API TOKEN
        /// </remarks>
        public string UserName { get; set; }

        /// <summary>
        /// Gets or sets the password/api key for basic authentication
        /// </summary>
        public string Password { get; set; }

        /// <summary>
        /// Service API uses Authorization header instead of the Standard
        /// Http Basic Authentication. (ex Basic YWxhZGRpbjpvcGVuc2VzYW1l)
        /// </summary>
        /// <remarks>
        /// This used by ZenDesk API.
        /// </remarks>
        public bool UseBase64AuthenticationHeader { get; set; }

        /// <summary>
        /// Sets the request settings such as User Name and password based on the 
        /// settings configured on the instance.
        /// </summary>
        /// <param name="webRequest"></param>
        protected override void SetRequestSettings(WebRequest webRequest)
        {
            if(webRequest == null)
            {
                throw new ArgumentNullException("webRequest");
            }

            // Both values must be non-empty; a user name with an empty password, or the reverse,
            // falls through to the Windows credentials below.
            if(!string.IsNullOrEmpty(UserName) &&
                !string.IsNullOrEmpty(Password))
            {
                if (UseBase64AuthenticationHeader)
                {
                    // The header is built eagerly, so the credentials go out on the first request
                    // instead of waiting for a 401 challenge; ASCII encoding turns any non-ASCII
                    // character in either value into '?', and Headers.Add throws if an
                    // Authorization header is already present.
                    webRequest.Headers.Add(
                        "Authorization",
                        String.Format(CultureInfo.InvariantCulture,
                                      "Basic {0}",
                                      Convert.ToBase64String(
                                          Encoding.ASCII.GetBytes(
                                              string.Format(CultureInfo.InvariantCulture,
                                                            "{0}:{1}",
                                                            UserName,
                                                            Password))))
                        );

                }
                else
                {
                    // NetworkCredential is only sent after the server challenges, so the first
                    // request goes out without credentials.
                    webRequest.Credentials = new NetworkCredential(UserName, Password);    
                }
            }
            else
            {
                // Uses the current Windows user's credentials, which also happens with a fresh
                // instance because the constructor sets both values to empty.
                webRequest.Credentials = CredentialCache.DefaultCredentials; 
            }
        }
    }
}
