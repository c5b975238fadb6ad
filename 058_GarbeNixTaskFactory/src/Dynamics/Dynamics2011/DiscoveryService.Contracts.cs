// The CRM 2011 DiscoveryService contract and the discovery messages its callers use, missing from the project's
// svcutil-generated proxy (DynamicsDiscoveryDataContract_Ref.cs holds the rest). Written from the callers, with
// only the members they use.
namespace GarbeNix.TaskFactory.Dynamics.Dynamics2011
{
    using System.Runtime.Serialization;
    using System.ServiceModel;

    internal static class DiscoveryNamespaces
    {
        internal const string Discovery = "http://schemas.microsoft.com/xrm/2011/Contracts/Discovery";
        internal const string Services = "http://schemas.microsoft.com/xrm/2011/Contracts/Services";
    }

    [ServiceContract(Namespace = DiscoveryNamespaces.Services, Name = "IDiscoveryService")]
    public interface IDiscoveryService
    {
        [OperationContract(Action = DiscoveryNamespaces.Services + "/IDiscoveryService/Execute", ReplyAction = DiscoveryNamespaces.Services + "/IDiscoveryService/ExecuteResponse")]
        [FaultContract(typeof(DiscoveryServiceFault), Action = DiscoveryNamespaces.Services + "/IDiscoveryService/ExecuteDiscoveryServiceFaultFault", Name = "DiscoveryServiceFault", Namespace = "http://schemas.microsoft.com/xrm/2011/Contracts")]
        DiscoveryResponse Execute(DiscoveryRequest request);
    }

    [DataContract(Namespace = DiscoveryNamespaces.Discovery)]
    [KnownType(typeof(RetrieveOrganizationsRequest))]
    public class DiscoveryRequest
    {
    }

    [DataContract(Namespace = DiscoveryNamespaces.Discovery)]
    [KnownType(typeof(RetrieveOrganizationsResponse))]
    public class DiscoveryResponse
    {
    }

    [DataContract(Namespace = DiscoveryNamespaces.Discovery)]
    public class RetrieveOrganizationsRequest : DiscoveryRequest
    {
        [DataMember] public OrganizationRelease Release { get; set; }
        [DataMember] public OrganizationState AccessType { get; set; }
    }

    [DataContract(Namespace = DiscoveryNamespaces.Discovery)]
    public class RetrieveOrganizationsResponse : DiscoveryResponse
    {
        [DataMember] public OrganizationDetailCollection Details { get; set; }
    }

    [DataContract(Namespace = DiscoveryNamespaces.Discovery)]
    public class OrganizationDetail
    {
        [DataMember] public System.Guid OrganizationId { get; set; }
        [DataMember] public string FriendlyName { get; set; }
        [DataMember] public string UniqueName { get; set; }
        [DataMember] public string UrlName { get; set; }
        [DataMember] public EndpointCollection Endpoints { get; set; }
    }

    [DataContract(Namespace = DiscoveryNamespaces.Discovery)]
    public enum EndpointType { [EnumMember] OrganizationService, [EnumMember] OrganizationDataService, [EnumMember] WebApplication }

    [DataContract(Namespace = DiscoveryNamespaces.Discovery)]
    public enum OrganizationRelease { [EnumMember] Current, [EnumMember] V5 }

    [DataContract(Namespace = DiscoveryNamespaces.Discovery)]
    public enum OrganizationState { [EnumMember] Enabled, [EnumMember] Disabled }
}
