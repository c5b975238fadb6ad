using System;
using System.Net;

namespace GarbeNix.TaskFactory.Dynamics.Dynamics2011
{
    /// <summary>
    /// Define the DiscoveryServiceClient.
    /// </summary>
    public class DiscoveryServiceClient: IDisposable
    {
        /// <summary>
        /// Created on first use and kept until Dispose, so settings changed after the first Execute
        /// call do not reach the existing channel.
        /// </summary>
        private DiscoveryServiceClientCommunication _client;
        private string _deviceFolder;
        private IWebProxy _proxy;
        private string _password;
        private int _connectiontimeout;
        private bool _unsafeSharing;
        private string _url;
        private string _user;
  
        private DiscoveryServiceClientCommunication GetCommunicationClient()
        {
            if (_client == null)
            {
                // Property values are read only here; setting Username, Password, Timeout, Proxy
                // or UseUnsafeAuthentication afterwards has no effect until Dispose clears this
                // instance.
                var spClient = new DiscoveryServiceClientCommunication(DeviceFolder, ServerUrl)
                {
                    ClientCredentials = { UserName = { UserName = Username, Password = Password } },
                    Timeout = ConnectionTimeout,
                    UseUnsafeAuthentication = UseUnsafeAuthentication,
                    Proxy = Proxy,
                };
                
                _client = spClient;
            }

            return _client;
        }

        #region Implementation of IDisposable

        /// <summary>
        /// Setting the field to null lets the next Execute build a fresh communication client with
        /// the current property values.
        /// </summary>
        public void Dispose()
        {
            if (_client != null)
            {
                _client.Dispose();
                _client = null;
            }
        }

        #endregion

        /// <summary>
        /// Execute a discovery request against the discovery service.
        /// </summary>
        /// <param name="request">Discovery request to execute</param>
        public DiscoveryResponse Execute(DiscoveryRequest request)
        {
            // Each call reuses the cached communication client, which is created lazily with the
            // current settings if none exists.
            return GetCommunicationClient().Execute(request);
        }

        /// <summary>
        /// Gets the device folder used when authentication type Claims.
        /// </summary>
        public string DeviceFolder { get { return _deviceFolder; } set { _deviceFolder = value; } }

        /// <summary>
        /// Gets the Password used to authenticate the Dynamics user.
        /// </summary>
        public string Password { get { return _password; } set { _password = value; } }

        /// <summary>
        /// Gets the Web Proxy to use.
        /// </summary>
        public IWebProxy Proxy { get { return _proxy; } set { _proxy = value; } }

        /// <summary>
        /// Gets the connection timeout.
        /// </summary>
        public int ConnectionTimeout { get { return _connectiontimeout; } set { _connectiontimeout = value; } }

        /// <summary>
        /// Gets if Unsafe Authentication can be used.
        /// </summary>
        public bool UseUnsafeAuthentication { get { return _unsafeSharing; } set { _unsafeSharing = value; } }

        /// <summary>
        /// Gets the url of the server.
        /// </summary>
        public string ServerUrl { get { return _url; } set { _url = value; } }

        /// <summary>
        /// Gets the Username used to login.
        /// </summary>
        public string Username { get { return _user; } set { _user = value; } }
    }
}
