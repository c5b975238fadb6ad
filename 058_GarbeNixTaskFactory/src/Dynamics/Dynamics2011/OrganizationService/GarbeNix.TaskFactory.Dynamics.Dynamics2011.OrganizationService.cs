namespace GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService {
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Serializable()]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://schemas.microsoft.com/xrm/2011/Contracts", Name="BaseServiceFault")]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.DiscoveryServiceFault))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.OrganizationServiceFault))]
    public class BaseServiceFault : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private int ErrorCodeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.ErrorDetailCollection ErrorDetailsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string MessageField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime TimestampField;

        private System.ComponentModel.PropertyChangedEventHandler propertyChanged;

        public BaseServiceFault() {
        }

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
        public int ErrorCode {
            get {
                return this.ErrorCodeField;
            }
            set {
                if ((this.ErrorCodeField.Equals(value) != true)) {
                    this.ErrorCodeField = value;
                    this.RaisePropertyChanged("ErrorCode");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.ErrorDetailCollection ErrorDetails {
            get {
                return this.ErrorDetailsField;
            }
            set {
                if ((object.ReferenceEquals(this.ErrorDetailsField, value) != true)) {
                    this.ErrorDetailsField = value;
                    this.RaisePropertyChanged("ErrorDetails");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string Message {
            get {
                return this.MessageField;
            }
            set {
                if ((object.ReferenceEquals(this.MessageField, value) != true)) {
                    this.MessageField = value;
                    this.RaisePropertyChanged("Message");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime Timestamp {
            get {
                return this.TimestampField;
            }
            set {
                if ((this.TimestampField.Equals(value) != true)) {
                    this.TimestampField = value;
                    this.RaisePropertyChanged("Timestamp");
                }
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler combined = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(propertyChanged2, value)));
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, combined, propertyChanged2);
                }
                while ((object.ReferenceEquals(propertyChanged, propertyChanged2) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler removed = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(propertyChanged2, value)));
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, removed, propertyChanged2);
                }
                while ((object.ReferenceEquals(propertyChanged, propertyChanged2) != true));
            }
        }

        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Serializable()]
    [System.Runtime.Serialization.CollectionDataContractAttribute(Name="ErrorDetailCollection", Namespace="http://schemas.microsoft.com/xrm/2011/Contracts", ItemName="KeyValuePairOfstringanyType")]
    public class ErrorDetailCollection : System.Collections.Generic.List<System.Collections.Generic.KeyValuePair<string, object>> {
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Serializable()]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://schemas.microsoft.com/xrm/2011/Contracts", Name="DiscoveryServiceFault")]
    public class DiscoveryServiceFault : GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.BaseServiceFault {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.DiscoveryServiceFault InnerFaultField;

        public DiscoveryServiceFault() {
        }

        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.DiscoveryServiceFault InnerFault {
            get {
                return this.InnerFaultField;
            }
            set {
                if ((object.ReferenceEquals(this.InnerFaultField, value) != true)) {
                    this.InnerFaultField = value;
                    this.RaisePropertyChanged("InnerFault");
                }
            }
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Serializable()]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://schemas.microsoft.com/xrm/2011/Contracts", Name="OrganizationRequest")]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.ParameterCollection))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.PagingInfo))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.PropagationOwnershipOptions))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.PrincipalAccess))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.OneToManyRelationshipMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.ManyToManyRelationshipMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.OptionSetValue))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.OptionSetMetadataBase))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.QueryBase))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.StringAttributeMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.RollupType))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.ExecuteMultipleSettings))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.TargetFieldType))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.RelationshipMetadataBase))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.Relationship))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.RibbonLocationFilters))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.RelationshipQueryCollection))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.LookupAttributeMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AppointmentRequest))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AliasedValue))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.ColumnSet))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AttributeMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.EntityReference))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.EntityMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.Label))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.EntityReferenceCollection))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.Entity))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.DateTime))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.EntityFilters))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.EntityCollection))]
    public class OrganizationRequest : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.ParameterCollection ParametersField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<System.Guid> RequestIdField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string RequestNameField;

        private System.ComponentModel.PropertyChangedEventHandler propertyChanged;

        public OrganizationRequest() {
        }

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
        public GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.ParameterCollection Parameters {
            get {
                return this.ParametersField;
            }
            set {
                if ((object.ReferenceEquals(this.ParametersField, value) != true)) {
                    this.ParametersField = value;
                    this.RaisePropertyChanged("Parameters");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<System.Guid> RequestId {
            get {
                return this.RequestIdField;
            }
            set {
                if ((this.RequestIdField.Equals(value) != true)) {
                    this.RequestIdField = value;
                    this.RaisePropertyChanged("RequestId");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string RequestName {
            get {
                return this.RequestNameField;
            }
            set {
                if ((object.ReferenceEquals(this.RequestNameField, value) != true)) {
                    this.RequestNameField = value;
                    this.RaisePropertyChanged("RequestName");
                }
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler combined = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(propertyChanged2, value)));
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, combined, propertyChanged2);
                }
                while ((object.ReferenceEquals(propertyChanged, propertyChanged2) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler removed = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(propertyChanged2, value)));
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, removed, propertyChanged2);
                }
                while ((object.ReferenceEquals(propertyChanged, propertyChanged2) != true));
            }
        }

        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }

        public object this[string key] {
            get {
                if ((this.Parameters == null)) {
                    this.Parameters = new GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.ParameterCollection();
                }
                return GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.CollectionExtensions.GetItem(this.Parameters, key);
            }
            set {
                if ((this.Parameters == null)) {
                    this.Parameters = new GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.ParameterCollection();
                }
                GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.CollectionExtensions.SetItem(this.Parameters, key, value);
            }
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Serializable()]
    [System.Runtime.Serialization.CollectionDataContractAttribute(Name="OrganizationRequestCollection", Namespace="http://schemas.microsoft.com/xrm/2012/Contracts", ItemName="OrganizationRequest")]
    public class OrganizationRequestCollection : System.Collections.Generic.List<GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.OrganizationRequest> {
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Serializable()]
    [System.Runtime.Serialization.CollectionDataContractAttribute(Name="ParameterCollection", Namespace="http://schemas.microsoft.com/xrm/2011/Contracts", ItemName="KeyValuePairOfstringanyType")]
    public class ParameterCollection : System.Collections.Generic.List<System.Collections.Generic.KeyValuePair<string, object>> {
        
        public object this[string key] {
            get {
                object value = null;
                int position = this.FindIndex(delegate (System.Collections.Generic.KeyValuePair<string, object> p) {
                            return (p.Key.Equals(key, System.StringComparison.OrdinalIgnoreCase) == true);
                        });
                if ((position != -1)) {
                    value = this[position].Value;
                }
                return value;
            }
            set {
                System.Collections.Generic.KeyValuePair<string, object> entry = new System.Collections.Generic.KeyValuePair<string, object>(key, value);
                int position = this.FindIndex(delegate (System.Collections.Generic.KeyValuePair<string, object> p) {
                            return (p.Key.Equals(key, System.StringComparison.OrdinalIgnoreCase) == true);
                        });
                if ((position != -1)) {
                    this[position] = entry;
                }
                else {
                    this.Add(entry);
                }
            }
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Serializable()]
    [System.Runtime.Serialization.CollectionDataContractAttribute(Name="OrganizationResponseCollection", Namespace="http://schemas.microsoft.com/xrm/2012/Contracts", ItemName="ExecuteMultipleResponseItem")]
    public class OrganizationResponseCollection : System.Collections.Generic.List<GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.ExecuteMultipleResponseItem> {
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Serializable()]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://schemas.microsoft.com/xrm/2011/Contracts", Name="OrganizationResponse")]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.Guid))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.Label))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.ManagedPropertyMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.EntityCollection))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.EntityMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.EntityReferenceCollection))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.OptionSetMetadataBase))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.RelationshipMetadataBase))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.SearchResults))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.ValidationResult))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.OrganizationResources))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.ParameterCollection))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.QueryExpression))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.Entity))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AliasedValue))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AccessRights))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AuditDetailCollection))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AuditPartitionDetailCollection))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(System.DateTime))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AttributeMetadata))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AttributePrivilegeCollection))]
    [System.Runtime.Serialization.KnownTypeAttribute(typeof(GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.AuditDetail))]
    public class OrganizationResponse : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ResponseNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.ParameterCollection ResultsField;

        private System.ComponentModel.PropertyChangedEventHandler propertyChanged;

        public OrganizationResponse() {
        }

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
        public string ResponseName {
            get {
                return this.ResponseNameField;
            }
            set {
                if ((object.ReferenceEquals(this.ResponseNameField, value) != true)) {
                    this.ResponseNameField = value;
                    this.RaisePropertyChanged("ResponseName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.ParameterCollection Results {
            get {
                return this.ResultsField;
            }
            set {
                if ((object.ReferenceEquals(this.ResultsField, value) != true)) {
                    this.ResultsField = value;
                    this.RaisePropertyChanged("Results");
                }
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler combined = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(propertyChanged2, value)));
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, combined, propertyChanged2);
                }
                while ((object.ReferenceEquals(propertyChanged, propertyChanged2) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler removed = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(propertyChanged2, value)));
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.propertyChanged, removed, propertyChanged2);
                }
                while ((object.ReferenceEquals(propertyChanged, propertyChanged2) != true));
            }
        }

        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }

        public object this[string key] {
            get {
                if ((this.Results == null)) {
                    this.Results = new GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.ParameterCollection();
                }
                return GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService.CollectionExtensions.GetItem(this.Results, key);
            }
        }
    }
}
