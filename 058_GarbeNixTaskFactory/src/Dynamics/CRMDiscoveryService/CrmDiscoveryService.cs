// The CRM 4.0 CrmDiscoveryService web service client and the messages its callers use. The project's
// wsdl-generated proxy for this service is missing; written from the callers, with only the members they use.
// Execute sends a real SOAP 1.1 request to Url through System.Web.Services.
namespace GarbeNix.TaskFactory.Dynamics.CRMDiscoveryService
{
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Web.Services;
    using System.Web.Services.Description;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;

    [DebuggerStepThrough]
    [DesignerCategory("code")]
    [WebServiceBinding(Name = "CrmDiscoveryServiceSoap", Namespace = CrmDiscoveryService.WebServicesNamespace)]
    public class CrmDiscoveryService : SoapHttpClientProtocol
    {
        internal const string WebServicesNamespace = "http://schemas.microsoft.com/crm/2007/CrmDiscoveryService";

        public CrmDiscoveryService()
        {
            Url = string.Empty;
        }

        [SoapDocumentMethod(WebServicesNamespace + "/Execute", RequestNamespace = WebServicesNamespace, ResponseNamespace = WebServicesNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        [return: XmlElement("Response")]
        public Response Execute(Request Request)
        {
            object[] results = Invoke("Execute", new object[] { Request });
            return (Response)results[0];
        }
    }

    [XmlType(Namespace = CrmDiscoveryService.WebServicesNamespace)]
    [XmlInclude(typeof(RetrieveOrganizationsRequest))]
    [XmlInclude(typeof(RetrieveCrmTicketRequest))]
    [XmlInclude(typeof(RetrievePolicyRequest))]
    public abstract class Request
    {
    }

    [XmlType(Namespace = CrmDiscoveryService.WebServicesNamespace)]
    [XmlInclude(typeof(RetrieveOrganizationsResponse))]
    [XmlInclude(typeof(RetrieveCrmTicketResponse))]
    [XmlInclude(typeof(RetrievePolicyResponse))]
    public abstract class Response
    {
    }

    [XmlType(Namespace = CrmDiscoveryService.WebServicesNamespace)]
    public class RetrieveOrganizationsRequest : Request
    {
        public string UserId;
        public string Password;
        public string PassportTicket;
    }

    [XmlType(Namespace = CrmDiscoveryService.WebServicesNamespace)]
    public class RetrieveOrganizationsResponse : Response
    {
        public OrganizationDetail[] OrganizationDetails;
    }

    [XmlType(Namespace = CrmDiscoveryService.WebServicesNamespace)]
    public class RetrieveCrmTicketRequest : Request
    {
        public string OrganizationName;
        public string UserId;
        public string Password;
        public string PassportTicket;
    }

    [XmlType(Namespace = CrmDiscoveryService.WebServicesNamespace)]
    public class RetrieveCrmTicketResponse : Response
    {
        public OrganizationDetail OrganizationDetail;
        public string CrmTicket;
    }

    [XmlType(Namespace = CrmDiscoveryService.WebServicesNamespace)]
    public class RetrievePolicyRequest : Request
    {
    }

    [XmlType(Namespace = CrmDiscoveryService.WebServicesNamespace)]
    public class RetrievePolicyResponse : Response
    {
        public string Policy;
    }

    [XmlType(Namespace = CrmDiscoveryService.WebServicesNamespace)]
    public class OrganizationDetail
    {
        public string OrganizationName;
        public string FriendlyName;
        public string CrmServiceUrl;
        public string CrmMetadataServiceUrl;
    }
}
