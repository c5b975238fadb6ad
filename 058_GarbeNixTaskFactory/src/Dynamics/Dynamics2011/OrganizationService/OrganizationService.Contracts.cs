// Data contracts of the CRM 2011 OrganizationService that the project's svcutil-generated proxy names (fields and
// KnownType lists of the generated files) and its callers use, and that are missing. Written from those callers,
// as plain [DataContract] types with only the members they use.
namespace GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;

    internal static class XrmNamespaces
    {
        internal const string Contracts = "http://schemas.microsoft.com/xrm/2011/Contracts";
        internal const string Metadata = "http://schemas.microsoft.com/xrm/2011/Metadata";
        internal const string MetadataQuery = "http://schemas.microsoft.com/xrm/2011/Metadata/Query";
        internal const string Contracts2012 = "http://schemas.microsoft.com/xrm/2012/Contracts";
        internal const string Crm2011 = "http://schemas.microsoft.com/crm/2011/Contracts";
    }

    [DataContract(Name = "KeyValuePairOf{0}{1}", Namespace = "http://schemas.datacontract.org/2004/07/System.Collections.Generic")]
    public class KeyValuePair<TKey, TValue>
    {
        public KeyValuePair()
        {
        }

        public KeyValuePair(TKey key, TValue value)
        {
            Key = key;
            Value = value;
        }

        [DataMember(Name = "key")] public TKey Key { get; set; }
        [DataMember(Name = "value")] public TValue Value { get; set; }
    }

    /// <summary>Reads and writes a key of the generated string-keyed collections.</summary>
    public static class CollectionExtensions
    {
        public static object GetItem(List<System.Collections.Generic.KeyValuePair<string, object>> collection, string key)
        {
            int index = collection.FindIndex(item => item.Key == key);
            if (index < 0)
            {
                throw new KeyNotFoundException(string.Format("The key '{0}' was not present.", key));
            }
            return collection[index].Value;
        }

        public static void SetItem(List<System.Collections.Generic.KeyValuePair<string, object>> collection, string key, object value)
        {
            int index = collection.FindIndex(item => item.Key == key);
            if (index < 0)
            {
                collection.Add(new System.Collections.Generic.KeyValuePair<string, object>(key, value));
            }
            else
            {
                collection[index] = new System.Collections.Generic.KeyValuePair<string, object>(key, value);
            }
        }
    }

    // ----- records -----

    [DataContract(Namespace = XrmNamespaces.Contracts)]
    public class Entity
    {
        [DataMember] public string LogicalName { get; set; }
        [DataMember] public Guid Id { get; set; }
        [DataMember] public AttributeCollection Attributes { get; set; } = new AttributeCollection();
        [DataMember] public FormattedValueCollection FormattedValues { get; set; } = new FormattedValueCollection();
    }

    [CollectionDataContract(Namespace = XrmNamespaces.Contracts, ItemName = "KeyValuePairOfstringanyType")]
    public class AttributeCollection : List<KeyValuePair<string, object>>
    {
    }

    [CollectionDataContract(Namespace = XrmNamespaces.Contracts, ItemName = "KeyValuePairOfstringstring")]
    public class FormattedValueCollection : List<KeyValuePair<string, string>>
    {
    }

    [DataContract(Namespace = XrmNamespaces.Contracts)]
    public class EntityCollection
    {
        [DataMember] public string EntityName { get; set; }
        [DataMember] public Entity[] Entities { get; set; }
        [DataMember] public bool MoreRecords { get; set; }
        [DataMember] public string PagingCookie { get; set; }
    }

    [DataContract(Namespace = XrmNamespaces.Contracts)]
    public class EntityReference
    {
        [DataMember] public Guid Id { get; set; }
        [DataMember] public string LogicalName { get; set; }
        [DataMember] public string Name { get; set; }
    }

    [DataContract(Namespace = XrmNamespaces.Contracts)]
    public class OptionSetValue
    {
        [DataMember] public int Value { get; set; }
    }

    [DataContract(Namespace = XrmNamespaces.Contracts)]
    public class Money
    {
        [DataMember] public decimal Value { get; set; }
    }

    [DataContract(Namespace = XrmNamespaces.Contracts)]
    public class AliasedValue
    {
        [DataMember] public string AttributeLogicalName { get; set; }
        [DataMember] public string EntityLogicalName { get; set; }
        [DataMember] public object Value { get; set; }
    }

    [DataContract(Namespace = XrmNamespaces.Contracts)]
    public class Relationship
    {
        [DataMember] public string SchemaName { get; set; }
    }

    [DataContract(Namespace = XrmNamespaces.Contracts)]
    public class PagingInfo
    {
        [DataMember] public int Count { get; set; }
        [DataMember] public int PageNumber { get; set; }
        [DataMember] public string PagingCookie { get; set; }
        [DataMember] public bool ReturnTotalRecordCount { get; set; }
    }

    [DataContract(Namespace = XrmNamespaces.Contracts)]
    public class ConditionExpression
    {
        [DataMember] public string AttributeName { get; set; }
        [DataMember] public string Operator { get; set; }
        [DataMember] public object[] Values { get; set; }
    }

    [DataContract(Namespace = XrmNamespaces.Contracts)]
    public class OrderExpression
    {
        [DataMember] public string AttributeName { get; set; }
        [DataMember] public string OrderType { get; set; }
    }

    [DataContract(Namespace = XrmNamespaces.Contracts)]
    public class QueryByAttribute : QueryBase
    {
    }

    [DataContract(Namespace = XrmNamespaces.Contracts)]
    public enum LogicalOperator { [EnumMember] And, [EnumMember] Or }

    [DataContract(Namespace = XrmNamespaces.Contracts)]
    public enum JoinOperator { [EnumMember] Inner, [EnumMember] LeftOuter, [EnumMember] Natural }

    // ----- ExecuteMultiple and change tracking -----

    [DataContract(Namespace = XrmNamespaces.Contracts2012)]
    public class ExecuteMultipleSettings
    {
        [DataMember] public bool ContinueOnError { get; set; }
        [DataMember] public bool ReturnResponses { get; set; }
    }

    [DataContract(Namespace = XrmNamespaces.Contracts2012)]
    public class ExecuteMultipleResponseItem
    {
        [DataMember] public int RequestIndex { get; set; }
        [DataMember] public OrganizationResponse Response { get; set; }
        [DataMember] public OrganizationServiceFault Fault { get; set; }
    }

    [DataContract(Namespace = XrmNamespaces.Contracts)]
    public class BusinessEntityChanges
    {
        [DataMember] public BusinessEntityChangesCollection Changes { get; set; }
        [DataMember] public bool MoreRecords { get; set; }
        [DataMember] public string PagingCookie { get; set; }
        [DataMember] public string DataToken { get; set; }
    }

    [CollectionDataContract(Namespace = XrmNamespaces.Contracts, ItemName = "IChangedItem")]
    [KnownType(typeof(NewOrUpdatedItem))]
    [KnownType(typeof(RemovedOrDeletedItem))]
    public class BusinessEntityChangesCollection : List<IChangedItem>
    {
    }

    public interface IChangedItem
    {
        ChangeType Type { get; }
    }

    [DataContract(Namespace = XrmNamespaces.Contracts)]
    public enum ChangeType { [EnumMember] NewOrUpdated, [EnumMember] RemoveOrDeleted }

    [DataContract(Namespace = XrmNamespaces.Contracts)]
    public class NewOrUpdatedItem : IChangedItem
    {
        public ChangeType Type { get { return ChangeType.NewOrUpdated; } }
        [DataMember] public Entity NewOrUpdatedEntity { get; set; }
    }

    [DataContract(Namespace = XrmNamespaces.Contracts)]
    public class RemovedOrDeletedItem : IChangedItem
    {
        public ChangeType Type { get { return ChangeType.RemoveOrDeleted; } }
        [DataMember] public EntityReference RemovedItem { get; set; }
    }

    [DataContract(Namespace = XrmNamespaces.Contracts)]
    public class OrganizationServiceFault : BaseServiceFault
    {
        [DataMember] public OrganizationServiceFault InnerFault { get; set; }
        [DataMember] public string TraceText { get; set; }
    }

    // ----- labels and managed properties -----

    [DataContract(Namespace = XrmNamespaces.Contracts)]
    public class Label
    {
        [DataMember] public LocalizedLabel[] LocalizedLabels { get; set; }
        [DataMember] public LocalizedLabel UserLocalizedLabel { get; set; }
    }

    [DataContract(Namespace = XrmNamespaces.Metadata)]
    public class LocalizedLabel : MetadataBase
    {
        [DataMember] public string Label { get; set; }
        [DataMember] public int LanguageCode { get; set; }
    }

    [DataContract(Namespace = XrmNamespaces.Metadata)]
    public class ManagedPropertyMetadata : MetadataBase
    {
        [DataMember] public string LogicalName { get; set; }
    }

    [DataContract(Namespace = XrmNamespaces.Contracts)]
    public class BooleanManagedProperty
    {
        [DataMember] public bool Value { get; set; }
        [DataMember] public bool CanBeChanged { get; set; }
        [DataMember] public string ManagedPropertyLogicalName { get; set; }
    }

    [DataContract(Namespace = XrmNamespaces.Metadata)]
    public class SecurityPrivilegeMetadata
    {
        [DataMember] public string Name { get; set; }
        [DataMember] public Guid PrivilegeId { get; set; }
        [DataMember] public PrivilegeType PrivilegeType { get; set; }
    }

    [DataContract(Namespace = XrmNamespaces.Metadata)]
    public enum PrivilegeType { [EnumMember] None, [EnumMember] Create, [EnumMember] Read, [EnumMember] Write, [EnumMember] Delete, [EnumMember] Assign, [EnumMember] Share, [EnumMember] Append, [EnumMember] AppendTo }

    [Flags]
    [DataContract(Namespace = XrmNamespaces.Metadata)]
    public enum EntityFilters { [EnumMember] Default = 1, [EnumMember] Entity = 1, [EnumMember] Attributes = 2, [EnumMember] Privileges = 4, [EnumMember] Relationships = 8, [EnumMember] All = 15 }

    [DataContract(Namespace = XrmNamespaces.Metadata)]
    public enum AttributeTypeCode { [EnumMember] Boolean, [EnumMember] Customer, [EnumMember] DateTime, [EnumMember] Decimal, [EnumMember] Double, [EnumMember] Integer, [EnumMember] Lookup, [EnumMember] Memo, [EnumMember] Money, [EnumMember] Owner, [EnumMember] PartyList, [EnumMember] Picklist, [EnumMember] State, [EnumMember] Status, [EnumMember] String, [EnumMember] Uniqueidentifier, [EnumMember] CalendarRules, [EnumMember] Virtual, [EnumMember] BigInt, [EnumMember] ManagedProperty, [EnumMember] EntityName }

    [DataContract(Namespace = XrmNamespaces.Metadata)]
    public enum AttributeRequiredLevel { [EnumMember] None, [EnumMember] SystemRequired, [EnumMember] ApplicationRequired, [EnumMember] Recommended }

    [DataContract(Namespace = XrmNamespaces.Metadata)]
    public enum StringFormat { [EnumMember] Email, [EnumMember] Text, [EnumMember] TextArea, [EnumMember] Url, [EnumMember] TickerSymbol, [EnumMember] PhoneticGuide, [EnumMember] VersionNumber, [EnumMember] Phone }

    [DataContract(Namespace = XrmNamespaces.Metadata)]
    public enum IntegerFormat { [EnumMember] None, [EnumMember] Duration, [EnumMember] TimeZone, [EnumMember] Language, [EnumMember] Locale }

    [DataContract(Namespace = XrmNamespaces.Metadata)]
    public enum DateTimeFormat { [EnumMember] DateOnly, [EnumMember] DateAndTime }

    [DataContract(Namespace = XrmNamespaces.Metadata)]
    public enum ImeMode { [EnumMember] Auto, [EnumMember] Inactive, [EnumMember] Active, [EnumMember] Disabled }

    [DataContract(Namespace = XrmNamespaces.Metadata)]
    public enum OptionSetType { [EnumMember] Picklist, [EnumMember] State, [EnumMember] Status, [EnumMember] Boolean }

    [DataContract(Namespace = XrmNamespaces.Metadata)]
    public enum CascadeType { [EnumMember] NoCascade, [EnumMember] Cascade, [EnumMember] Active, [EnumMember] UserOwned, [EnumMember] RemoveLink, [EnumMember] Restrict }

    [DataContract(Namespace = XrmNamespaces.Metadata)]
    public enum AssociatedMenuBehavior { [EnumMember] UseCollectionName, [EnumMember] UseLabel, [EnumMember] DoNotDisplay }

    [DataContract(Namespace = XrmNamespaces.Metadata)]
    public enum AssociatedMenuGroup { [EnumMember] Details, [EnumMember] Sales, [EnumMember] Service, [EnumMember] Marketing }

    [Flags]
    [DataContract(Namespace = XrmNamespaces.Metadata)]
    public enum OwnershipTypes { [EnumMember] None = 0, [EnumMember] UserOwned = 1, [EnumMember] TeamOwned = 2, [EnumMember] BusinessOwned = 4, [EnumMember] OrganizationOwned = 8, [EnumMember] BusinessParented = 16 }

    [Flags]
    [DataContract(Namespace = XrmNamespaces.Metadata)]
    public enum SecurityTypes { [EnumMember] None = 0, [EnumMember] Append = 1, [EnumMember] ParentChild = 2, [EnumMember] Pointer = 4, [EnumMember] Inheritance = 8 }

    // ----- metadata queries -----

    [DataContract(Namespace = XrmNamespaces.MetadataQuery)]
    public class MetadataQueryExpression : IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    {
        public ExtensionDataObject ExtensionData { get; set; }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged(string propertyName)
        {
            System.ComponentModel.PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [DataContract(Namespace = XrmNamespaces.MetadataQuery)]
    public class AttributeQueryExpression : MetadataQueryExpression
    {
    }

    [DataContract(Namespace = XrmNamespaces.MetadataQuery)]
    public class RelationshipQueryExpression : MetadataQueryExpression
    {
    }

    [DataContract(Namespace = XrmNamespaces.MetadataQuery)]
    public class LabelQueryExpression
    {
        [DataMember] public int[] FilterLanguages { get; set; }
    }

    [Flags]
    [DataContract(Namespace = XrmNamespaces.MetadataQuery)]
    public enum DeletedMetadataFilters { [EnumMember] Default = 1, [EnumMember] Entity = 1, [EnumMember] Attribute = 2, [EnumMember] Relationship = 4, [EnumMember] Label = 8, [EnumMember] OptionSet = 16, [EnumMember] All = 31 }

    // ----- types the generated request/response KnownType lists name; no caller reads their members -----

    [Flags]
    [DataContract(Namespace = XrmNamespaces.Crm2011)] public enum AccessRights { [EnumMember] None = 0, [EnumMember] ReadAccess = 1, [EnumMember] WriteAccess = 2 }
    [DataContract(Namespace = XrmNamespaces.Crm2011)] public class AppointmentRequest { }
    [CollectionDataContract(Namespace = XrmNamespaces.Crm2011)] public class AttributePrivilegeCollection : List<object> { }
    [DataContract(Namespace = XrmNamespaces.Crm2011)] public class AuditDetail { }
    [CollectionDataContract(Namespace = XrmNamespaces.Crm2011)] public class AuditDetailCollection : List<AuditDetail> { }
    [CollectionDataContract(Namespace = XrmNamespaces.Crm2011)] public class AuditPartitionDetailCollection : List<object> { }
    [DataContract(Namespace = XrmNamespaces.Crm2011)] public class OrganizationResources { }
    [DataContract(Namespace = XrmNamespaces.Crm2011)] public class PrincipalAccess { }
    [DataContract(Namespace = XrmNamespaces.Crm2011)] public enum PropagationOwnershipOptions { [EnumMember] None, [EnumMember] Caller, [EnumMember] ListMemberOwner }
    [CollectionDataContract(Namespace = XrmNamespaces.Contracts)] public class RelationshipQueryCollection : List<object> { }
    [Flags]
    [DataContract(Namespace = XrmNamespaces.Crm2011)] public enum RibbonLocationFilters { [EnumMember] Form = 1, [EnumMember] HomepageGrid = 2, [EnumMember] SubGrid = 4, [EnumMember] All = 7 }
    [DataContract(Namespace = XrmNamespaces.Crm2011)] public enum RollupType { [EnumMember] None, [EnumMember] Related, [EnumMember] Extended }
    [DataContract(Namespace = XrmNamespaces.Crm2011)] public class SearchResults { }
    [DataContract(Namespace = XrmNamespaces.Crm2011)] public enum TargetFieldType { [EnumMember] All, [EnumMember] ValidForCreate, [EnumMember] ValidForUpdate, [EnumMember] ValidForRead }
    [DataContract(Namespace = XrmNamespaces.Crm2011)] public class ValidationResult { }
}
