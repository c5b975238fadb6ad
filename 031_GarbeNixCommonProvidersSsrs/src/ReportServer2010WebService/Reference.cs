// The WCF client of the ReportingService2010 SOAP service reference (ReportService2010.asmx), with the types and
// the operations this assembly calls. There is no report server here: a call goes to the endpoint address that the
// caller gives and fails with the usual WCF exceptions when nothing answers.
namespace GarbeNix.Common.Providers.Ssrs.ReportServer2010WebService
{
    using System;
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

    public partial class ItemNamespaceHeader
    {
        public string ItemNamespace { get; set; }
    }

    public partial class CatalogItem
    {
        public string ID { get; set; }

        public string Name { get; set; }

        public string Path { get; set; }

        public string VirtualPath { get; set; }

        public string TypeName { get; set; }

        public int Size { get; set; }

        public string Description { get; set; }

        public bool Hidden { get; set; }

        public bool HiddenSpecified { get; set; }

        public DateTime CreationDate { get; set; }

        public DateTime ModifiedDate { get; set; }

        public string CreatedBy { get; set; }

        public string ModifiedBy { get; set; }
    }

    public partial class Property
    {
        public string Name { get; set; }

        public string Value { get; set; }
    }

    public partial class Warning
    {
        public string Code { get; set; }

        public string Severity { get; set; }

        public string ObjectName { get; set; }

        public string ObjectType { get; set; }

        public string Message { get; set; }
    }

    public partial class ItemReference
    {
        public string Name { get; set; }

        public string Reference { get; set; }
    }

    public partial class ItemReferenceData
    {
        public string Name { get; set; }

        public string Reference { get; set; }

        public string ReferenceType { get; set; }
    }

    public enum CredentialRetrievalEnum
    {
        Prompt,
        Store,
        Integrated,
        None
    }

    public partial class DataSourceDefinitionOrReference
    {
    }

    public partial class DataSourceDefinition : DataSourceDefinitionOrReference
    {
        public string Extension { get; set; }

        public string ConnectString { get; set; }

        public bool UseOriginalConnectString { get; set; }

        public bool OriginalConnectStringExpressionBased { get; set; }

        public CredentialRetrievalEnum CredentialRetrieval { get; set; }

        public bool WindowsCredentials { get; set; }

        public bool ImpersonateUser { get; set; }

        public string Prompt { get; set; }

        public string UserName { get; set; }

        public string Password { get; set; }

        public bool Enabled { get; set; }
    }

    public partial class DataSourceReference : DataSourceDefinitionOrReference
    {
        public string Reference { get; set; }
    }

    public partial class InvalidDataSourceReference : DataSourceDefinitionOrReference
    {
    }

    public partial class DataSource
    {
        public string Name { get; set; }

        /// <summary>A <see cref="DataSourceDefinition"/>, a <see cref="DataSourceReference"/> or an invalid reference.</summary>
        public DataSourceDefinitionOrReference Item { get; set; }
    }

    public partial class ValidValue
    {
        public string Label { get; set; }

        public string Value { get; set; }
    }

    public partial class ParameterValue
    {
        public string Name { get; set; }

        public string Value { get; set; }

        public string Label { get; set; }
    }

    public partial class DataSourceCredentials
    {
        public string DataSourceName { get; set; }

        public string UserName { get; set; }

        public string Password { get; set; }
    }

    public partial class ItemParameter
    {
        public string Name { get; set; }

        public string ParameterTypeName { get; set; }

        public bool Nullable { get; set; }

        public bool AllowBlank { get; set; }

        public bool MultiValue { get; set; }

        public bool QueryParameter { get; set; }

        public string Prompt { get; set; }

        public bool PromptUser { get; set; }

        public string[] Dependencies { get; set; }

        public string[] DefaultValues { get; set; }

        public ValidValue[] ValidValues { get; set; }
    }

    [ServiceContract(Namespace = ReportingService2010SoapClient.ServiceNamespace, ConfigurationName = "ReportServer2010WebService.ReportingService2010Soap")]
    [XmlSerializerFormat(SupportFaults = true)]
    public interface ReportingService2010Soap
    {
        [OperationContract(Action = ReportingService2010SoapClient.ServiceNamespace + "/ListChildren", ReplyAction = "*")]
        ServerInfoHeader ListChildren(TrustedUserHeader TrustedUserHeader, string ItemPath, bool Recursive, out CatalogItem[] CatalogItems);

        [OperationContract(Action = ReportingService2010SoapClient.ServiceNamespace + "/ListDependentItems", ReplyAction = "*")]
        ServerInfoHeader ListDependentItems(TrustedUserHeader TrustedUserHeader, string ItemPath, out CatalogItem[] CatalogItems);

        [OperationContract(Action = ReportingService2010SoapClient.ServiceNamespace + "/ListItemTypes", ReplyAction = "*")]
        ServerInfoHeader ListItemTypes(TrustedUserHeader TrustedUserHeader, out string[] Types);

        [OperationContract(Action = ReportingService2010SoapClient.ServiceNamespace + "/GetItemType", ReplyAction = "*")]
        ServerInfoHeader GetItemType(TrustedUserHeader TrustedUserHeader, string ItemPath, out string Type);

        [OperationContract(Action = ReportingService2010SoapClient.ServiceNamespace + "/GetProperties", ReplyAction = "*")]
        ServerInfoHeader GetProperties(TrustedUserHeader TrustedUserHeader, ItemNamespaceHeader ItemNamespaceHeader, string ItemPath, Property[] Properties, out Property[] Values);

        [OperationContract(Action = ReportingService2010SoapClient.ServiceNamespace + "/GetSystemProperties", ReplyAction = "*")]
        ServerInfoHeader GetSystemProperties(TrustedUserHeader TrustedUserHeader, Property[] Properties, out Property[] Values);

        [OperationContract(Action = ReportingService2010SoapClient.ServiceNamespace + "/GetItemDefinition", ReplyAction = "*")]
        ServerInfoHeader GetItemDefinition(TrustedUserHeader TrustedUserHeader, string ItemPath, out byte[] Definition);

        [OperationContract(Action = ReportingService2010SoapClient.ServiceNamespace + "/GetItemReferences", ReplyAction = "*")]
        ServerInfoHeader GetItemReferences(TrustedUserHeader TrustedUserHeader, string ItemPath, string ReferenceItemType, out ItemReferenceData[] ItemReferences);

        [OperationContract(Action = ReportingService2010SoapClient.ServiceNamespace + "/SetItemReferences", ReplyAction = "*")]
        ServerInfoHeader SetItemReferences(TrustedUserHeader TrustedUserHeader, string ItemPath, ItemReference[] ItemReferences);

        [OperationContract(Action = ReportingService2010SoapClient.ServiceNamespace + "/GetItemDataSources", ReplyAction = "*")]
        ServerInfoHeader GetItemDataSources(TrustedUserHeader TrustedUserHeader, string ItemPath, out DataSource[] DataSources);

        [OperationContract(Action = ReportingService2010SoapClient.ServiceNamespace + "/GetDataSourceContents", ReplyAction = "*")]
        ServerInfoHeader GetDataSourceContents(TrustedUserHeader TrustedUserHeader, string DataSource, out DataSourceDefinition Definition);

        [OperationContract(Action = ReportingService2010SoapClient.ServiceNamespace + "/GetItemParameters", ReplyAction = "*")]
        ServerInfoHeader GetItemParameters(TrustedUserHeader TrustedUserHeader, string ItemPath, string HistoryID, bool ForRendering, ParameterValue[] Values, DataSourceCredentials[] Credentials, out ItemParameter[] Parameters);

        [OperationContract(Action = ReportingService2010SoapClient.ServiceNamespace + "/CreateCatalogItem", ReplyAction = "*")]
        ServerInfoHeader CreateCatalogItem(TrustedUserHeader TrustedUserHeader, string ItemType, string Name, string Parent, bool Overwrite, byte[] Definition, Property[] Properties, out CatalogItem ItemInfo, out Warning[] Warnings);

        [OperationContract(Action = ReportingService2010SoapClient.ServiceNamespace + "/CreateFolder", ReplyAction = "*")]
        ServerInfoHeader CreateFolder(TrustedUserHeader TrustedUserHeader, string Folder, string Parent, Property[] Properties, out CatalogItem ItemInfo);

        [OperationContract(Action = ReportingService2010SoapClient.ServiceNamespace + "/CreateDataSource", ReplyAction = "*")]
        ServerInfoHeader CreateDataSource(TrustedUserHeader TrustedUserHeader, string DataSource, string Parent, bool Overwrite, DataSourceDefinition Definition, Property[] Properties, out CatalogItem ItemInfo);

        [OperationContract(Action = ReportingService2010SoapClient.ServiceNamespace + "/DeleteItem", ReplyAction = "*")]
        ServerInfoHeader DeleteItem(TrustedUserHeader TrustedUserHeader, string ItemPath);
    }

    public partial class ReportingService2010SoapClient : ClientBase<ReportingService2010Soap>, ReportingService2010Soap
    {
        internal const string ServiceNamespace = "http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer";

        public ReportingService2010SoapClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public ServerInfoHeader ListChildren(TrustedUserHeader TrustedUserHeader, string ItemPath, bool Recursive, out CatalogItem[] CatalogItems)
        {
            return Channel.ListChildren(TrustedUserHeader, ItemPath, Recursive, out CatalogItems);
        }

        public ServerInfoHeader ListDependentItems(TrustedUserHeader TrustedUserHeader, string ItemPath, out CatalogItem[] CatalogItems)
        {
            return Channel.ListDependentItems(TrustedUserHeader, ItemPath, out CatalogItems);
        }

        public ServerInfoHeader ListItemTypes(TrustedUserHeader TrustedUserHeader, out string[] Types)
        {
            return Channel.ListItemTypes(TrustedUserHeader, out Types);
        }

        public ServerInfoHeader GetItemType(TrustedUserHeader TrustedUserHeader, string ItemPath, out string Type)
        {
            return Channel.GetItemType(TrustedUserHeader, ItemPath, out Type);
        }

        public ServerInfoHeader GetProperties(TrustedUserHeader TrustedUserHeader, ItemNamespaceHeader ItemNamespaceHeader, string ItemPath, Property[] Properties, out Property[] Values)
        {
            return Channel.GetProperties(TrustedUserHeader, ItemNamespaceHeader, ItemPath, Properties, out Values);
        }

        public ServerInfoHeader GetSystemProperties(TrustedUserHeader TrustedUserHeader, Property[] Properties, out Property[] Values)
        {
            return Channel.GetSystemProperties(TrustedUserHeader, Properties, out Values);
        }

        public ServerInfoHeader GetItemDefinition(TrustedUserHeader TrustedUserHeader, string ItemPath, out byte[] Definition)
        {
            return Channel.GetItemDefinition(TrustedUserHeader, ItemPath, out Definition);
        }

        public ServerInfoHeader GetItemReferences(TrustedUserHeader TrustedUserHeader, string ItemPath, string ReferenceItemType, out ItemReferenceData[] ItemReferences)
        {
            return Channel.GetItemReferences(TrustedUserHeader, ItemPath, ReferenceItemType, out ItemReferences);
        }

        public ServerInfoHeader SetItemReferences(TrustedUserHeader TrustedUserHeader, string ItemPath, ItemReference[] ItemReferences)
        {
            return Channel.SetItemReferences(TrustedUserHeader, ItemPath, ItemReferences);
        }

        public ServerInfoHeader GetItemDataSources(TrustedUserHeader TrustedUserHeader, string ItemPath, out DataSource[] DataSources)
        {
            return Channel.GetItemDataSources(TrustedUserHeader, ItemPath, out DataSources);
        }

        public ServerInfoHeader GetDataSourceContents(TrustedUserHeader TrustedUserHeader, string DataSource, out DataSourceDefinition Definition)
        {
            return Channel.GetDataSourceContents(TrustedUserHeader, DataSource, out Definition);
        }

        public ServerInfoHeader GetItemParameters(TrustedUserHeader TrustedUserHeader, string ItemPath, string HistoryID, bool ForRendering, ParameterValue[] Values, DataSourceCredentials[] Credentials, out ItemParameter[] Parameters)
        {
            return Channel.GetItemParameters(TrustedUserHeader, ItemPath, HistoryID, ForRendering, Values, Credentials, out Parameters);
        }

        public ServerInfoHeader CreateCatalogItem(TrustedUserHeader TrustedUserHeader, string ItemType, string Name, string Parent, bool Overwrite, byte[] Definition, Property[] Properties, out CatalogItem ItemInfo, out Warning[] Warnings)
        {
            return Channel.CreateCatalogItem(TrustedUserHeader, ItemType, Name, Parent, Overwrite, Definition, Properties, out ItemInfo, out Warnings);
        }

        public ServerInfoHeader CreateFolder(TrustedUserHeader TrustedUserHeader, string Folder, string Parent, Property[] Properties, out CatalogItem ItemInfo)
        {
            return Channel.CreateFolder(TrustedUserHeader, Folder, Parent, Properties, out ItemInfo);
        }

        public ServerInfoHeader CreateDataSource(TrustedUserHeader TrustedUserHeader, string DataSource, string Parent, bool Overwrite, DataSourceDefinition Definition, Property[] Properties, out CatalogItem ItemInfo)
        {
            return Channel.CreateDataSource(TrustedUserHeader, DataSource, Parent, Overwrite, Definition, Properties, out ItemInfo);
        }

        public ServerInfoHeader DeleteItem(TrustedUserHeader TrustedUserHeader, string ItemPath)
        {
            return Channel.DeleteItem(TrustedUserHeader, ItemPath);
        }
    }
}
