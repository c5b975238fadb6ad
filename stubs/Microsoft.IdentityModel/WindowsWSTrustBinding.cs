// Stands in for Microsoft.IdentityModel.Protocols.WSTrust.Bindings.WindowsWSTrustBinding (Windows Identity
// Foundation 3.5): a binding that speaks SOAP 1.2 with WS-Addressing over HTTP(S), authenticating with Windows
// credentials on the transport. No WS-Trust message security.
namespace Microsoft.IdentityModel.Protocols.WSTrust.Bindings
{
    using System.Net;
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    public class WindowsWSTrustBinding : Binding
    {
        private readonly SecurityMode _securityMode;

        public WindowsWSTrustBinding(SecurityMode securityMode)
        {
            _securityMode = securityMode;
        }

        public override string Scheme
        {
            get { return _securityMode == SecurityMode.None ? "http" : "https"; }
        }

        public override BindingElementCollection CreateBindingElements()
        {
            HttpTransportBindingElement transport = _securityMode == SecurityMode.None ? new HttpTransportBindingElement() : new HttpsTransportBindingElement();
            transport.AuthenticationScheme = AuthenticationSchemes.Negotiate;
            return new BindingElementCollection
            {
                new TextMessageEncodingBindingElement(MessageVersion.Soap12WSAddressing10, System.Text.Encoding.UTF8),
                transport
            };
        }
    }
}
