// The CRM 4.0 CrmService request and response messages its callers build and read, written from the callers
// (the project's wsdl-generated message classes are missing). Each holds only the members the callers use.
namespace GarbeNix.TaskFactory.Dynamics.CRMService
{
    using System;
    using System.Xml.Serialization;

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    [XmlInclude(typeof(AddItemCampaignActivityRequest))]
    [XmlInclude(typeof(AddItemCampaignRequest))]
    [XmlInclude(typeof(AddMemberListRequest))]
    [XmlInclude(typeof(AssignRequest))]
    [XmlInclude(typeof(CancelSalesOrderRequest))]
    [XmlInclude(typeof(ConvertSalesOrderToInvoiceRequest))]
    [XmlInclude(typeof(CreateRequest))]
    [XmlInclude(typeof(DeleteRequest))]
    [XmlInclude(typeof(FulfillSalesOrderRequest))]
    [XmlInclude(typeof(LoseOpportunityRequest))]
    [XmlInclude(typeof(RemoveItemCampaignActivityRequest))]
    [XmlInclude(typeof(RemoveItemCampaignRequest))]
    [XmlInclude(typeof(RemoveMemberListRequest))]
    [XmlInclude(typeof(RetrieveDuplicatesRequest))]
    [XmlInclude(typeof(SetBusinessSystemUserRequest))]
    [XmlInclude(typeof(SetParentBusinessUnitRequest))]
    [XmlInclude(typeof(SetParentSystemUserRequest))]
    [XmlInclude(typeof(SetStateDynamicEntityRequest))]
    [XmlInclude(typeof(SetStateOpportunityRequest))]
    [XmlInclude(typeof(SetStateSalesOrderRequest))]
    [XmlInclude(typeof(UpdateRequest))]
    [XmlInclude(typeof(WinOpportunityRequest))]
    public abstract class Request
    {
        [XmlArrayItem(IsNullable = false)]
        public OptionalParameter[] OptionalParameters;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    [XmlInclude(typeof(AddItemCampaignActivityResponse))]
    [XmlInclude(typeof(AddItemCampaignResponse))]
    [XmlInclude(typeof(AddMemberListResponse))]
    [XmlInclude(typeof(CreateResponse))]
    [XmlInclude(typeof(RetrieveDuplicatesResponse))]
    public abstract class Response
    {
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class BusinessEntityCollection
    {
        [XmlArrayItem(IsNullable = false)]
        public BusinessEntity[] BusinessEntities;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class AddItemCampaignActivityRequest : Request
    {
        public Guid CampaignActivityId;
        public Guid ItemId;
        public EntityName EntityName;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class AddItemCampaignRequest : Request
    {
        public Guid CampaignId;
        public Guid EntityId;
        public EntityName EntityName;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class AddMemberListRequest : Request
    {
        public Guid ListId;
        public Guid EntityId;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class AssignRequest : Request
    {
        public SecurityPrincipal Assignee;
        public TargetOwned Target;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class CancelSalesOrderRequest : Request
    {
        public orderclose OrderClose;
        public int Status;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class ConvertSalesOrderToInvoiceRequest : Request
    {
        public Guid SalesOrderId;
        public ColumnSetBase ColumnSet;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class CreateRequest : Request
    {
        public TargetCreate Target;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class DeleteRequest : Request
    {
        public TargetDelete Target;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class FulfillSalesOrderRequest : Request
    {
        public orderclose OrderClose;
        public int Status;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class LoseOpportunityRequest : Request
    {
        public opportunityclose OpportunityClose;
        public int Status;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class RemoveItemCampaignActivityRequest : Request
    {
        public Guid CampaignActivityId;
        public Guid ItemId;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class RemoveItemCampaignRequest : Request
    {
        public Guid CampaignId;
        public Guid EntityId;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class RemoveMemberListRequest : Request
    {
        public Guid ListId;
        public Guid EntityId;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class RetrieveDuplicatesRequest : Request
    {
        public BusinessEntity BusinessEntity;
        public string MatchingEntityName;
        public PagingInfo PagingInfo;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class SetBusinessSystemUserRequest : Request
    {
        public Guid BusinessId;
        public Guid UserId;
        public SecurityPrincipal ReassignPrincipal;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class SetParentBusinessUnitRequest : Request
    {
        public Guid BusinessUnitId;
        public Guid ParentId;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class SetParentSystemUserRequest : Request
    {
        public Guid UserId;
        public Guid ParentId;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class SetStateDynamicEntityRequest : Request
    {
        public Moniker Entity;
        public string State;
        public int Status;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class SetStateOpportunityRequest : Request
    {
        public Guid EntityId;
        public OpportunityState OpportunityState;
        public int OpportunityStatus;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class SetStateSalesOrderRequest : Request
    {
        public Guid EntityId;
        public SalesOrderState SalesOrderState;
        public int SalesOrderStatus;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class UpdateRequest : Request
    {
        public TargetUpdate Target;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class WinOpportunityRequest : Request
    {
        public opportunityclose OpportunityClose;
        public int Status;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class AddItemCampaignActivityResponse : Response
    {
        public Guid CampaignActivityItemId;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class AddItemCampaignResponse : Response
    {
        public Guid CampaignItemId;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class AddMemberListResponse : Response
    {
        public Guid Id;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class CreateResponse : Response
    {
        public Guid id;
    }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public class RetrieveDuplicatesResponse : Response
    {
        public BusinessEntityCollection DuplicateCollection;
    }

}
