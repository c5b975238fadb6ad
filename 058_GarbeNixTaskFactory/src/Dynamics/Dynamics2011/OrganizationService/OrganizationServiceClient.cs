// The CRM 2011 OrganizationService contract and its client, missing from the project's svcutil-generated proxy.
// Written from the callers (the Dynamics 2011 connection): the client builds its channel on first Execute, in the
// same way the project's discovery client does, and sends each request as SOAP over HTTP to Url.
namespace GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService
{
    using System;
    using System.IdentityModel.Tokens;
    using System.Net;
    using System.ServiceModel;
    using System.ServiceModel.Channels;
    using Microsoft.IdentityModel.Protocols.WSTrust;

    [ServiceContract(Namespace = "http://schemas.microsoft.com/xrm/2011/Contracts/Services", Name = "IOrganizationService")]
    public interface IOrganizationService
    {
        [OperationContract(Action = "http://schemas.microsoft.com/xrm/2011/Contracts/Services/IOrganizationService/Execute", ReplyAction = "http://schemas.microsoft.com/xrm/2011/Contracts/Services/IOrganizationService/ExecuteResponse")]
        [FaultContract(typeof(OrganizationServiceFault), Action = "http://schemas.microsoft.com/xrm/2011/Contracts/Services/IOrganizationService/ExecuteOrganizationServiceFaultFault", Name = "OrganizationServiceFault", Namespace = "http://schemas.microsoft.com/xrm/2011/Contracts")]
        OrganizationResponse Execute(OrganizationRequest request);
    }

    /// <summary>
    /// Settings are read when the first request is sent; Dispose drops the channel so the next Execute builds a
    /// new one from the current settings.
    /// </summary>
    public class OrganizationServiceClient : IDisposable
    {
        private ChannelFactory<IOrganizationService> _factory;
        private IOrganizationService _channel;

        public string DeviceFolder { get; set; }
        public string Url { get; set; }
        public string Username { get; set; }
        public string Password { get; set; }
        /// <summary>Milliseconds.</summary>
        public int Timeout { get; set; }
        public bool UnsafeAuthenticatedConnectionSharing { get; set; }
        public IWebProxy Proxy { get; set; }

        public OrganizationResponse Execute(OrganizationRequest request)
        {
            return GetChannel().Execute(request);
        }

        private IOrganizationService GetChannel()
        {
            if (_channel != null)
            {
                return _channel;
            }

            CrmAuthentication authentication = new CrmAuthentication(false)
            {
                DeviceFolder = DeviceFolder,
                ServerUrl = Url,
                UserName = Username,
                Password = Password
            };
            SecurityToken token = authentication.GetToken();

            CustomBinding binding = CrmHelper.GetBindingElementsFromWSTrustBinding(authentication);
            if (Timeout > 0)
            {
                binding.SendTimeout = TimeSpan.FromMilliseconds(Timeout);
            }
            HttpTransportBindingElement http = binding.Elements.Find<HttpTransportBindingElement>();
            if (Proxy != null)
            {
                CrmHelper.SetBindingElementProxy(http, null, Proxy);
            }
            http.UnsafeConnectionNtlmAuthentication = UnsafeAuthenticatedConnectionSharing;

            _factory = new ChannelFactory<IOrganizationService>(binding, new EndpointAddress(new Uri(Url)));
            _factory.Credentials.UserName.UserName = Username;
            _factory.Credentials.UserName.Password = Password;
            if (authentication.AuthenticationType == "AD")
            {
                CrmHelper.SetWindowsClientCredentials(_factory.Credentials);
                _channel = _factory.CreateChannel();
            }
            else
            {
                ChannelFactoryOperations.ConfigureChannelFactory<IOrganizationService>(_factory);
                _channel = ChannelFactoryOperations.CreateChannelWithIssuedToken<IOrganizationService>(_factory, token);
            }
            return _channel;
        }

        public void Dispose()
        {
            if (_factory != null)
            {
                _factory.Abort();
                _factory = null;
            }
            _channel = null;
        }
    }
}
