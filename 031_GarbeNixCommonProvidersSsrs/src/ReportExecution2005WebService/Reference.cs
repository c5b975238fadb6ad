// The WCF client of the ReportExecution2005 SOAP service reference (ReportExecution2005.asmx), with the types and
// the operations SsrsReportExecutor calls. There is no report server here: a call goes to the endpoint address that
// the caller gives and fails with the usual WCF exceptions when nothing answers.
namespace GarbeNix.Common.Providers.Ssrs.ReportExecution2005WebService
{
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    public partial class TrustedUserHeader
    {
        public string UserName { get; set; }

        public byte[] UserToken { get; set; }
    }

    public partial class ServerInfoHeader
    {
        public string ReportServerVersionNumber { get; set; }

        public string ReportServerEdition { get; set; }

        public string ReportServerVersion { get; set; }
    }

    public partial class ExecutionHeader
    {
        public string ExecutionID { get; set; }
    }

    public partial class ExecutionInfo
    {
        public string ExecutionID { get; set; }

        public string ReportPath { get; set; }

        public bool HasDocumentMap { get; set; }

        public int NumPages { get; set; }
    }

    public partial class Extension
    {
        public string Name { get; set; }

        public string LocalizedName { get; set; }

        public bool Visible { get; set; }
    }

    public partial class ParameterValue
    {
        public string Name { get; set; }

        public string Value { get; set; }

        public string Label { get; set; }
    }

    public partial class Warning
    {
        public string Code { get; set; }

        public string Severity { get; set; }

        public string ObjectName { get; set; }

        public string ObjectType { get; set; }

        public string Message { get; set; }
    }

    [ServiceContract(Namespace = ReportExecutionServiceSoapClient.ServiceNamespace, ConfigurationName = "ReportExecution2005WebService.ReportExecutionServiceSoap")]
    [XmlSerializerFormat(SupportFaults = true)]
    public interface ReportExecutionServiceSoap
    {
        [OperationContract(Action = ReportExecutionServiceSoapClient.ServiceNamespace + "/ListRenderingExtensions", ReplyAction = "*")]
        ServerInfoHeader ListRenderingExtensions(TrustedUserHeader TrustedUserHeader, out Extension[] Extensions);

        [OperationContract(Action = ReportExecutionServiceSoapClient.ServiceNamespace + "/LoadReport", ReplyAction = "*")]
        ExecutionHeader LoadReport(TrustedUserHeader TrustedUserHeader, string Report, string HistoryID, out ServerInfoHeader ServerInfoHeader, out ExecutionInfo executionInfo);

        [OperationContract(Action = ReportExecutionServiceSoapClient.ServiceNamespace + "/SetExecutionParameters", ReplyAction = "*")]
        ServerInfoHeader SetExecutionParameters(ExecutionHeader ExecutionHeader, TrustedUserHeader TrustedUserHeader, ParameterValue[] Parameters, string ParameterLanguage, out ExecutionInfo executionInfo);

        [OperationContract(Action = ReportExecutionServiceSoapClient.ServiceNamespace + "/Render", ReplyAction = "*")]
        ServerInfoHeader Render(ExecutionHeader ExecutionHeader, TrustedUserHeader TrustedUserHeader, string Format, string DeviceInfo, out byte[] Result, out string Extension, out string MimeType, out string Encoding, out Warning[] Warnings, out string[] StreamIds);
    }

    public partial class ReportExecutionServiceSoapClient : ClientBase<ReportExecutionServiceSoap>, ReportExecutionServiceSoap
    {
        internal const string ServiceNamespace = "http://schemas.microsoft.com/sqlserver/2005/06/30/reporting/reportingservices";

        public ReportExecutionServiceSoapClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public ServerInfoHeader ListRenderingExtensions(TrustedUserHeader TrustedUserHeader, out Extension[] Extensions)
        {
            return Channel.ListRenderingExtensions(TrustedUserHeader, out Extensions);
        }

        public ExecutionHeader LoadReport(TrustedUserHeader TrustedUserHeader, string Report, string HistoryID, out ServerInfoHeader ServerInfoHeader, out ExecutionInfo executionInfo)
        {
            return Channel.LoadReport(TrustedUserHeader, Report, HistoryID, out ServerInfoHeader, out executionInfo);
        }

        public ServerInfoHeader SetExecutionParameters(ExecutionHeader ExecutionHeader, TrustedUserHeader TrustedUserHeader, ParameterValue[] Parameters, string ParameterLanguage, out ExecutionInfo executionInfo)
        {
            return Channel.SetExecutionParameters(ExecutionHeader, TrustedUserHeader, Parameters, ParameterLanguage, out executionInfo);
        }

        public ServerInfoHeader Render(ExecutionHeader ExecutionHeader, TrustedUserHeader TrustedUserHeader, string Format, string DeviceInfo, out byte[] Result, out string Extension, out string MimeType, out string Encoding, out Warning[] Warnings, out string[] StreamIds)
        {
            return Channel.Render(ExecutionHeader, TrustedUserHeader, Format, DeviceInfo, out Result, out Extension, out MimeType, out Encoding, out Warnings, out StreamIds);
        }
    }
}
