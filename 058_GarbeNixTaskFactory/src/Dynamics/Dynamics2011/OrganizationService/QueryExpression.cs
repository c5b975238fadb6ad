namespace GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService
{
    using System.Runtime.Serialization;
    using System;

    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThrough]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://schemas.microsoft.com/xrm/2011/Contracts", Name="QueryExpression")]
    public class QueryExpression : QueryBase {
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private ColumnSet ColumnSetField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private FilterExpression CriteriaField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool DistinctField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string EntityNameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private LinkEntity[] LinkEntitiesField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private OrderExpression[] OrdersField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private PagingInfo PageInfoField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool NoLockField;
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public ColumnSet ColumnSet {
            get {
                return this.ColumnSetField;
            }
            set {
                if ((object.ReferenceEquals(this.ColumnSetField, value) != true)) {
                    this.ColumnSetField = value;
                    this.RaisePropertyChanged("ColumnSet");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public FilterExpression Criteria {
            get {
                return this.CriteriaField;
            }
            set {
                if ((object.ReferenceEquals(this.CriteriaField, value) != true)) {
                    this.CriteriaField = value;
                    this.RaisePropertyChanged("Criteria");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool Distinct {
            get {
                return this.DistinctField;
            }
            set {
                if ((this.DistinctField.Equals(value) != true)) {
                    this.DistinctField = value;
                    this.RaisePropertyChanged("Distinct");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string EntityName {
            get {
                return this.EntityNameField;
            }
            set {
                if ((object.ReferenceEquals(this.EntityNameField, value) != true)) {
                    this.EntityNameField = value;
                    this.RaisePropertyChanged("EntityName");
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
        public OrderExpression[] Orders {
            get {
                return this.OrdersField;
            }
            set {
                if ((object.ReferenceEquals(this.OrdersField, value) != true)) {
                    this.OrdersField = value;
                    this.RaisePropertyChanged("Orders");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public PagingInfo PageInfo {
            get {
                return this.PageInfoField;
            }
            set {
                if ((object.ReferenceEquals(this.PageInfoField, value) != true)) {
                    this.PageInfoField = value;
                    this.RaisePropertyChanged("PageInfo");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=7)]
        public bool NoLock {
            get {
                return this.NoLockField;
            }
            set {
                if ((this.NoLockField.Equals(value) != true)) {
                    this.NoLockField = value;
                    this.RaisePropertyChanged("NoLock");
                }
            }
        }
    }
}
