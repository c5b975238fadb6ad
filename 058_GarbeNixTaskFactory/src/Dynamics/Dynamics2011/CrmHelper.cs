// Binding and credential helpers of the project's CRM 2011 clients (missing from the project), written from their
// callers: the binding that carries the Execute calls, the web proxy of its transport and Windows credentials.
namespace GarbeNix.TaskFactory.Dynamics.Dynamics2011
{
    using System;
    using System.Net;
    using System.Reflection;
    using System.Security.Principal;
    using System.ServiceModel;
    using System.ServiceModel.Channels;
    using System.ServiceModel.Description;

    internal static class CrmHelper
    {
        /// <summary>
        /// SOAP 1.2 with WS-Addressing over HTTP, or HTTPS when the service URL is https. Windows sign-in
        /// negotiates on the transport.
        /// </summary>
        public static CustomBinding GetBindingElementsFromWSTrustBinding(CrmAuthentication authentication)
        {
            bool https = authentication.ServerUrl != null && authentication.ServerUrl.StartsWith("https", StringComparison.OrdinalIgnoreCase);
            HttpTransportBindingElement transport = https ? new HttpsTransportBindingElement() : new HttpTransportBindingElement();
            transport.MaxReceivedMessageSize = int.MaxValue;
            if (authentication.AuthenticationType == "AD")
            {
                transport.AuthenticationScheme = AuthenticationSchemes.Negotiate;
            }
            TextMessageEncodingBindingElement encoding = new TextMessageEncodingBindingElement(MessageVersion.Soap12WSAddressing10, System.Text.Encoding.UTF8);
            return new CustomBinding(encoding, transport);
        }

        /// <summary>
        /// Sets the transport's web proxy through the named (non-public) property when it has one, otherwise
        /// through its public proxy address.
        /// </summary>
        public static void SetBindingElementProxy(HttpTransportBindingElement element, string propertyName, IWebProxy proxy)
        {
            PropertyInfo property = string.IsNullOrEmpty(propertyName) ? null : element.GetType().GetProperty(propertyName, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic);
            if (property != null)
            {
                property.SetValue(element, proxy, null);
                return;
            }

            WebProxy webProxy = proxy as WebProxy;
            if (webProxy != null && webProxy.Address != null)
            {
                element.UseDefaultWebProxy = false;
                element.ProxyAddress = webProxy.Address;
                element.BypassProxyOnLocal = webProxy.BypassProxyOnLocal;
            }
        }

        /// <summary>
        /// Windows credentials: "domain\user" with the user name credential's password, or the process's own
        /// credentials when no user is given.
        /// </summary>
        public static void SetWindowsClientCredentials(ClientCredentials credentials)
        {
            string user = credentials.UserName.UserName;
            credentials.Windows.AllowedImpersonationLevel = TokenImpersonationLevel.Impersonation;
            if (string.IsNullOrEmpty(user))
            {
                credentials.Windows.ClientCredential = CredentialCache.DefaultNetworkCredentials;
                return;
            }

            string[] parts = user.Split('\\');
            credentials.Windows.ClientCredential = parts.Length == 2
                ? new NetworkCredential(parts[1], credentials.UserName.Password, parts[0])
                : new NetworkCredential(user, credentials.UserName.Password);
        }
    }
}
