namespace GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService {
    [System.Serializable()]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://schemas.microsoft.com/xrm/2011/Metadata", Name="OptionSetMetadataBase")]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(BooleanOptionSetMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(OptionSetMetadata))]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    public class OptionSetMetadataBase : MetadataBase {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private Label DescriptionField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private Label DisplayNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<bool> IsCustomOptionSetField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private BooleanManagedProperty IsCustomizableField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<bool> IsGlobalField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<bool> IsManagedField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string NameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<OptionSetType> OptionSetTypeField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public Label Description {
            get {
                return this.DescriptionField;
            }
            set {
                if ((object.ReferenceEquals(this.DescriptionField, value) != true)) {
                    this.DescriptionField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(27292));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public Label DisplayName {
            get {
                return this.DisplayNameField;
            }
            set {
                if ((object.ReferenceEquals(this.DisplayNameField, value) != true)) {
                    this.DisplayNameField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(27358));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<bool> IsCustomOptionSet {
            get {
                return this.IsCustomOptionSetField;
            }
            set {
                if ((this.IsCustomOptionSetField.Equals(value) != true)) {
                    this.IsCustomOptionSetField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30122));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public BooleanManagedProperty IsCustomizable {
            get {
                return this.IsCustomizableField;
            }
            set {
                if ((object.ReferenceEquals(this.IsCustomizableField, value) != true)) {
                    this.IsCustomizableField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(27679));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<bool> IsGlobal {
            get {
                return this.IsGlobalField;
            }
            set {
                if ((this.IsGlobalField.Equals(value) != true)) {
                    this.IsGlobalField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30157));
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
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(25757));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Name {
            get {
                return this.NameField;
            }
            set {
                if ((object.ReferenceEquals(this.NameField, value) != true)) {
                    this.NameField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(25649));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<OptionSetType> OptionSetType {
            get {
                return this.OptionSetTypeField;
            }
            set {
                if ((this.OptionSetTypeField.Equals(value) != true)) {
                    this.OptionSetTypeField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30174));
                }
            }
        }
    }
    
    [System.Serializable()]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://schemas.microsoft.com/xrm/2011/Metadata", Name="BooleanOptionSetMetadata")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    public class BooleanOptionSetMetadata : OptionSetMetadataBase {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OptionMetadata FalseOptionField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OptionMetadata TrueOptionField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OptionMetadata FalseOption {
            get {
                return this.FalseOptionField;
            }
            set {
                if ((object.ReferenceEquals(this.FalseOptionField, value) != true)) {
                    this.FalseOptionField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30201));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public OptionMetadata TrueOption {
            get {
                return this.TrueOptionField;
            }
            set {
                if ((object.ReferenceEquals(this.TrueOptionField, value) != true)) {
                    this.TrueOptionField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30224));
                }
            }
        }
    }
    
    [System.Serializable()]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://schemas.microsoft.com/xrm/2011/Metadata", Name="OptionMetadata")]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(StatusOptionMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(StateOptionMetadata))]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    public class OptionMetadata : MetadataBase {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private Label DescriptionField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<bool> IsManagedField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private Label LabelField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> ValueField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public Label Description {
            get {
                return this.DescriptionField;
            }
            set {
                if ((object.ReferenceEquals(this.DescriptionField, value) != true)) {
                    this.DescriptionField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(27292));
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
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(25757));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public Label Label {
            get {
                return this.LabelField;
            }
            set {
                if ((object.ReferenceEquals(this.LabelField, value) != true)) {
                    this.LabelField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(25776));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> Value {
            get {
                return this.ValueField;
            }
            set {
                if ((this.ValueField.Equals(value) != true)) {
                    this.ValueField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(25638));
                }
            }
        }
    }
    
    [System.Serializable()]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://schemas.microsoft.com/xrm/2011/Metadata", Name="StatusOptionMetadata")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    public class StatusOptionMetadata : OptionMetadata {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> StateField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> State {
            get {
                return this.StateField;
            }
            set {
                if ((this.StateField.Equals(value) != true)) {
                    this.StateField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(2834));
                }
            }
        }
    }
    
    [System.Serializable()]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://schemas.microsoft.com/xrm/2011/Metadata", Name="StateOptionMetadata")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    public class StateOptionMetadata : OptionMetadata {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> DefaultStatusField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string InvariantNameField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> DefaultStatus {
            get {
                return this.DefaultStatusField;
            }
            set {
                if ((this.DefaultStatusField.Equals(value) != true)) {
                    this.DefaultStatusField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30245));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string InvariantName {
            get {
                return this.InvariantNameField;
            }
            set {
                if ((object.ReferenceEquals(this.InvariantNameField, value) != true)) {
                    this.InvariantNameField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30272));
                }
            }
        }
    }
    
    [System.Serializable()]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://schemas.microsoft.com/xrm/2011/Metadata", Name="EntityNameAttributeMetadata")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    public class EntityNameAttributeMetadata : EnumAttributeMetadata {
    }
    
    [System.Serializable()]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://schemas.microsoft.com/xrm/2011/Metadata/Query", Name="EntityQueryExpression")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    public class EntityQueryExpression : MetadataQueryExpression {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private AttributeQueryExpression AttributeQueryField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private LabelQueryExpression LabelQueryField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private RelationshipQueryExpression RelationshipQueryField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public AttributeQueryExpression AttributeQuery {
            get {
                return this.AttributeQueryField;
            }
            set {
                if ((object.ReferenceEquals(this.AttributeQueryField, value) != true)) {
                    this.AttributeQueryField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30299));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public LabelQueryExpression LabelQuery {
            get {
                return this.LabelQueryField;
            }
            set {
                if ((object.ReferenceEquals(this.LabelQueryField, value) != true)) {
                    this.LabelQueryField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30328));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public RelationshipQueryExpression RelationshipQuery {
            get {
                return this.RelationshipQueryField;
            }
            set {
                if ((object.ReferenceEquals(this.RelationshipQueryField, value) != true)) {
                    this.RelationshipQueryField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30349));
                }
            }
        }
    }
    
    [System.Serializable()]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://schemas.microsoft.com/xrm/2011/Metadata", Name="PicklistAttributeMetadata")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    public class PicklistAttributeMetadata : EnumAttributeMetadata {
    }
    
    [System.Serializable()]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://schemas.microsoft.com/xrm/2011/Metadata", Name="StateAttributeMetadata")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    public class StateAttributeMetadata : EnumAttributeMetadata {
    }
    
    [System.Serializable()]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://schemas.microsoft.com/xrm/2011/Metadata", Name="BooleanAttributeMetadata")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    public class BooleanAttributeMetadata : AttributeMetadata {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<bool> DefaultValueField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private BooleanOptionSetMetadata OptionSetField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<bool> DefaultValue {
            get {
                return this.DefaultValueField;
            }
            set {
                if ((this.DefaultValueField.Equals(value) != true)) {
                    this.DefaultValueField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30384));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public BooleanOptionSetMetadata OptionSet {
            get {
                return this.OptionSetField;
            }
            set {
                if ((object.ReferenceEquals(this.OptionSetField, value) != true)) {
                    this.OptionSetField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30088));
                }
            }
        }
    }
    
    [System.Serializable()]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://schemas.microsoft.com/xrm/2011/Metadata", Name="DateTimeAttributeMetadata")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    public class DateTimeAttributeMetadata : AttributeMetadata {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<DateTimeFormat> FormatField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<ImeMode> ImeModeField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<DateTimeFormat> Format {
            get {
                return this.FormatField;
            }
            set {
                if ((this.FormatField.Equals(value) != true)) {
                    this.FormatField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(29838));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<ImeMode> ImeMode {
            get {
                return this.ImeModeField;
            }
            set {
                if ((this.ImeModeField.Equals(value) != true)) {
                    this.ImeModeField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(29851));
                }
            }
        }
    }
    
    [System.Serializable()]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://schemas.microsoft.com/xrm/2011/Metadata", Name="DecimalAttributeMetadata")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    public class DecimalAttributeMetadata : AttributeMetadata {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<ImeMode> ImeModeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<decimal> MaxValueField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<decimal> MinValueField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> PrecisionField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<ImeMode> ImeMode {
            get {
                return this.ImeModeField;
            }
            set {
                if ((this.ImeModeField.Equals(value) != true)) {
                    this.ImeModeField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(29851));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<decimal> MaxValue {
            get {
                return this.MaxValueField;
            }
            set {
                if ((this.MaxValueField.Equals(value) != true)) {
                    this.MaxValueField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30021));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<decimal> MinValue {
            get {
                return this.MinValueField;
            }
            set {
                if ((this.MinValueField.Equals(value) != true)) {
                    this.MinValueField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30038));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> Precision {
            get {
                return this.PrecisionField;
            }
            set {
                if ((this.PrecisionField.Equals(value) != true)) {
                    this.PrecisionField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30409));
                }
            }
        }
    }
    
    [System.Serializable()]
    [System.Runtime.Serialization.CollectionDataContractAttribute(Name="DeletedMetadataCollection", Namespace="http://schemas.microsoft.com/xrm/2011/Metadata/Query", ItemName="KeyValuePairOfDeletedMetadataFiltersArrayOfguidPlUv_PKtF")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    public class DeletedMetadataCollection : System.Collections.Generic.List<System.Collections.Generic.KeyValuePair<DeletedMetadataFilters, System.Guid[]>> {
    }
    
    [System.Serializable()]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://schemas.microsoft.com/xrm/2011/Metadata", Name="DoubleAttributeMetadata")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    public class DoubleAttributeMetadata : AttributeMetadata {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<ImeMode> ImeModeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<double> MaxValueField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<double> MinValueField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> PrecisionField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<ImeMode> ImeMode {
            get {
                return this.ImeModeField;
            }
            set {
                if ((this.ImeModeField.Equals(value) != true)) {
                    this.ImeModeField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(29851));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<double> MaxValue {
            get {
                return this.MaxValueField;
            }
            set {
                if ((this.MaxValueField.Equals(value) != true)) {
                    this.MaxValueField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30021));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<double> MinValue {
            get {
                return this.MinValueField;
            }
            set {
                if ((this.MinValueField.Equals(value) != true)) {
                    this.MinValueField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30038));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> Precision {
            get {
                return this.PrecisionField;
            }
            set {
                if ((this.PrecisionField.Equals(value) != true)) {
                    this.PrecisionField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30409));
                }
            }
        }
    }
    
    [System.Serializable()]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://schemas.microsoft.com/xrm/2011/Metadata", Name="BigIntAttributeMetadata")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    public class BigIntAttributeMetadata : AttributeMetadata {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<long> MaxValueField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<long> MinValueField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<long> MaxValue {
            get {
                return this.MaxValueField;
            }
            set {
                if ((this.MaxValueField.Equals(value) != true)) {
                    this.MaxValueField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30021));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<long> MinValue {
            get {
                return this.MinValueField;
            }
            set {
                if ((this.MinValueField.Equals(value) != true)) {
                    this.MinValueField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30038));
                }
            }
        }
    }
    
    [System.Serializable()]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://schemas.microsoft.com/xrm/2011/Metadata", Name="MemoAttributeMetadata")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    public class MemoAttributeMetadata : AttributeMetadata {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<StringFormat> FormatField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<ImeMode> ImeModeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> MaxLengthField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<StringFormat> Format {
            get {
                return this.FormatField;
            }
            set {
                if ((this.FormatField.Equals(value) != true)) {
                    this.FormatField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(29838));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<ImeMode> ImeMode {
            get {
                return this.ImeModeField;
            }
            set {
                if ((this.ImeModeField.Equals(value) != true)) {
                    this.ImeModeField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(29851));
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
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(29866));
                }
            }
        }
    }
    
    [System.Serializable()]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://schemas.microsoft.com/xrm/2011/Metadata", Name="MoneyAttributeMetadata")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    public class MoneyAttributeMetadata : AttributeMetadata {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string CalculationOfField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<ImeMode> ImeModeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<double> MaxValueField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<double> MinValueField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> PrecisionField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> PrecisionSourceField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string CalculationOf {
            get {
                return this.CalculationOfField;
            }
            set {
                if ((object.ReferenceEquals(this.CalculationOfField, value) != true)) {
                    this.CalculationOfField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30428));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<ImeMode> ImeMode {
            get {
                return this.ImeModeField;
            }
            set {
                if ((this.ImeModeField.Equals(value) != true)) {
                    this.ImeModeField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(29851));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<double> MaxValue {
            get {
                return this.MaxValueField;
            }
            set {
                if ((this.MaxValueField.Equals(value) != true)) {
                    this.MaxValueField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30021));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<double> MinValue {
            get {
                return this.MinValueField;
            }
            set {
                if ((this.MinValueField.Equals(value) != true)) {
                    this.MinValueField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30038));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> Precision {
            get {
                return this.PrecisionField;
            }
            set {
                if ((this.PrecisionField.Equals(value) != true)) {
                    this.PrecisionField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30409));
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> PrecisionSource {
            get {
                return this.PrecisionSourceField;
            }
            set {
                if ((this.PrecisionSourceField.Equals(value) != true)) {
                    this.PrecisionSourceField = value;
                    this.RaisePropertyChanged(A.cc07b326f18754de09ff6c029026486c9.cf42c948d075ff8a0193cc3d03cbf8845(30455));
                }
            }
        }
    }
}
