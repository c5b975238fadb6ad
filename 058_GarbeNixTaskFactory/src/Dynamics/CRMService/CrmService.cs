// The CRM 4.0 CrmService web service client and the message and property types its callers use. The project's
// wsdl-generated proxy (Microsoft.Crm.Sdk.Messages.cs holds its TargetCreate part) is missing its client class and
// these types; written from the callers, with only the members they use. Execute and Fetch send real SOAP 1.1
// requests to Url through System.Web.Services.
namespace GarbeNix.TaskFactory.Dynamics.CRMService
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
    [WebServiceBinding(Name = "CrmServiceSoap", Namespace = CrmService.WebServicesNamespace)]
    [XmlInclude(typeof(BusinessEntity))]
    public class CrmService : SoapHttpClientProtocol
    {
        internal const string WebServicesNamespace = "http://schemas.microsoft.com/crm/2007/WebServices";
        internal const string CoreTypesNamespace = "http://schemas.microsoft.com/crm/2006/CoreTypes";
        internal const string QueryNamespace = "http://schemas.microsoft.com/crm/2006/Query";

        private CrmAuthenticationToken crmAuthenticationTokenValueField;

        public CrmService()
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
        public Response Execute(Request Request)
        {
            object[] results = Invoke("Execute", new object[] { Request });
            return (Response)results[0];
        }

        [SoapHeader("CrmAuthenticationTokenValue")]
        [SoapDocumentMethod(WebServicesNamespace + "/Fetch", RequestNamespace = WebServicesNamespace, ResponseNamespace = WebServicesNamespace, Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public string Fetch(string fetchXml)
        {
            object[] results = Invoke("Fetch", new object[] { fetchXml });
            return (string)results[0];
        }
    }

    [XmlType(Namespace = CrmService.CoreTypesNamespace)]
    [XmlRoot(Namespace = CrmService.WebServicesNamespace, IsNullable = false)]
    public class CrmAuthenticationToken : SoapHeader
    {
        public int AuthenticationType;
        public string CrmTicket;
        public string OrganizationName;
        public Guid CallerId;
    }

    // ----- business entities -----

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    [XmlInclude(typeof(DynamicEntity))]
    [XmlInclude(typeof(opportunityclose))]
    [XmlInclude(typeof(orderclose))]
    public abstract class BusinessEntity
    {
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class DynamicEntity : BusinessEntity
    {
        [XmlArrayItem(IsNullable = false)]
        public Property[] Properties;

        [XmlAttribute]
        public string Name;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class opportunityclose : BusinessEntity
    {
        public Lookup opportunityid;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class orderclose : BusinessEntity
    {
        public Lookup salesorderid;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class Moniker
    {
        public Guid Id;
        public string Name;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class SecurityPrincipal
    {
        public SecurityPrincipalType Type;
        public Guid PrincipalId;
    }

    [XmlType(Namespace = CrmService.CoreTypesNamespace)]
    public enum SecurityPrincipalType
    {
        User,
        Team,
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public enum OpportunityState
    {
        Open,
        Won,
        Lost,
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public enum SalesOrderState
    {
        Active,
        Submitted,
        Canceled,
        Fulfilled,
        Invoiced,
    }

    // ----- query types -----

    [XmlType(Namespace = CrmService.QueryNamespace)]
    [XmlInclude(typeof(ColumnSet))]
    public abstract class ColumnSetBase
    {
    }

    [XmlType(Namespace = CrmService.QueryNamespace)]
    public class ColumnSet : ColumnSetBase
    {
        [XmlArrayItem("Attribute", IsNullable = false)]
        public string[] Attributes;
    }

    [XmlType(Namespace = CrmService.QueryNamespace)]
    public class PagingInfo
    {
        public int Count;
        public int PageNumber;
        public string PagingCookie;
    }

    // ----- values -----

    [XmlType(Namespace = CrmService.CoreTypesNamespace)]
    public class CrmBoolean
    {
        [XmlAttribute] public bool IsNull;
        [XmlIgnore] public bool IsNullSpecified;
        [XmlText] public bool Value;
    }

    [XmlType(Namespace = CrmService.CoreTypesNamespace)]
    public class CrmDateTime
    {
        [XmlAttribute] public bool IsNull;
        [XmlIgnore] public bool IsNullSpecified;
        [XmlText] public string Value;
    }

    [XmlType(Namespace = CrmService.CoreTypesNamespace)]
    public class CrmDecimal
    {
        [XmlAttribute] public bool IsNull;
        [XmlIgnore] public bool IsNullSpecified;
        [XmlText] public decimal Value;
    }

    [XmlType(Namespace = CrmService.CoreTypesNamespace)]
    public class CrmFloat
    {
        [XmlAttribute] public bool IsNull;
        [XmlIgnore] public bool IsNullSpecified;
        [XmlText] public double Value;
    }

    [XmlType(Namespace = CrmService.CoreTypesNamespace)]
    public class CrmMoney
    {
        [XmlAttribute] public bool IsNull;
        [XmlIgnore] public bool IsNullSpecified;
        [XmlText] public decimal Value;
    }

    [XmlType(Namespace = CrmService.CoreTypesNamespace)]
    public class CrmNumber
    {
        [XmlAttribute] public bool IsNull;
        [XmlIgnore] public bool IsNullSpecified;
        [XmlText] public int Value;
    }

    [XmlType(Namespace = CrmService.CoreTypesNamespace)]
    public class Picklist
    {
        [XmlAttribute] public bool IsNull;
        [XmlIgnore] public bool IsNullSpecified;
        [XmlAttribute] public string name;
        [XmlText] public int Value;
    }

    [XmlType(Namespace = CrmService.CoreTypesNamespace)]
    public class Status
    {
        [XmlAttribute] public bool IsNull;
        [XmlIgnore] public bool IsNullSpecified;
        [XmlAttribute] public string name;
        [XmlText] public int Value;
    }

    [XmlType(Namespace = CrmService.CoreTypesNamespace)]
    public class Key
    {
        [XmlText] public Guid Value;
    }

    [XmlType(Namespace = CrmService.CoreTypesNamespace)]
    public class UniqueIdentifier
    {
        [XmlAttribute] public bool IsNull;
        [XmlIgnore] public bool IsNullSpecified;
        [XmlText] public Guid Value;
    }

    [XmlType(Namespace = CrmService.CoreTypesNamespace)]
    [XmlInclude(typeof(Customer))]
    [XmlInclude(typeof(Owner))]
    public class Lookup
    {
        [XmlAttribute] public bool IsNull;
        [XmlIgnore] public bool IsNullSpecified;
        [XmlAttribute] public string type;
        [XmlAttribute] public string name;
        [XmlText] public Guid Value;
    }

    [XmlType(Namespace = CrmService.CoreTypesNamespace)]
    public class Customer
    {
        [XmlAttribute] public bool IsNull;
        [XmlIgnore] public bool IsNullSpecified;
        [XmlAttribute] public string type;
        [XmlAttribute] public string name;
        [XmlText] public Guid Value;
    }

    [XmlType(Namespace = CrmService.CoreTypesNamespace)]
    public class Owner
    {
        [XmlAttribute] public bool IsNull;
        [XmlIgnore] public bool IsNullSpecified;
        [XmlAttribute] public string type;
        [XmlAttribute] public string name;
        [XmlText] public Guid Value;
    }

    [XmlType(Namespace = CrmService.CoreTypesNamespace)]
    public class EntityNameReference
    {
        [XmlAttribute] public bool IsNull;
        [XmlIgnore] public bool IsNullSpecified;
        [XmlText] public string Value;
    }

    // ----- dynamic entity properties -----

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    [XmlInclude(typeof(CrmBooleanProperty))]
    [XmlInclude(typeof(CrmDateTimeProperty))]
    [XmlInclude(typeof(CrmDecimalProperty))]
    [XmlInclude(typeof(CrmFloatProperty))]
    [XmlInclude(typeof(CrmMoneyProperty))]
    [XmlInclude(typeof(CrmNumberProperty))]
    [XmlInclude(typeof(CustomerProperty))]
    [XmlInclude(typeof(DynamicEntityArrayProperty))]
    [XmlInclude(typeof(EntityNameReferenceProperty))]
    [XmlInclude(typeof(KeyProperty))]
    [XmlInclude(typeof(LookupProperty))]
    [XmlInclude(typeof(OwnerProperty))]
    [XmlInclude(typeof(PicklistProperty))]
    [XmlInclude(typeof(StateProperty))]
    [XmlInclude(typeof(StatusProperty))]
    [XmlInclude(typeof(StringProperty))]
    [XmlInclude(typeof(UniqueIdentifierProperty))]
    public abstract class Property
    {
        [XmlAttribute] public string Name;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class CrmBooleanProperty : Property { public CrmBoolean Value; }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class CrmDateTimeProperty : Property { public CrmDateTime Value; }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class CrmDecimalProperty : Property { public CrmDecimal Value; }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class CrmFloatProperty : Property { public CrmFloat Value; }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class CrmMoneyProperty : Property { public CrmMoney Value; }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class CrmNumberProperty : Property { public CrmNumber Value; }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class CustomerProperty : Property { public Customer Value; }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class DynamicEntityArrayProperty : Property { [XmlArrayItem(IsNullable = false)] public DynamicEntity[] Value; }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class EntityNameReferenceProperty : Property { public EntityNameReference Value; }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class KeyProperty : Property { public Key Value; }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class LookupProperty : Property { public Lookup Value; }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class OwnerProperty : Property { public Owner Value; }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class PicklistProperty : Property { public Picklist Value; }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class StateProperty : Property { public string Value; }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class StatusProperty : Property { public Status Value; }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class StringProperty : Property { public string Value; }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class UniqueIdentifierProperty : Property { public UniqueIdentifier Value; }

    // ----- targets -----

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class TargetCreateDynamic : TargetCreate
    {
        public BusinessEntity Entity;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    [XmlInclude(typeof(TargetUpdateDynamic))]
    public abstract class TargetUpdate
    {
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class TargetUpdateDynamic : TargetUpdate
    {
        public BusinessEntity Entity;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    [XmlInclude(typeof(TargetDeleteDynamic))]
    public abstract class TargetDelete
    {
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class TargetDeleteDynamic : TargetDelete
    {
        public string EntityName;
        public Guid EntityId;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    [XmlInclude(typeof(TargetOwnedDynamic))]
    public abstract class TargetOwned
    {
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class TargetOwnedDynamic : TargetOwned
    {
        public string EntityName;
        public Guid EntityId;
    }

    // ----- optional parameters -----

    [XmlType(Namespace = CrmService.CoreTypesNamespace)]
    [XmlInclude(typeof(CreateDuplicatesOptionalParameter))]
    [XmlInclude(typeof(PersistInSyncOptionalParameter))]
    public abstract class OptionalParameter
    {
    }

    [XmlType(Namespace = CrmService.CoreTypesNamespace)]
    public class CreateDuplicatesOptionalParameter : OptionalParameter
    {
        public bool Value;
    }

    [XmlType(Namespace = CrmService.CoreTypesNamespace)]
    public class PersistInSyncOptionalParameter : OptionalParameter
    {
        public bool Value;
    }
}
