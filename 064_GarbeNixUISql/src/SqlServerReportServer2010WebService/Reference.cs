// The WCF client of the ReportingService2010 SOAP service reference (only the operation this assembly calls:
// ListItemTypes). There is no report server here: a call reaches whatever the endpoint address names and fails
// with the usual WCF exceptions when nothing answers.
namespace GarbeNix.UI.Sql.SqlServerReportServer2010WebService {
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute(Namespace=ReportingService2010SoapClient.ServiceNamespace)]
    public partial class ServerInfoHeader {
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=0)]
        public string ReportServerVersionNumber { get; set; }

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=1)]
        public string ReportServerEdition { get; set; }

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute(Order=2)]
        public string ReportServerVersion { get; set; }
    }

    [ServiceContract(Namespace=ReportingService2010SoapClient.ServiceNamespace, ConfigurationName="SqlServerReportServer2010WebService.ReportingService2010Soap")]
    [XmlSerializerFormat(SupportFaults=true)]
    public interface ReportingService2010Soap {
        [OperationContract(Action=ReportingService2010SoapClient.ServiceNamespace + "/ListItemTypes", ReplyAction="*")]
        ListItemTypesResponse ListItemTypes(ListItemTypesRequest request);
    }

    [MessageContract(WrapperName="ListItemTypes", WrapperNamespace=ReportingService2010SoapClient.ServiceNamespace, IsWrapped=true)]
    public partial class ListItemTypesRequest {
        [MessageHeader(Namespace=ReportingService2010SoapClient.ServiceNamespace)]
        public TrustedUserHeader TrustedUserHeader;
    }

    [MessageContract(WrapperName="ListItemTypesResponse", WrapperNamespace=ReportingService2010SoapClient.ServiceNamespace, IsWrapped=true)]
    public partial class ListItemTypesResponse {
        [MessageHeader(Namespace=ReportingService2010SoapClient.ServiceNamespace)]
        public ServerInfoHeader ServerInfoHeader;

        [MessageBodyMember(Namespace=ReportingService2010SoapClient.ServiceNamespace, Order=0)]
        [System.Xml.Serialization.XmlArrayItemAttribute("String")]
        public string[] Types;
    }

    public partial class ReportingService2010SoapClient : ClientBase<ReportingService2010Soap>, ReportingService2010Soap {
        internal const string ServiceNamespace = "http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer";

        /// <summary>
        /// No configuration file holds the endpoint here: the client starts with a basic HTTP binding and the
        /// caller sets <c>Endpoint.Address</c>.
        /// </summary>
        public ReportingService2010SoapClient()
            : base(new BasicHttpBinding(), new EndpointAddress("http://127.0.0.1/ReportServer/ReportService2010.asmx")) {
        }

        public ReportingService2010SoapClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress) {
        }

        ListItemTypesResponse ReportingService2010Soap.ListItemTypes(ListItemTypesRequest request) {
            return Channel.ListItemTypes(request);
        }

        public ServerInfoHeader ListItemTypes(TrustedUserHeader TrustedUserHeader, out string[] Types) {
            ListItemTypesResponse response = ((ReportingService2010Soap)this).ListItemTypes(new ListItemTypesRequest { TrustedUserHeader = TrustedUserHeader });
            Types = response.Types;
            return response.ServerInfoHeader;
        }
    }
}
