namespace GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService
{
    using System.Runtime.Serialization;
    using System;

    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThrough]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://schemas.microsoft.com/xrm/2011/Contracts", Name="LinkEntity")]
    public class LinkEntity : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ColumnSet ColumnsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string EntityAliasField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private JoinOperator JoinOperatorField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private FilterExpression LinkCriteriaField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private LinkEntity[] LinkEntitiesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string LinkFromAttributeNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string LinkFromEntityNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string LinkToAttributeNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string LinkToEntityNameField;
        
        private System.ComponentModel.PropertyChangedEventHandler propertyChangedHandler;
        
        [System.ComponentModel.Browsable(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ColumnSet Columns {
            get {
                return this.ColumnsField;
            }
            set {
                if ((object.ReferenceEquals(this.ColumnsField, value) != true)) {
                    this.ColumnsField = value;
                    this.RaisePropertyChanged("Columns");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string EntityAlias {
            get {
                return this.EntityAliasField;
            }
            set {
                if ((object.ReferenceEquals(this.EntityAliasField, value) != true)) {
                    this.EntityAliasField = value;
                    this.RaisePropertyChanged("EntityAlias");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public JoinOperator JoinOperator {
            get {
                return this.JoinOperatorField;
            }
            set {
                if ((this.JoinOperatorField.Equals(value) != true)) {
                    this.JoinOperatorField = value;
                    this.RaisePropertyChanged("JoinOperator");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public FilterExpression LinkCriteria {
            get {
                return this.LinkCriteriaField;
            }
            set {
                if ((object.ReferenceEquals(this.LinkCriteriaField, value) != true)) {
                    this.LinkCriteriaField = value;
                    this.RaisePropertyChanged("LinkCriteria");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public LinkEntity[] LinkEntities {
            get {
                return this.LinkEntitiesField;
            }
            set {
                if ((object.ReferenceEquals(this.LinkEntitiesField, value) != true)) {
                    this.LinkEntitiesField = value;
                    this.RaisePropertyChanged("LinkEntities");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string LinkFromAttributeName {
            get {
                return this.LinkFromAttributeNameField;
            }
            set {
                if ((object.ReferenceEquals(this.LinkFromAttributeNameField, value) != true)) {
                    this.LinkFromAttributeNameField = value;
                    this.RaisePropertyChanged("LinkFromAttributeName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string LinkFromEntityName {
            get {
                return this.LinkFromEntityNameField;
            }
            set {
                if ((object.ReferenceEquals(this.LinkFromEntityNameField, value) != true)) {
                    this.LinkFromEntityNameField = value;
                    this.RaisePropertyChanged("LinkFromEntityName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string LinkToAttributeName {
            get {
                return this.LinkToAttributeNameField;
            }
            set {
                if ((object.ReferenceEquals(this.LinkToAttributeNameField, value) != true)) {
                    this.LinkToAttributeNameField = value;
                    this.RaisePropertyChanged("LinkToAttributeName");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string LinkToEntityName {
            get {
                return this.LinkToEntityNameField;
            }
            set {
                if ((object.ReferenceEquals(this.LinkToEntityNameField, value) != true)) {
                    this.LinkToEntityNameField = value;
                    this.RaisePropertyChanged("LinkToEntityName");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Combine(propertyChanged2, value)));
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.propertyChangedHandler, propertyChanged3, propertyChanged2);
                }
                while ((object.ReferenceEquals(propertyChanged, propertyChanged2) != true));
            }
            remove {
                System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
                System.ComponentModel.PropertyChangedEventHandler propertyChanged2;
                do {
                    propertyChanged2 = propertyChanged;
                    System.ComponentModel.PropertyChangedEventHandler propertyChanged3 = ((System.ComponentModel.PropertyChangedEventHandler)(System.Delegate.Remove(propertyChanged2, value)));
                    propertyChanged = System.Threading.Interlocked.CompareExchange(ref this.propertyChangedHandler, propertyChanged3, propertyChanged2);
                }
                while ((object.ReferenceEquals(propertyChanged, propertyChanged2) != true));
            }
        }
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.propertyChangedHandler;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
