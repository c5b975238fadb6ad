namespace GarbeNix.TaskFactory.ConnectionManagers.Properties
{
    /// <summary>
    /// The settings of the SharePoint Online sign-in (SharePointConnection.SignIn): the WS-Security and
    /// WS-Trust namespaces, the sign-in addresses of Microsoft Online and the request templates
    /// ({0}, {1}, {2} are filled by the caller). No sign-in service is reached from this machine.
    /// </summary>
    internal sealed partial class Settings
    {
        public string NsSoapEnv => "S";
        public string NsSoapEnvUri => "http://www.w3.org/2003/05/soap-envelope";
        public string NsWsse => "wsse";
        public string NsWsseUri => "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd";
        public string NsWsu => "wsu";
        public string NsWsuUri => "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd";
        public string NsWst => "wst";
        public string NsWstUri => "http://schemas.xmlsoap.org/ws/2005/02/trust";
        public string NsWsp => "wsp";
        public string NsWspUri => "http://schemas.xmlsoap.org/ws/2004/09/policy";

        public string FedName => "Federated";
        public string NonFedAuthUrl => "https://login.microsoftonline.com/extSTS.srf";
        public string DefaultDomainTemplate => "https://login.microsoftonline.com/GetUserRealm.srf?xml=1&login={0}";
        public string DefaultPolicy => "urn:federation:MicrosoftOnline";
        public string RtFaHeader => "rtFa";
        public string FedAuthHeader => "FedAuth";
        public string HttpRequestError => "The sign-in service did not return a security token.";

        /// <summary>{0} the address sent to, {1} the security header, {2} the address the token applies to.</summary>
        public string EntityTemplate =>
            "<S:Envelope xmlns:S=\"http://www.w3.org/2003/05/soap-envelope\" xmlns:wsa=\"http://www.w3.org/2005/08/addressing\" " +
            "xmlns:wsse=\"http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd\" " +
            "xmlns:wsp=\"http://schemas.xmlsoap.org/ws/2004/09/policy\" xmlns:wst=\"http://schemas.xmlsoap.org/ws/2005/02/trust\">" +
            "<S:Header><wsa:Action S:mustUnderstand=\"1\">http://schemas.xmlsoap.org/ws/2005/02/trust/RST/Issue</wsa:Action>" +
            "<wsa:To S:mustUnderstand=\"1\">{0}</wsa:To><wsse:Security>{1}</wsse:Security></S:Header>" +
            "<S:Body><wst:RequestSecurityToken><wsp:AppliesTo><wsa:EndpointReference><wsa:Address>{2}</wsa:Address></wsa:EndpointReference></wsp:AppliesTo>" +
            "<wst:KeyType>http://schemas.xmlsoap.org/ws/2005/05/identity/NoProofKey</wst:KeyType>" +
            "<wst:RequestType>http://schemas.xmlsoap.org/ws/2005/02/trust/Issue</wst:RequestType></wst:RequestSecurityToken></S:Body></S:Envelope>";

        /// <summary>{0} the user name, {1} the password.</summary>
        public string EnvelopeTemplate =>
            "<wsse:UsernameToken><wsse:Username>{0}</wsse:Username><wsse:Password>{1}</wsse:Password></wsse:UsernameToken>";

        /// <summary>{0} the user name, {1} the password, {2} the site the token applies to.</summary>
        public string RequestXmlTemplate =>
            EntityTemplate.Replace("{0}", NonFedAuthUrl).Replace("{1}", EnvelopeTemplate.Replace("{0}", "{3}").Replace("{1}", "{4}"))
                .Replace("{3}", "{0}").Replace("{4}", "{1}");
    }
}
