using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Xml.Serialization;
namespace GarbeNix.TaskFactory.Dynamics.CRMService
{
    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlInclude(typeof(TargetCreateRecurringAppointmentMaster))]
    [XmlInclude(typeof(TargetCreateQuoteDetail))]
    [XmlInclude(typeof(TargetCreateRecurrenceRule))]
    [XmlInclude(typeof(TargetCreateQueueItem))]
    [XmlInclude(typeof(TargetCreateQuote))]
    [XmlInclude(typeof(TargetCreateQuoteClose))]
    [XmlInclude(typeof(TargetCreateRelationshipRole))]
    [XmlInclude(typeof(TargetCreateReportVisibility))]
    [XmlInclude(typeof(TargetCreateResourceSpec))]
    [XmlInclude(typeof(TargetCreateRole))]
    [XmlInclude(typeof(TargetCreateReportEntity))]
    [XmlInclude(typeof(TargetCreateRelationshipRoleMap))]
    [XmlInclude(typeof(TargetCreateReport))]
    [XmlInclude(typeof(TargetCreateReportCategory))]
    [XmlInclude(typeof(TargetCreateQueue))]
    [XmlInclude(typeof(TargetCreatePluginAssembly))]
    [XmlInclude(typeof(TargetCreatePluginType))]
    [XmlInclude(typeof(TargetCreatePriceLevel))]
    [XmlInclude(typeof(TargetCreatePickListMapping))]
    [XmlInclude(typeof(TargetCreateSubject))]
    [XmlInclude(typeof(TargetCreateOwnerMapping))]
    [XmlInclude(typeof(TargetCreatePhoneCall))]
    [XmlInclude(typeof(TargetCreatePublisher))]
    [XmlInclude(typeof(TargetCreatePublisherAddress))]
    [XmlInclude(typeof(TargetCreateQuarterlyFiscalCalendar))]
    [XmlInclude(typeof(TargetCreateProductPriceLevel))]
    [XmlInclude(typeof(TargetCreatePrincipalObjectAttributeAccess))]
    [XmlInclude(typeof(TargetCreateProcessSession))]
    [XmlInclude(typeof(TargetCreateProduct))]
    [XmlInclude(typeof(TargetCreateTransformationMapping))]
    [XmlInclude(typeof(TargetCreateTransactionCurrency))]
    [XmlInclude(typeof(TargetCreateUoM))]
    [XmlInclude(typeof(TargetCreateTransformationParameterMapping))]
    [XmlInclude(typeof(TargetCreateTerritory))]
    [XmlInclude(typeof(TargetCreateTask))]
    [XmlInclude(typeof(TargetCreateSystemUser))]
    [XmlInclude(typeof(TargetCreateTemplate))]
    [XmlInclude(typeof(TargetCreateTeam))]
    [XmlInclude(typeof(TargetCreateUoMSchedule))]
    [XmlInclude(typeof(TargetCreateWorkflow))]
    [XmlInclude(typeof(TargetCreateWebResource))]
    [XmlInclude(typeof(TargetCreateWorkflowLog))]
    [XmlInclude(typeof(TargetCreateWorkflowDependency))]
    [XmlInclude(typeof(TargetCreateUserQueryVisualization))]
    [XmlInclude(typeof(TargetCreateUserEntityUISettings))]
    [XmlInclude(typeof(TargetCreateUserEntityInstanceData))]
    [XmlInclude(typeof(TargetCreateUserQuery))]
    [XmlInclude(typeof(TargetCreateUserForm))]
    [XmlInclude(typeof(TargetCreateSavedQueryVisualization))]
    [XmlInclude(typeof(TargetCreateSavedQuery))]
    [XmlInclude(typeof(TargetCreateSdkMessageProcessingStepImage))]
    [XmlInclude(typeof(TargetCreateSdkMessageProcessingStep))]
    [XmlInclude(typeof(TargetCreateSalesOrderDetail))]
    [XmlInclude(typeof(TargetCreateSalesLiterature))]
    [XmlInclude(typeof(TargetCreateRollupField))]
    [XmlInclude(typeof(TargetCreateSalesOrder))]
    [XmlInclude(typeof(TargetCreateSalesLiteratureItem))]
    [XmlInclude(typeof(TargetCreateSdkMessageProcessingStepSecureConfig))]
    [XmlInclude(typeof(TargetCreateSite))]
    [XmlInclude(typeof(TargetCreateSharePointSite))]
    [XmlInclude(typeof(TargetCreateSystemForm))]
    [XmlInclude(typeof(TargetCreateSolution))]
    [XmlInclude(typeof(TargetCreateSharePointDocumentLocation))]
    [XmlInclude(typeof(TargetCreateService))]
    [XmlInclude(typeof(TargetCreateSemiAnnualFiscalCalendar))]
    [XmlInclude(typeof(TargetCreateServiceEndpoint))]
    [XmlInclude(typeof(TargetCreateServiceAppointment))]
    [XmlInclude(typeof(TargetCreateDiscount))]
    [XmlInclude(typeof(TargetCreateCustomerRelationship))]
    [XmlInclude(typeof(TargetCreateDuplicateRule))]
    [XmlInclude(typeof(TargetCreateDiscountType))]
    [XmlInclude(typeof(TargetCreateContractTemplate))]
    [XmlInclude(typeof(TargetCreateContractDetail))]
    [XmlInclude(typeof(TargetCreateCustomerOpportunityRole))]
    [XmlInclude(typeof(TargetCreateCustomerAddress))]
    [XmlInclude(typeof(TargetCreateDuplicateRuleCondition))]
    [XmlInclude(typeof(TargetCreateFieldSecurityProfile))]
    [XmlInclude(typeof(TargetCreateFieldPermission))]
    [XmlInclude(typeof(TargetCreateGoal))]
    [XmlInclude(typeof(TargetCreateFixedMonthlyFiscalCalendar))]
    [XmlInclude(typeof(TargetCreateEmail))]
    [XmlInclude(typeof(TargetCreateDynamic))]
    [XmlInclude(typeof(TargetCreateFax))]
    [XmlInclude(typeof(TargetCreateEquipment))]
    [XmlInclude(typeof(TargetCreateContact))]
    [XmlInclude(typeof(TargetCreateConnectionRole))]
    [XmlInclude(typeof(TargetCreateConnectionRoleObjectTypeCode))]
    [XmlInclude(typeof(TargetCreateConstraintBasedGroup))]
    [XmlInclude(typeof(TargetCreateConnection))]
    [XmlInclude(typeof(TargetCreateCompetitor))]
    [XmlInclude(typeof(TargetCreateAnnualFiscalCalendar))]
    [XmlInclude(typeof(TargetCreateAnnotation))]
    [XmlInclude(typeof(TargetCreateContract))]
    [XmlInclude(typeof(TargetCreateAppointment))]
    [XmlInclude(typeof(TargetCreateColumnMapping))]
    [XmlInclude(typeof(TargetCreateActivityMimeAttachment))]
    [XmlInclude(typeof(TargetCreateAccount))]
    [XmlInclude(typeof(TargetCreateGoalRollupQuery))]
    [XmlInclude(typeof(TargetCreateLookUpMapping))]
    [XmlInclude(typeof(TargetCreateList))]
    [XmlInclude(typeof(TargetCreateMetric))]
    [XmlInclude(typeof(TargetCreateMailMergeTemplate))]
    [XmlInclude(typeof(TargetCreateKbArticleTemplate))]
    [XmlInclude(typeof(TargetCreateKbArticleComment))]
    [XmlInclude(typeof(TargetCreateLetter))]
    [XmlInclude(typeof(TargetCreateLead))]
    [XmlInclude(typeof(TargetCreateMonthlyFiscalCalendar))]
    [XmlInclude(typeof(TargetCreateBusinessUnit))]
    [XmlInclude(typeof(TargetCreateOrganizationUI))]
    [XmlInclude(typeof(TargetCreateCalendar))]
    [XmlInclude(typeof(TargetCreateBusinessUnitNewsArticle))]
    [XmlInclude(typeof(TargetCreateOpportunityClose))]
    [XmlInclude(typeof(TargetCreateOpportunity))]
    [XmlInclude(typeof(TargetCreateOrderClose))]
    [XmlInclude(typeof(TargetCreateOpportunityProduct))]
    [XmlInclude(typeof(TargetCreateAsyncOperation))]
    [XmlInclude(typeof(TargetCreateCampaign))]
    [XmlInclude(typeof(TargetCreateImportFile))]
    [XmlInclude(typeof(TargetCreateAttributeMap))]
    [XmlInclude(typeof(TargetCreateImportEntityMapping))]
    [XmlInclude(typeof(TargetCreateImport))]
    [XmlInclude(typeof(TargetCreateCampaignActivity))]
    [XmlInclude(typeof(TargetCreateCampaignResponse))]
    [XmlInclude(typeof(TargetCreateInvoiceDetail))]
    [XmlInclude(typeof(TargetCreateInvoice))]
    [XmlInclude(typeof(TargetCreateIsvConfig))]
    [XmlInclude(typeof(TargetCreateKbArticle))]
    [XmlInclude(typeof(TargetCreateImportJob))]
    [XmlInclude(typeof(TargetCreateImportMap))]
    [XmlInclude(typeof(TargetCreateIncidentResolution))]
    [XmlInclude(typeof(TargetCreateIncident))]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public abstract class TargetCreate
    {

        protected TargetCreate()
        {
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateSemiAnnualFiscalCalendar : TargetCreate
    {

        private semiannualfiscalcalendar semiAnnualFiscalCalendarField;

        public TargetCreateSemiAnnualFiscalCalendar()
        {
        }

        public semiannualfiscalcalendar SemiAnnualFiscalCalendar
        {
            get { return this.semiAnnualFiscalCalendarField; }
            set { this.semiAnnualFiscalCalendarField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateWebResource : TargetCreate
    {

        private webresource webResourceField;

        public TargetCreateWebResource()
        {
        }

        public webresource WebResource
        {
            get { return this.webResourceField; }
            set { this.webResourceField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateWorkflow : TargetCreate
    {

        private workflow workflowField;

        public TargetCreateWorkflow()
        {
        }

        public workflow Workflow
        {
            get { return this.workflowField; }
            set { this.workflowField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateWorkflowLog : TargetCreate
    {

        private workflowlog workflowLogField;

        public TargetCreateWorkflowLog()
        {
        }

        public workflowlog WorkflowLog
        {
            get { return this.workflowLogField; }
            set { this.workflowLogField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateWorkflowDependency : TargetCreate
    {

        private workflowdependency workflowDependencyField;

        public TargetCreateWorkflowDependency()
        {
        }

        public workflowdependency WorkflowDependency
        {
            get { return this.workflowDependencyField; }
            set { this.workflowDependencyField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateUserQueryVisualization : TargetCreate
    {

        private userqueryvisualization userQueryVisualizationField;

        public TargetCreateUserQueryVisualization()
        {
        }

        public userqueryvisualization UserQueryVisualization
        {
            get { return this.userQueryVisualizationField; }
            set { this.userQueryVisualizationField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateUserQuery : TargetCreate
    {

        private userquery userQueryField;

        public TargetCreateUserQuery()
        {
        }

        public userquery UserQuery
        {
            get { return this.userQueryField; }
            set { this.userQueryField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateUserForm : TargetCreate
    {

        private userform userFormField;

        public TargetCreateUserForm()
        {
        }

        public userform UserForm
        {
            get { return this.userFormField; }
            set { this.userFormField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateUserEntityUISettings : TargetCreate
    {

        private userentityuisettings userEntityUISettingsField;

        public TargetCreateUserEntityUISettings()
        {
        }

        public userentityuisettings UserEntityUISettings
        {
            get { return this.userEntityUISettingsField; }
            set { this.userEntityUISettingsField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateUserEntityInstanceData : TargetCreate
    {

        private userentityinstancedata userEntityInstanceDataField;

        public TargetCreateUserEntityInstanceData()
        {
        }

        public userentityinstancedata UserEntityInstanceData
        {
            get { return this.userEntityInstanceDataField; }
            set { this.userEntityInstanceDataField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateUoMSchedule : TargetCreate
    {

        private uomschedule uoMScheduleField;

        public TargetCreateUoMSchedule()
        {
        }

        public uomschedule UoMSchedule
        {
            get { return this.uoMScheduleField; }
            set { this.uoMScheduleField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateUoM : TargetCreate
    {

        private uom uoMField;

        public TargetCreateUoM()
        {
        }

        public uom UoM
        {
            get { return this.uoMField; }
            set { this.uoMField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateTransformationParameterMapping : TargetCreate
    {

        private transformationparametermapping transformationParameterMappingField;

        public TargetCreateTransformationParameterMapping()
        {
        }

        public transformationparametermapping TransformationParameterMapping
        {
            get { return this.transformationParameterMappingField; }
            set { this.transformationParameterMappingField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateTransformationMapping : TargetCreate
    {

        private transformationmapping transformationMappingField;

        public TargetCreateTransformationMapping()
        {
        }

        public transformationmapping TransformationMapping
        {
            get { return this.transformationMappingField; }
            set { this.transformationMappingField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateTransactionCurrency : TargetCreate
    {

        private transactioncurrency transactionCurrencyField;

        public TargetCreateTransactionCurrency()
        {
        }

        public transactioncurrency TransactionCurrency
        {
            get { return this.transactionCurrencyField; }
            set { this.transactionCurrencyField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateTerritory : TargetCreate
    {

        private territory territoryField;

        public TargetCreateTerritory()
        {
        }

        public territory Territory
        {
            get { return this.territoryField; }
            set { this.territoryField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateTemplate : TargetCreate
    {

        private template templateField;

        public TargetCreateTemplate()
        {
        }

        public template Template
        {
            get { return this.templateField; }
            set { this.templateField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateTeam : TargetCreate
    {

        private team teamField;

        public TargetCreateTeam()
        {
        }

        public team Team
        {
            get { return this.teamField; }
            set { this.teamField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateTask : TargetCreate
    {

        private task taskField;

        public TargetCreateTask()
        {
        }

        public task Task
        {
            get { return this.taskField; }
            set { this.taskField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateSystemUser : TargetCreate
    {

        private systemuser systemUserField;

        public TargetCreateSystemUser()
        {
        }

        public systemuser SystemUser
        {
            get { return this.systemUserField; }
            set { this.systemUserField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateSystemForm : TargetCreate
    {

        private systemform systemFormField;

        public TargetCreateSystemForm()
        {
        }

        public systemform SystemForm
        {
            get { return this.systemFormField; }
            set { this.systemFormField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateSubject : TargetCreate
    {

        private subject subjectField;

        public TargetCreateSubject()
        {
        }

        public subject Subject
        {
            get { return this.subjectField; }
            set { this.subjectField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateSolution : TargetCreate
    {

        private solution solutionField;

        public TargetCreateSolution()
        {
        }

        public solution Solution
        {
            get { return this.solutionField; }
            set { this.solutionField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateSite : TargetCreate
    {

        private site siteField;

        public TargetCreateSite()
        {
        }

        public site Site
        {
            get { return this.siteField; }
            set { this.siteField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateSharePointSite : TargetCreate
    {

        private sharepointsite sharePointSiteField;

        public TargetCreateSharePointSite()
        {
        }

        public sharepointsite SharePointSite
        {
            get { return this.sharePointSiteField; }
            set { this.sharePointSiteField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateSharePointDocumentLocation : TargetCreate
    {

        private sharepointdocumentlocation sharePointDocumentLocationField;

        public TargetCreateSharePointDocumentLocation()
        {
        }

        public sharepointdocumentlocation SharePointDocumentLocation
        {
            get { return this.sharePointDocumentLocationField; }
            set { this.sharePointDocumentLocationField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateServiceEndpoint : TargetCreate
    {

        private serviceendpoint serviceEndpointField;

        public TargetCreateServiceEndpoint()
        {
        }

        public serviceendpoint ServiceEndpoint
        {
            get { return this.serviceEndpointField; }
            set { this.serviceEndpointField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateServiceAppointment : TargetCreate
    {

        private serviceappointment serviceAppointmentField;

        public TargetCreateServiceAppointment()
        {
        }

        public serviceappointment ServiceAppointment
        {
            get { return this.serviceAppointmentField; }
            set { this.serviceAppointmentField = value; }
        }
    }

    [Serializable()]
    [DesignerCategory("code")]
    [DebuggerStepThrough()]
    [GeneratedCode("wsdl", "4.0.30319.1")]
    [XmlType(Namespace = "http://schemas.microsoft.com/crm/2007/WebServices")]
    public class TargetCreateService : TargetCreate
    {

        private service serviceField;

        public TargetCreateService()
        {
        }

        public service Service
        {
            get { return this.serviceField; }
            set { this.serviceField = value; }
        }
    }
}
