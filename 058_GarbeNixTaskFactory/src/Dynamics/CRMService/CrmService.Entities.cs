// Generated-proxy types of the CRM 4.0 CrmService that the project's Microsoft.Crm.Sdk.Messages.cs names (XmlInclude
// targets and property types) and that are missing: the TargetCreate message targets without their own callers, the
// business entities the targets carry, and the EntityName list (one member for each entity those targets name).
// Written from that file, with no members beyond what it and the connection code use.
namespace GarbeNix.TaskFactory.Dynamics.CRMService
{
    using System.Xml.Serialization;

    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateRecurringAppointmentMaster : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateQuoteDetail : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateRecurrenceRule : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateQueueItem : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateQuote : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateQuoteClose : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateRelationshipRole : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateReportVisibility : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateResourceSpec : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateRole : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateReportEntity : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateRelationshipRoleMap : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateReport : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateReportCategory : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateQueue : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreatePluginAssembly : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreatePluginType : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreatePriceLevel : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreatePickListMapping : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateOwnerMapping : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreatePhoneCall : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreatePublisher : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreatePublisherAddress : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateQuarterlyFiscalCalendar : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateProductPriceLevel : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreatePrincipalObjectAttributeAccess : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateProcessSession : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateProduct : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateSavedQueryVisualization : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateSavedQuery : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateSdkMessageProcessingStepImage : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateSdkMessageProcessingStep : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateSalesOrderDetail : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateSalesLiterature : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateRollupField : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateSalesOrder : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateSalesLiteratureItem : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateSdkMessageProcessingStepSecureConfig : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateDiscount : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateCustomerRelationship : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateDuplicateRule : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateDiscountType : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateContractTemplate : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateContractDetail : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateCustomerOpportunityRole : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateCustomerAddress : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateDuplicateRuleCondition : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateFieldSecurityProfile : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateFieldPermission : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateGoal : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateFixedMonthlyFiscalCalendar : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateEmail : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateFax : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateEquipment : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateContact : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateConnectionRole : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateConnectionRoleObjectTypeCode : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateConstraintBasedGroup : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateConnection : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateCompetitor : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateAnnualFiscalCalendar : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateAnnotation : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateContract : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateAppointment : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateColumnMapping : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateActivityMimeAttachment : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateAccount : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateGoalRollupQuery : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateLookUpMapping : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateList : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateMetric : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateMailMergeTemplate : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateKbArticleTemplate : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateKbArticleComment : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateLetter : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateLead : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateMonthlyFiscalCalendar : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateBusinessUnit : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateOrganizationUI : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateCalendar : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateBusinessUnitNewsArticle : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateOpportunityClose : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateOpportunity : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateOrderClose : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateOpportunityProduct : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateAsyncOperation : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateCampaign : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateImportFile : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateAttributeMap : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateImportEntityMapping : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateImport : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateCampaignActivity : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateCampaignResponse : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateInvoiceDetail : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateInvoice : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateIsvConfig : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateKbArticle : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateImportJob : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateImportMap : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateIncidentResolution : TargetCreate { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class TargetCreateIncident : TargetCreate { }

    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class semiannualfiscalcalendar : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class service : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class serviceappointment : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class serviceendpoint : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class sharepointdocumentlocation : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class sharepointsite : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class site : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class solution : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class subject : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class systemform : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class systemuser : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class task : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class team : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class template : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class territory : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class transactioncurrency : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class transformationmapping : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class transformationparametermapping : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class uom : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class uomschedule : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class userentityinstancedata : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class userentityuisettings : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class userform : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class userquery : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class userqueryvisualization : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class webresource : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class workflow : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class workflowdependency : BusinessEntity { }
    [XmlType(Namespace = CrmService.WebServicesNamespace)] public class workflowlog : BusinessEntity { }

    [XmlType(Namespace = CrmService.WebServicesNamespace)]
    public enum EntityName
    {
        account,
        activitymimeattachment,
        activityparty,
        annotation,
        annualfiscalcalendar,
        appointment,
        asyncoperation,
        attributemap,
        businessunit,
        businessunitnewsarticle,
        calendar,
        campaign,
        campaignactivity,
        campaignresponse,
        columnmapping,
        competitor,
        connection,
        connectionrole,
        connectionroleobjecttypecode,
        constraintbasedgroup,
        contact,
        contract,
        contractdetail,
        contracttemplate,
        customeraddress,
        customeropportunityrole,
        customerrelationship,
        discount,
        discounttype,
        duplicaterule,
        duplicaterulecondition,
        email,
        equipment,
        fax,
        fieldpermission,
        fieldsecurityprofile,
        fixedmonthlyfiscalcalendar,
        goal,
        goalrollupquery,
        import,
        importentitymapping,
        importfile,
        importjob,
        importmap,
        incident,
        incidentresolution,
        invoice,
        invoicedetail,
        isvconfig,
        kbarticle,
        kbarticlecomment,
        kbarticletemplate,
        lead,
        letter,
        list,
        lookupmapping,
        mailmergetemplate,
        metric,
        monthlyfiscalcalendar,
        opportunity,
        opportunityclose,
        opportunityproduct,
        orderclose,
        organizationui,
        ownermapping,
        phonecall,
        picklistmapping,
        pluginassembly,
        plugintype,
        pricelevel,
        principalobjectattributeaccess,
        processsession,
        product,
        productpricelevel,
        publisher,
        publisheraddress,
        quarterlyfiscalcalendar,
        queue,
        queueitem,
        quote,
        quoteclose,
        quotedetail,
        recurrencerule,
        recurringappointmentmaster,
        relationshiprole,
        relationshiprolemap,
        report,
        reportcategory,
        reportentity,
        reportvisibility,
        resourcespec,
        role,
        rollupfield,
        salesliterature,
        salesliteratureitem,
        salesorder,
        salesorderdetail,
        savedquery,
        savedqueryvisualization,
        sdkmessageprocessingstep,
        sdkmessageprocessingstepimage,
        sdkmessageprocessingstepsecureconfig,
        semiannualfiscalcalendar,
        service,
        serviceappointment,
        serviceendpoint,
        sharepointdocumentlocation,
        sharepointsite,
        site,
        solution,
        subject,
        systemform,
        systemuser,
        task,
        team,
        template,
        territory,
        transactioncurrency,
        transformationmapping,
        transformationparametermapping,
        uom,
        uomschedule,
        userentityinstancedata,
        userentityuisettings,
        userform,
        userquery,
        userqueryvisualization,
        webresource,
        workflow,
        workflowdependency,
        workflowlog,
    }
}
