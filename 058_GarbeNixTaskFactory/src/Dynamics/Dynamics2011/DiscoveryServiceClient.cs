/*
 * Wraps the discovery client behind settable connection options. It builds the inner
 * _discoveryServiceClient only on the first Execute, using the DeviceFolder, ServerUrl, timeout,
 * proxy, unsafe-authentication flag and credentials set at that moment. Settings changed
 * afterwards do not reach the existing inner client. Dispose drops it, so the next Execute builds
 * a new one from the current values.
 */
using System;
using System.Net;

namespace GarbeNix.TaskFactory.Dynamics.Dynamics2011
{
    public class DiscoveryServiceClient : IDisposable
    {
        private _discoveryServiceClient _client;
        private string _crmDeviceFolder;
        private IWebProxy _proxy;
        private string _password;
        private int _connectionTimeout;
        private bool _useUnsafeAuthentication;
        private string _serverUrl;
        private string _username;

        public DiscoveryServiceClient() : base() { }

        private _discoveryServiceClient createClientIfRequired()
        {
            if (_client == null)
            {
                // ConnectionTimeout goes onto the inner client's binding here, before any channel
                // exists, and a never-set value of 0 is passed on unchanged. ServerUrl must parse
                // as a Uri, or the constructor throws.
                _client = new _discoveryServiceClient(DeviceFolder, ServerUrl)
                {
                    ConnectionTimeout = ConnectionTimeout,
                    UseUnsafeAuthentication = UseUnsafeAuthentication,
                    Proxy = Proxy
                };
                // Credentials are set after construction but before Execute first touches the
                // channel, which is where the inner client reads them to get its token.
                _client.ClientCredentials.UserName.UserName = Username;
                _client.ClientCredentials.UserName.Password = Password;
            }

            return _client;
        }

        public void Dispose()
        {
            if (_client != null)
            {
                _client.Dispose();
                _client = null;
            }
        }

        public DiscoveryResponse Execute(DiscoveryRequest request)
        {
            return createClientIfRequired().Execute(request);
        }

        public string DeviceFolder
        {
            get { return _crmDeviceFolder; }
            set { _crmDeviceFolder = value; }
        }

        public string Password
        {
            get { return _password; }
            set { _password = value; }
        }

        public IWebProxy Proxy
        {
            get { return _proxy; }
            set { _proxy = value; }
        }

        public int ConnectionTimeout
        {
            get { return _connectionTimeout; }
            set { _connectionTimeout = value; }
        }

        public bool UseUnsafeAuthentication
        {
            get { return _useUnsafeAuthentication; }
            set { _useUnsafeAuthentication = value; }
        }

        public string ServerUrl
        {
            get { return _serverUrl; }
            set { _serverUrl = value; }
        }

        public string Username
        {
            get { return _username; }
            set { _username = value; }
        }
    }
}
