/*
 * Discovery client whose channel is built on first use. CreateChannel gives the endpoint URL and
 * the username and password to a CrmAuthentication and fetches a security token. It then swaps the
 * placeholder WindowsWSTrustBinding for the binding derived from that authentication and can apply
 * the proxy and NTLM flag to its HTTP transport. Last, it opens either a Windows-credential
 * channel or one carrying the issued token. Proxy and the unsafe-authentication flag sit in fields
 * until that step, while ConnectionTimeout lives on the binding itself.
 */
namespace GarbeNix.TaskFactory.Dynamics.Dynamics2011
{
    using Microsoft.IdentityModel.Protocols.WSTrust;
    using Microsoft.IdentityModel.Protocols.WSTrust.Bindings;
    using System;
    using System.ComponentModel;
    using System.IdentityModel.Tokens;
    using System.Net;
    using System.ServiceModel;
    using System.ServiceModel.Channels;
    
    [EditorBrowsable(EditorBrowsableState.Never)]
    internal class _discoveryServiceClient : BaseDiscoveryServiceClient, IDisposable
    {
        private IWebProxy _proxy;
        private CrmAuthentication _authentication;
        private bool _useUnsafeAuthentication;

        /// <summary> Interior Client Constructor </summary>
        public _discoveryServiceClient(string crmDeviceFolder, string uri) : 
                base(new WindowsWSTrustBinding(SecurityMode.Transport),
                     new EndpointAddress(new Uri(uri))) 
        {
            // The device folder is stored now. The server URL and credentials are only copied in
            // CreateChannel, so they can still be set after construction.
            _authentication = new CrmAuthentication(false);
            _authentication.DeviceFolder = crmDeviceFolder;
        }

        /// <summary>
        /// The factory method for creating Base Client
        /// </summary>
        /// <returns>Base Client</returns>
        protected override IDiscoveryService CreateChannel()
        {
            _authentication.ServerUrl = Endpoint.Address.Uri.ToString();
            _authentication.UserName = ClientCredentials.UserName.UserName;
            _authentication.Password = ClientCredentials.UserName.Password;
            SecurityToken token = _authentication.GetToken();

            // Only the first call sees the placeholder binding. SendTimeout is saved and restored
            // so that the timeout set through ConnectionTimeout carries over to the new binding.
            if (Endpoint.Binding is WindowsWSTrustBinding)
            {
                TimeSpan sendTimeout = Endpoint.Binding.SendTimeout;
                Endpoint.Binding = CrmHelper.GetBindingElementsFromWSTrustBinding(_authentication);
                Endpoint.Binding.SendTimeout = sendTimeout;
            }
            
            if (Proxy != null || UseUnsafeAuthentication)
            {
                // The cast expects the binding to be a CustomBinding by this point, as produced by
                // the swap above; any other binding type throws InvalidCastException.
                HttpTransportBindingElement http = ((CustomBinding)Endpoint.Binding).Elements.Find<HttpTransportBindingElement>();
                CrmHelper.SetBindingElementProxy(http, A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(2978), Proxy);
                http.UnsafeConnectionNtlmAuthentication = UseUnsafeAuthentication;

                // Disposing any previous version of the proxy
                _proxy = null;
                // Both fields are cleared here, so once a channel has been created with them,
                // Proxy reads null and UseUnsafeAuthentication reads false.
                _useUnsafeAuthentication = false;
            }

            // For AD the token fetched above is not attached, and Windows credentials are used
            // instead. Any other authentication type sends that token as an issued token on the
            // channel.
            if (_authentication.AuthenticationType == "AD")
            {
                CrmHelper.SetWindowsClientCredentials(ClientCredentials);
                return base.CreateChannel();
            }
            else
            {
                ChannelFactoryOperations.ConfigureChannelFactory<IDiscoveryService>(ChannelFactory);
                return ChannelFactoryOperations.CreateChannelWithIssuedToken<IDiscoveryService>(ChannelFactory, token);
            }
        }

        #region IDisposable Members

        /// <summary>
        /// Dispose call; nothing to release
        /// </summary>
        public void Dispose()
        {
        }

        #endregion IDisposable Members

        /// <summary>
        /// Get/Set the Proxy object 
        /// </summary>
        public IWebProxy Proxy
        {
            get
            {
                return _proxy;
            }
            set
            {
                _proxy = value;
            }
        }

        /// <summary>
        /// Get/Set the time out value
        /// </summary>
        public int ConnectionTimeout
        {
            get
            {
                // Reported in whole milliseconds with the fraction dropped, so a SendTimeout of
                // 1.5 ms reads as 1, and a set value of 30000 becomes 30 seconds.
                return (int)Endpoint.Binding.SendTimeout.TotalMilliseconds;
            }
            set
            {
                // This writes to the current binding; a value set before the first channel is
                // carried over to the binding that CreateChannel puts in its place.
                Endpoint.Binding.SendTimeout = TimeSpan.FromMilliseconds(value);
            }
        }


        /// <summary>
        /// Get the UseUnsafeAuthentication 
        /// </summary>
        public bool UseUnsafeAuthentication
        {
            get
            {
                return _useUnsafeAuthentication;
            }
            set
            {
                _useUnsafeAuthentication = value;
            }
        }
    }
}
