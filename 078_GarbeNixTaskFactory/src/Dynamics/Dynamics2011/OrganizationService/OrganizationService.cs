namespace GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ManyToManyRelationshipMetadata", Namespace="http://schemas.microsoft.com/xrm/2011/Metadata")]
    [System.SerializableAttribute()]
    public class ManyToManyRelationshipMetadata : GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.RelationshipMetadataBase {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AssociatedMenuConfiguration Entity1AssociatedMenuConfigurationField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string Entity1IntersectAttributeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string Entity1LogicalNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AssociatedMenuConfiguration Entity2AssociatedMenuConfigurationField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string Entity2IntersectAttributeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string Entity2LogicalNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string IntersectEntityNameField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AssociatedMenuConfiguration Entity1AssociatedMenuConfiguration {
            get {
                return this.Entity1AssociatedMenuConfigurationField;
            }
            set {
                if ((object.ReferenceEquals(this.Entity1AssociatedMenuConfigurationField, value) != true)) {
                    this.Entity1AssociatedMenuConfigurationField = value;
                    this.RaisePropertyChanged("Entity1AssociatedMenuConfiguration");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Entity1IntersectAttribute {
            get {
                return this.Entity1IntersectAttributeField;
            }
            set {
                if ((object.ReferenceEquals(this.Entity1IntersectAttributeField, value) != true)) {
                    this.Entity1IntersectAttributeField = value;
                    this.RaisePropertyChanged("Entity1IntersectAttribute");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Entity1LogicalName {
            get {
                return this.Entity1LogicalNameField;
            }
            set {
                if ((object.ReferenceEquals(this.Entity1LogicalNameField, value) != true)) {
                    this.Entity1LogicalNameField = value;
                    this.RaisePropertyChanged("Entity1LogicalName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AssociatedMenuConfiguration Entity2AssociatedMenuConfiguration {
            get {
                return this.Entity2AssociatedMenuConfigurationField;
            }
            set {
                if ((object.ReferenceEquals(this.Entity2AssociatedMenuConfigurationField, value) != true)) {
                    this.Entity2AssociatedMenuConfigurationField = value;
                    this.RaisePropertyChanged("Entity2AssociatedMenuConfiguration");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Entity2IntersectAttribute {
            get {
                return this.Entity2IntersectAttributeField;
            }
            set {
                if ((object.ReferenceEquals(this.Entity2IntersectAttributeField, value) != true)) {
                    this.Entity2IntersectAttributeField = value;
                    this.RaisePropertyChanged("Entity2IntersectAttribute");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Entity2LogicalName {
            get {
                return this.Entity2LogicalNameField;
            }
            set {
                if ((object.ReferenceEquals(this.Entity2LogicalNameField, value) != true)) {
                    this.Entity2LogicalNameField = value;
                    this.RaisePropertyChanged("Entity2LogicalName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string IntersectEntityName {
            get {
                return this.IntersectEntityNameField;
            }
            set {
                if ((object.ReferenceEquals(this.IntersectEntityNameField, value) != true)) {
                    this.IntersectEntityNameField = value;
                    this.RaisePropertyChanged("IntersectEntityName");
                }
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="AssociatedMenuConfiguration", Namespace="http://schemas.microsoft.com/xrm/2011/Metadata")]
    [System.SerializableAttribute()]
    public class AssociatedMenuConfiguration : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AssociatedMenuBehavior> BehaviorField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AssociatedMenuGroup> GroupField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.Label LabelField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> OrderField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AssociatedMenuBehavior> Behavior {
            get {
                return this.BehaviorField;
            }
            set {
                if ((this.BehaviorField.Equals(value) != true)) {
                    this.BehaviorField = value;
                    this.RaisePropertyChanged("Behavior");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AssociatedMenuGroup> Group {
            get {
                return this.GroupField;
            }
            set {
                if ((this.GroupField.Equals(value) != true)) {
                    this.GroupField = value;
                    this.RaisePropertyChanged("Group");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.Label Label {
            get {
                return this.LabelField;
            }
            set {
                if ((object.ReferenceEquals(this.LabelField, value) != true)) {
                    this.LabelField = value;
                    this.RaisePropertyChanged("Label");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> Order {
            get {
                return this.OrderField;
            }
            set {
                if ((this.OrderField.Equals(value) != true)) {
                    this.OrderField = value;
                    this.RaisePropertyChanged("Order");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="OneToManyRelationshipMetadata", Namespace="http://schemas.microsoft.com/xrm/2011/Metadata")]
    [System.SerializableAttribute()]
    public class OneToManyRelationshipMetadata : GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.RelationshipMetadataBase {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AssociatedMenuConfiguration AssociatedMenuConfigurationField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.CascadeConfiguration CascadeConfigurationField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ReferencedAttributeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ReferencedEntityField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ReferencingAttributeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ReferencingEntityField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AssociatedMenuConfiguration AssociatedMenuConfiguration {
            get {
                return this.AssociatedMenuConfigurationField;
            }
            set {
                if ((object.ReferenceEquals(this.AssociatedMenuConfigurationField, value) != true)) {
                    this.AssociatedMenuConfigurationField = value;
                    this.RaisePropertyChanged("AssociatedMenuConfiguration");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.CascadeConfiguration CascadeConfiguration {
            get {
                return this.CascadeConfigurationField;
            }
            set {
                if ((object.ReferenceEquals(this.CascadeConfigurationField, value) != true)) {
                    this.CascadeConfigurationField = value;
                    this.RaisePropertyChanged("CascadeConfiguration");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ReferencedAttribute {
            get {
                return this.ReferencedAttributeField;
            }
            set {
                if ((object.ReferenceEquals(this.ReferencedAttributeField, value) != true)) {
                    this.ReferencedAttributeField = value;
                    this.RaisePropertyChanged("ReferencedAttribute");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ReferencedEntity {
            get {
                return this.ReferencedEntityField;
            }
            set {
                if ((object.ReferenceEquals(this.ReferencedEntityField, value) != true)) {
                    this.ReferencedEntityField = value;
                    this.RaisePropertyChanged("ReferencedEntity");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ReferencingAttribute {
            get {
                return this.ReferencingAttributeField;
            }
            set {
                if ((object.ReferenceEquals(this.ReferencingAttributeField, value) != true)) {
                    this.ReferencingAttributeField = value;
                    this.RaisePropertyChanged("ReferencingAttribute");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ReferencingEntity {
            get {
                return this.ReferencingEntityField;
            }
            set {
                if ((object.ReferenceEquals(this.ReferencingEntityField, value) != true)) {
                    this.ReferencingEntityField = value;
                    this.RaisePropertyChanged("ReferencingEntity");
                }
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="CascadeConfiguration", Namespace="http://schemas.microsoft.com/xrm/2011/Metadata")]
    [System.SerializableAttribute()]
    public class CascadeConfiguration : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.CascadeType> AssignField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.CascadeType> DeleteField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.CascadeType> MergeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.CascadeType> ReparentField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.CascadeType> ShareField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.CascadeType> UnshareField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.CascadeType> Assign {
            get {
                return this.AssignField;
            }
            set {
                if ((this.AssignField.Equals(value) != true)) {
                    this.AssignField = value;
                    this.RaisePropertyChanged("Assign");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.CascadeType> Delete {
            get {
                return this.DeleteField;
            }
            set {
                if ((this.DeleteField.Equals(value) != true)) {
                    this.DeleteField = value;
                    this.RaisePropertyChanged("Delete");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.CascadeType> Merge {
            get {
                return this.MergeField;
            }
            set {
                if ((this.MergeField.Equals(value) != true)) {
                    this.MergeField = value;
                    this.RaisePropertyChanged("Merge");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.CascadeType> Reparent {
            get {
                return this.ReparentField;
            }
            set {
                if ((this.ReparentField.Equals(value) != true)) {
                    this.ReparentField = value;
                    this.RaisePropertyChanged("Reparent");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.CascadeType> Share {
            get {
                return this.ShareField;
            }
            set {
                if ((this.ShareField.Equals(value) != true)) {
                    this.ShareField = value;
                    this.RaisePropertyChanged("Share");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.CascadeType> Unshare {
            get {
                return this.UnshareField;
            }
            set {
                if ((this.UnshareField.Equals(value) != true)) {
                    this.UnshareField = value;
                    this.RaisePropertyChanged("Unshare");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="AttributeMetadata", Namespace="http://schemas.microsoft.com/xrm/2011/Metadata")]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.LookupAttributeMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.StringAttributeMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.ManagedPropertyAttributeMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.IntegerAttributeMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.EnumAttributeMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.StatusAttributeMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.EntityNameAttributeMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.PicklistAttributeMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.StateAttributeMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.BooleanAttributeMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.DateTimeAttributeMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.DecimalAttributeMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.DoubleAttributeMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.BigIntAttributeMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.MemoAttributeMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.MoneyAttributeMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.ImageAttributeMetadata))]
    [System.SerializableAttribute()]
    public class AttributeMetadata : GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.MetadataBase {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string AttributeOfField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AttributeTypeCode> AttributeTypeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<bool> CanBeSecuredForCreateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<bool> CanBeSecuredForReadField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<bool> CanBeSecuredForUpdateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.BooleanManagedProperty CanModifyAdditionalSettingsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> ColumnNumberField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string DeprecatedVersionField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.Label DescriptionField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.Label DisplayNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string EntityLogicalNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.BooleanManagedProperty IsAuditEnabledField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<bool> IsCustomAttributeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.BooleanManagedProperty IsCustomizableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<bool> IsManagedField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<bool> IsPrimaryIdField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<bool> IsPrimaryNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.BooleanManagedProperty IsRenameableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<bool> IsSecuredField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.BooleanManagedProperty IsValidForAdvancedFindField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<bool> IsValidForCreateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<bool> IsValidForReadField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<bool> IsValidForUpdateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.Guid> LinkedAttributeIdField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string LogicalNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AttributeRequiredLevelManagedProperty RequiredLevelField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string SchemaNameField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string AttributeOf {
            get {
                return this.AttributeOfField;
            }
            set {
                if ((object.ReferenceEquals(this.AttributeOfField, value) != true)) {
                    this.AttributeOfField = value;
                    this.RaisePropertyChanged("AttributeOf");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AttributeTypeCode> AttributeType {
            get {
                return this.AttributeTypeField;
            }
            set {
                if ((this.AttributeTypeField.Equals(value) != true)) {
                    this.AttributeTypeField = value;
                    this.RaisePropertyChanged("AttributeType");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<bool> CanBeSecuredForCreate {
            get {
                return this.CanBeSecuredForCreateField;
            }
            set {
                if ((this.CanBeSecuredForCreateField.Equals(value) != true)) {
                    this.CanBeSecuredForCreateField = value;
                    this.RaisePropertyChanged("CanBeSecuredForCreate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<bool> CanBeSecuredForRead {
            get {
                return this.CanBeSecuredForReadField;
            }
            set {
                if ((this.CanBeSecuredForReadField.Equals(value) != true)) {
                    this.CanBeSecuredForReadField = value;
                    this.RaisePropertyChanged("CanBeSecuredForRead");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<bool> CanBeSecuredForUpdate {
            get {
                return this.CanBeSecuredForUpdateField;
            }
            set {
                if ((this.CanBeSecuredForUpdateField.Equals(value) != true)) {
                    this.CanBeSecuredForUpdateField = value;
                    this.RaisePropertyChanged("CanBeSecuredForUpdate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.BooleanManagedProperty CanModifyAdditionalSettings {
            get {
                return this.CanModifyAdditionalSettingsField;
            }
            set {
                if ((object.ReferenceEquals(this.CanModifyAdditionalSettingsField, value) != true)) {
                    this.CanModifyAdditionalSettingsField = value;
                    this.RaisePropertyChanged("CanModifyAdditionalSettings");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> ColumnNumber {
            get {
                return this.ColumnNumberField;
            }
            set {
                if ((this.ColumnNumberField.Equals(value) != true)) {
                    this.ColumnNumberField = value;
                    this.RaisePropertyChanged("ColumnNumber");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string DeprecatedVersion {
            get {
                return this.DeprecatedVersionField;
            }
            set {
                if ((object.ReferenceEquals(this.DeprecatedVersionField, value) != true)) {
                    this.DeprecatedVersionField = value;
                    this.RaisePropertyChanged("DeprecatedVersion");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.Label Description {
            get {
                return this.DescriptionField;
            }
            set {
                if ((object.ReferenceEquals(this.DescriptionField, value) != true)) {
                    this.DescriptionField = value;
                    this.RaisePropertyChanged("Description");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.Label DisplayName {
            get {
                return this.DisplayNameField;
            }
            set {
                if ((object.ReferenceEquals(this.DisplayNameField, value) != true)) {
                    this.DisplayNameField = value;
                    this.RaisePropertyChanged("DisplayName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string EntityLogicalName {
            get {
                return this.EntityLogicalNameField;
            }
            set {
                if ((object.ReferenceEquals(this.EntityLogicalNameField, value) != true)) {
                    this.EntityLogicalNameField = value;
                    this.RaisePropertyChanged("EntityLogicalName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.BooleanManagedProperty IsAuditEnabled {
            get {
                return this.IsAuditEnabledField;
            }
            set {
                if ((object.ReferenceEquals(this.IsAuditEnabledField, value) != true)) {
                    this.IsAuditEnabledField = value;
                    this.RaisePropertyChanged("IsAuditEnabled");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<bool> IsCustomAttribute {
            get {
                return this.IsCustomAttributeField;
            }
            set {
                if ((this.IsCustomAttributeField.Equals(value) != true)) {
                    this.IsCustomAttributeField = value;
                    this.RaisePropertyChanged("IsCustomAttribute");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.BooleanManagedProperty IsCustomizable {
            get {
                return this.IsCustomizableField;
            }
            set {
                if ((object.ReferenceEquals(this.IsCustomizableField, value) != true)) {
                    this.IsCustomizableField = value;
                    this.RaisePropertyChanged("IsCustomizable");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<bool> IsManaged {
            get {
                return this.IsManagedField;
            }
            set {
                if ((this.IsManagedField.Equals(value) != true)) {
                    this.IsManagedField = value;
                    this.RaisePropertyChanged("IsManaged");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<bool> IsPrimaryId {
            get {
                return this.IsPrimaryIdField;
            }
            set {
                if ((this.IsPrimaryIdField.Equals(value) != true)) {
                    this.IsPrimaryIdField = value;
                    this.RaisePropertyChanged("IsPrimaryId");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<bool> IsPrimaryName {
            get {
                return this.IsPrimaryNameField;
            }
            set {
                if ((this.IsPrimaryNameField.Equals(value) != true)) {
                    this.IsPrimaryNameField = value;
                    this.RaisePropertyChanged("IsPrimaryName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.BooleanManagedProperty IsRenameable {
            get {
                return this.IsRenameableField;
            }
            set {
                if ((object.ReferenceEquals(this.IsRenameableField, value) != true)) {
                    this.IsRenameableField = value;
                    this.RaisePropertyChanged("IsRenameable");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<bool> IsSecured {
            get {
                return this.IsSecuredField;
            }
            set {
                if ((this.IsSecuredField.Equals(value) != true)) {
                    this.IsSecuredField = value;
                    this.RaisePropertyChanged("IsSecured");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.BooleanManagedProperty IsValidForAdvancedFind {
            get {
                return this.IsValidForAdvancedFindField;
            }
            set {
                if ((object.ReferenceEquals(this.IsValidForAdvancedFindField, value) != true)) {
                    this.IsValidForAdvancedFindField = value;
                    this.RaisePropertyChanged("IsValidForAdvancedFind");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<bool> IsValidForCreate {
            get {
                return this.IsValidForCreateField;
            }
            set {
                if ((this.IsValidForCreateField.Equals(value) != true)) {
                    this.IsValidForCreateField = value;
                    this.RaisePropertyChanged("IsValidForCreate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<bool> IsValidForRead {
            get {
                return this.IsValidForReadField;
            }
            set {
                if ((this.IsValidForReadField.Equals(value) != true)) {
                    this.IsValidForReadField = value;
                    this.RaisePropertyChanged("IsValidForRead");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<bool> IsValidForUpdate {
            get {
                return this.IsValidForUpdateField;
            }
            set {
                if ((this.IsValidForUpdateField.Equals(value) != true)) {
                    this.IsValidForUpdateField = value;
                    this.RaisePropertyChanged("IsValidForUpdate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.Guid> LinkedAttributeId {
            get {
                return this.LinkedAttributeIdField;
            }
            set {
                if ((this.LinkedAttributeIdField.Equals(value) != true)) {
                    this.LinkedAttributeIdField = value;
                    this.RaisePropertyChanged("LinkedAttributeId");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string LogicalName {
            get {
                return this.LogicalNameField;
            }
            set {
                if ((object.ReferenceEquals(this.LogicalNameField, value) != true)) {
                    this.LogicalNameField = value;
                    this.RaisePropertyChanged("LogicalName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AttributeRequiredLevelManagedProperty RequiredLevel {
            get {
                return this.RequiredLevelField;
            }
            set {
                if ((object.ReferenceEquals(this.RequiredLevelField, value) != true)) {
                    this.RequiredLevelField = value;
                    this.RaisePropertyChanged("RequiredLevel");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string SchemaName {
            get {
                return this.SchemaNameField;
            }
            set {
                if ((object.ReferenceEquals(this.SchemaNameField, value) != true)) {
                    this.SchemaNameField = value;
                    this.RaisePropertyChanged("SchemaName");
                }
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="LookupAttributeMetadata", Namespace="http://schemas.microsoft.com/xrm/2011/Metadata")]
    [System.SerializableAttribute()]
    public class LookupAttributeMetadata : GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AttributeMetadata {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string[] TargetsField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string[] Targets {
            get {
                return this.TargetsField;
            }
            set {
                if ((this.TargetsField != value)) {
                    this.TargetsField = value;
                    this.RaisePropertyChanged("Targets");
                }
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="StringAttributeMetadata", Namespace="http://schemas.microsoft.com/xrm/2011/Metadata")]
    [System.SerializableAttribute()]
    public class StringAttributeMetadata : GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AttributeMetadata {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.StringFormat> FormatField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.ImeMode> ImeModeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> MaxLengthField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string YomiOfField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.StringFormat> Format {
            get {
                return this.FormatField;
            }
            set {
                if ((this.FormatField.Equals(value) != true)) {
                    this.FormatField = value;
                    this.RaisePropertyChanged("Format");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.ImeMode> ImeMode {
            get {
                return this.ImeModeField;
            }
            set {
                if ((this.ImeModeField.Equals(value) != true)) {
                    this.ImeModeField = value;
                    this.RaisePropertyChanged("ImeMode");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> MaxLength {
            get {
                return this.MaxLengthField;
            }
            set {
                if ((this.MaxLengthField.Equals(value) != true)) {
                    this.MaxLengthField = value;
                    this.RaisePropertyChanged("MaxLength");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string YomiOf {
            get {
                return this.YomiOfField;
            }
            set {
                if ((object.ReferenceEquals(this.YomiOfField, value) != true)) {
                    this.YomiOfField = value;
                    this.RaisePropertyChanged("YomiOf");
                }
            }
        }
    }
}
