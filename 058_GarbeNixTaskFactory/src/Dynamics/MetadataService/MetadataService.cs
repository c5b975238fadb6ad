// The CRM 4.0 MetadataService web service client and the metadata types its callers use. The project's
// wsdl-generated proxy for this service is missing; written from the callers, with only the members they use.
// Execute sends a real SOAP 1.1 request to Url through System.Web.Services.
namespace GarbeNix.TaskFactory.Dynamics.MetadataService
{
    using System;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Web.Services;
    using System.Web.Services.Description;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;

    [DebuggerStepThrough]
    [DesignerCategory("code")]
    [WebServiceBinding(Name = "MetadataServiceSoap", Namespace = MetadataService.WebServicesNamespace)]
    public class MetadataService : SoapHttpClientProtocol
    {
        internal const string WebServicesNamespace = "http://schemas.microsoft.com/crm/2007/WebServices";
        internal const string CoreTypesNamespace = "http://schemas.microsoft.com/crm/2006/CoreTypes";
        internal const string MetadataNamespace = "http://schemas.microsoft.com/crm/2007/WebServices";

        private CrmAuthenticationToken crmAuthenticationTokenValueField;

        public MetadataService()
        {
            Url = string.Empty;
        }

        public CrmAuthenticationToken CrmAuthenticationTokenValue
        {
            get { return crmAuthenticationTokenValueField; }
            set { crmAuthenticationTokenValueField = value; }
        }

        [SoapHeader("CrmAuthenticationTokenValue")]
        [SoapDocumentMethod(WebServicesNamespace + "/Execute", RequestNamespace = WebServicesNamespace, ResponseNamespace = WebServicesNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        [return: XmlElement("Response")]
        public MetadataServiceResponse Execute(MetadataServiceRequest Request)
        {
            object[] results = Invoke("Execute", new object[] { Request });
            return (MetadataServiceResponse)results[0];
        }
    }

    [XmlType(Namespace = MetadataService.CoreTypesNamespace)]
    [XmlRoot(Namespace = MetadataService.WebServicesNamespace, IsNullable = false)]
    public class CrmAuthenticationToken : SoapHeader
    {
        public int AuthenticationType;
        public string CrmTicket;
        public string OrganizationName;
        public Guid CallerId;
    }

    // ----- messages -----

    [XmlType(Namespace = MetadataService.WebServicesNamespace)]
    [XmlInclude(typeof(RetrieveAllEntitiesRequest))]
    [XmlInclude(typeof(RetrieveAttributeRequest))]
    [XmlInclude(typeof(RetrieveEntityRequest))]
    public abstract class MetadataServiceRequest
    {
    }

    [XmlType(Namespace = MetadataService.WebServicesNamespace)]
    [XmlInclude(typeof(RetrieveAllEntitiesResponse))]
    [XmlInclude(typeof(RetrieveAttributeResponse))]
    [XmlInclude(typeof(RetrieveEntityResponse))]
    public abstract class MetadataServiceResponse
    {
    }

    [XmlType(Namespace = MetadataService.WebServicesNamespace)]
    public class RetrieveAllEntitiesRequest : MetadataServiceRequest
    {
        public MetadataItems MetadataItems;
        public bool RetrieveAsIfPublished;
    }

    [XmlType(Namespace = MetadataService.WebServicesNamespace)]
    public class RetrieveAllEntitiesResponse : MetadataServiceResponse
    {
        public EntityMetadata[] CrmMetadata;
    }

    [XmlType(Namespace = MetadataService.WebServicesNamespace)]
    public class RetrieveAttributeRequest : MetadataServiceRequest
    {
        public string EntityLogicalName;
        public string LogicalName;
        public bool RetrieveAsIfPublished;
    }

    [XmlType(Namespace = MetadataService.WebServicesNamespace)]
    public class RetrieveAttributeResponse : MetadataServiceResponse
    {
        public AttributeMetadata AttributeMetadata;
    }

    [XmlType(Namespace = MetadataService.WebServicesNamespace)]
    public class RetrieveEntityRequest : MetadataServiceRequest
    {
        public EntityItems EntityItems;
        public string LogicalName;
        public bool RetrieveAsIfPublished;
    }

    [XmlType(Namespace = MetadataService.WebServicesNamespace)]
    public class RetrieveEntityResponse : MetadataServiceResponse
    {
        public EntityMetadata EntityMetadata;
    }

    [Flags]
    [XmlType(Namespace = MetadataService.MetadataNamespace)]
    public enum MetadataItems
    {
        EntitiesOnly = 1,
        IncludeAttributes = 2,
        IncludePrivileges = 4,
        IncludeRelationships = 8,
        All = 16,
    }

    [Flags]
    [XmlType(Namespace = MetadataService.MetadataNamespace)]
    public enum EntityItems
    {
        EntityOnly = 1,
        IncludeAttributes = 2,
        IncludePrivileges = 4,
        IncludeRelationships = 8,
        All = 16,
    }

    // ----- metadata -----

    [XmlType(Namespace = MetadataService.MetadataNamespace)]
    public class EntityMetadata
    {
        public string LogicalName;
        public string PrimaryKey;
        public int? ObjectTypeCode;
        public bool? IsImportable;
        public bool? IsCustomEntity;
        public SecurityPrivilegeMetadata[] Privileges;
        public AttributeMetadata[] Attributes;
    }

    [XmlType(Namespace = MetadataService.MetadataNamespace)]
    public class SecurityPrivilegeMetadata
    {
        public PrivilegeType? PrivilegeType;
        public string Name;
    }

    [XmlType(Namespace = MetadataService.MetadataNamespace)]
    [XmlInclude(typeof(StringAttributeMetadata))]
    [XmlInclude(typeof(MemoAttributeMetadata))]
    [XmlInclude(typeof(LookupAttributeMetadata))]
    [XmlInclude(typeof(StateAttributeMetadata))]
    public class AttributeMetadata
    {
        public string LogicalName;
        public string EntityLogicalName;
        public AttributeType? AttributeType;
        public bool? ValidForCreate;
        public bool? ValidForRead;
        public bool? ValidForUpdate;
    }

    [XmlType(Namespace = MetadataService.MetadataNamespace)]
    public class StringAttributeMetadata : AttributeMetadata
    {
        public int? MaxLength;
    }

    [XmlType(Namespace = MetadataService.MetadataNamespace)]
    public class MemoAttributeMetadata : AttributeMetadata
    {
        public int? MaxLength;
    }

    [XmlType(Namespace = MetadataService.MetadataNamespace)]
    public class LookupAttributeMetadata : AttributeMetadata
    {
        [XmlArrayItem("Target")]
        public string[] Targets;
    }

    [XmlType(Namespace = MetadataService.MetadataNamespace)]
    public class StateAttributeMetadata : AttributeMetadata
    {
        public StateOption[] Options;
    }

    [XmlType(Namespace = MetadataService.MetadataNamespace)]
    public class StateOption
    {
        public string InvariantName;
        public int? Value;
    }

    [XmlType(Namespace = MetadataService.MetadataNamespace)]
    public enum AttributeType
    {
        Boolean,
        Customer,
        DateTime,
        Decimal,
        Float,
        Integer,
        Internal,
        Lookup,
        Memo,
        Money,
        Owner,
        PartyList,
        Picklist,
        PrimaryKey,
        State,
        Status,
        String,
        UniqueIdentifier,
        Virtual,
        CalendarRules,
    }

    [XmlType(Namespace = MetadataService.MetadataNamespace)]
    public enum PrivilegeType
    {
        None,
        Create,
        Read,
        Write,
        Delete,
        Assign,
        Share,
        Append,
        AppendTo,
    }
}
