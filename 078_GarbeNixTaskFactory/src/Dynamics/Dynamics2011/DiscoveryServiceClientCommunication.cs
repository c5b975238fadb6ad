/*
 * Builds the discovery service channel. It first obtains a security token through ServiceProxy,
 * then swaps the WS-Trust binding for a custom binding built from that proxy and applies web proxy
 * and NTLM settings to its HTTP transport. Finally it picks Windows credentials or an issued-token
 * channel, depending on the authentication kind ServiceProxy reports. Credentials, Timeout, Proxy
 * and UseUnsafeAuthentication must be set before the first channel is created, because
 * CreateChannel reads them at that moment.
 */
using System;
using System.ComponentModel;
using System.Net;
using System.ServiceModel;
using System.ServiceModel.Channels;
using Microsoft.IdentityModel.Protocols.WSTrust;
using Microsoft.IdentityModel.Protocols.WSTrust.Bindings;

namespace GarbeNix.TaskFactory.Dynamics.Dynamics2011
{
    [EditorBrowsable(EditorBrowsableState.Never)]
    internal class DiscoveryServiceClientCommunication : BaseDiscoveryServiceClient, IDisposable
    {
        /// <summary>
        /// The transport-secured WS-Trust binding is only a starting binding; CreateChannel
        /// replaces it once a token has been requested.
        /// </summary>
        public DiscoveryServiceClientCommunication(string deviceTokenFolder, string remoteAddress)
            : base(new WindowsWSTrustBinding(SecurityMode.Transport),
                new EndpointAddress(
                new System.Uri(remoteAddress)))
        {
            // Create the security token proxy
            m_tokenPrx = new ServiceProxy(false) { DeviceFolder = deviceTokenFolder };
        }

        protected override IDiscoveryService CreateChannel()
        {
            // Prepare the token manager
            m_tokenPrx.ServiceUrl = Endpoint.Address.Uri.ToString();
            // The user name and password come from ClientCredentials, so the owner must fill them
            // in before any call creates a channel.
            m_tokenPrx.User = base.ClientCredentials.UserName.UserName;
            m_tokenPrx.Password = base.ClientCredentials.UserName.Password;

            // Request a new token
            var token = m_tokenPrx.CreateSecurityToken();

            // Replace the default binding, if needed
            if (Endpoint.Binding is WindowsWSTrustBinding)
            {
                // Swapping the binding would drop the send timeout set through Timeout, so it is
                // saved here and copied onto the new binding.
                var sendTimeout = Endpoint.Binding.SendTimeout;
                Endpoint.Binding = SharedMethods.GetCustomBindingFromProxy(m_tokenPrx);
                Endpoint.Binding.SendTimeout = sendTimeout;
            }

            // Configure proxy and security
            if (Proxy != null || UseUnsafeAuthentication)
            {
                var httpElement = ((CustomBinding)this.Endpoint.Binding).Elements.Find<HttpTransportBindingElement>();
                SharedMethods.SetPropertyWithReflection(httpElement, "Proxy", Proxy);
                httpElement.UnsafeConnectionNtlmAuthentication = UseUnsafeAuthentication;
                // Clearing both values means a later CreateChannel call skips this block unless
                // Proxy or UseUnsafeAuthentication is set again.
                m_proxy = null;
                m_unsafeSharing = false;
            }

            // Get the proper channel
            if (m_tokenPrx.Authenticate == "ActiveDirectory")
            {
                SharedMethods.CreateWindowsCredentials(ClientCredentials);
                return base.CreateChannel();
            }
            else //FederatedAuthentication
            {
                // Set the channel factory credential
                ChannelFactoryOperations.ConfigureChannelFactory<IDiscoveryService>(ChannelFactory);

                //Get the channel
                return ChannelFactoryOperations.CreateChannelWithIssuedToken<IDiscoveryService>(ChannelFactory,token);
            }
        }
        #region Implementation of IDisposable

        public void Dispose()
        {
        }

        #endregion

        #region Properties

        public IWebProxy Proxy
        {
            get { return m_proxy;}
            set { m_proxy = value; }
        }

        /// <summary>
        /// Stored as the binding's send timeout in milliseconds, so 30000 gives 30 seconds; the
        /// getter truncates any fractional milliseconds.
        /// </summary>
        public int Timeout
        {
            get { return (int)this.Endpoint.Binding.SendTimeout.TotalMilliseconds; }
            set { this.Endpoint.Binding.SendTimeout = System.TimeSpan.FromMilliseconds(value);}
        }

        public bool UseUnsafeAuthentication
        {
            get { return m_unsafeSharing; }
            set { m_unsafeSharing = value; }
        }
        #endregion

        private IWebProxy m_proxy;
        /// <summary>
        /// Created once in the constructor, then given the URL and credentials again on every
        /// CreateChannel call.
        /// </summary>
        private ServiceProxy m_tokenPrx;
        private bool m_unsafeSharing;
    }
}
