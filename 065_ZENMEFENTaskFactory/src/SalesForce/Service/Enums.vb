Imports System.CodeDom.Compiler
Imports System.Xml.Serialization

Namespace SalesForce.Service


#Region "ExceptionCode"
    '''<remarks/>
    <GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),
     SerializableAttribute(),
     XmlTypeAttribute([Namespace]:="urn:fault.partner.soap.sforce.com")>
    Public Enum ExceptionCode

        '''<remarks/>
        APEX_TRIGGER_COUPLING_LIMIT

        '''<remarks/>
        API_CURRENTLY_DISABLED

        '''<remarks/>
        API_DISABLED_FOR_ORG

        '''<remarks/>
        ARGUMENT_OBJECT_PARSE_ERROR

        '''<remarks/>
        ASYNC_OPERATION_LOCATOR

        '''<remarks/>
        ASYNC_QUERY_UNSUPPORTED_QUERY

        '''<remarks/>
        BATCH_PROCESSING_HALTED

        '''<remarks/>
        BIG_OBJECT_UNSUPPORTED_OPERATION

        '''<remarks/>
        CANNOT_DELETE_ENTITY

        '''<remarks/>
        CANNOT_DELETE_OWNER

        '''<remarks/>
        CANT_ADD_STANDADRD_PORTAL_USER_TO_TERRITORY

        '''<remarks/>
        CANT_ADD_STANDARD_PORTAL_USER_TO_TERRITORY

        '''<remarks/>
        CIRCULAR_OBJECT_GRAPH

        '''<remarks/>
        CLIENT_NOT_ACCESSIBLE_FOR_USER

        '''<remarks/>
        CLIENT_REQUIRE_UPDATE_FOR_USER

        '''<remarks/>
        CONTENT_HUB_AUTHENTICATION_EXCEPTION

        '''<remarks/>
        CONTENT_HUB_FILE_DOWNLOAD_EXCEPTION

        '''<remarks/>
        CONTENT_HUB_FILE_NOT_FOUND_EXCEPTION

        '''<remarks/>
        CONTENT_HUB_INVALID_OBJECT_TYPE_EXCEPTION

        '''<remarks/>
        CONTENT_HUB_INVALID_PAGE_NUMBER_EXCEPTION

        '''<remarks/>
        CONTENT_HUB_INVALID_PAYLOAD

        '''<remarks/>
        CONTENT_HUB_INVALID_RENDITION_PAGE_NUMBER_EXCEPTION

        '''<remarks/>
        CONTENT_HUB_ITEM_TYPE_NOT_FOUND_EXCEPTION

        '''<remarks/>
        CONTENT_HUB_OBJECT_NOT_FOUND_EXCEPTION

        '''<remarks/>
        CONTENT_HUB_OPERATION_NOT_SUPPORTED_EXCEPTION

        '''<remarks/>
        CONTENT_HUB_SECURITY_EXCEPTION

        '''<remarks/>
        CONTENT_HUB_TIMEOUT_EXCEPTION

        '''<remarks/>
        CONTENT_HUB_UNEXPECTED_EXCEPTION

        '''<remarks/>
        CUSTOM_METADATA_LIMIT_EXCEEDED

        '''<remarks/>
        CUSTOM_SETTINGS_LIMIT_EXCEEDED

        '''<remarks/>
        DATACLOUD_API_CLIENT_EXCEPTION

        '''<remarks/>
        DATACLOUD_API_DISABLED_EXCEPTION

        '''<remarks/>
        DATACLOUD_API_INVALID_QUERY_EXCEPTION

        '''<remarks/>
        DATACLOUD_API_SERVER_BUSY_EXCEPTION

        '''<remarks/>
        DATACLOUD_API_SERVER_EXCEPTION

        '''<remarks/>
        DATACLOUD_API_TIMEOUT_EXCEPTION

        '''<remarks/>
        DATACLOUD_API_UNAVAILABLE

        '''<remarks/>
        DUPLICATE_ARGUMENT_VALUE

        '''<remarks/>
        DUPLICATE_VALUE

        '''<remarks/>
        EMAIL_BATCH_SIZE_LIMIT_EXCEEDED

        '''<remarks/>
        EMAIL_TO_CASE_INVALID_ROUTING

        '''<remarks/>
        EMAIL_TO_CASE_LIMIT_EXCEEDED

        '''<remarks/>
        EMAIL_TO_CASE_NOT_ENABLED

        '''<remarks/>
        ENVIRONMENT_HUB_MEMBERSHIP_CONFLICT

        '''<remarks/>
        EXCEEDED_ID_LIMIT

        '''<remarks/>
        EXCEEDED_LEAD_CONVERT_LIMIT

        '''<remarks/>
        EXCEEDED_MAX_SIZE_REQUEST

        '''<remarks/>
        EXCEEDED_MAX_TYPES_LIMIT

        '''<remarks/>
        EXCEEDED_QUOTA

        '''<remarks/>
        EXTERNAL_OBJECT_AUTHENTICATION_EXCEPTION

        '''<remarks/>
        EXTERNAL_OBJECT_CONNECTION_EXCEPTION

        '''<remarks/>
        EXTERNAL_OBJECT_EXCEPTION

        '''<remarks/>
        EXTERNAL_OBJECT_UNSUPPORTED_EXCEPTION

        '''<remarks/>
        FEDERATED_SEARCH_ERROR

        '''<remarks/>
        FEED_NOT_ENABLED_FOR_OBJECT

        '''<remarks/>
        FUNCTIONALITY_NOT_ENABLED

        '''<remarks/>
        FUNCTIONALITY_TEMPORARILY_UNAVAILABLE

        '''<remarks/>
        ILLEGAL_QUERY_PARAMETER_VALUE

        '''<remarks/>
        INACTIVE_OWNER_OR_USER

        '''<remarks/>
        INACTIVE_PORTAL

        '''<remarks/>
        INSERT_UPDATE_DELETE_NOT_ALLOWED_DURING_MAINTENANCE

        '''<remarks/>
        INSUFFICIENT_ACCESS

        '''<remarks/>
        INTERNAL_CANVAS_ERROR

        '''<remarks/>
        INVALID_ASSIGNMENT_RULE

        '''<remarks/>
        INVALID_BATCH_REQUEST

        '''<remarks/>
        INVALID_BATCH_SIZE

        '''<remarks/>
        INVALID_CLIENT

        '''<remarks/>
        INVALID_CROSS_REFERENCE_KEY

        '''<remarks/>
        INVALID_DATE_FORMAT

        '''<remarks/>
        INVALID_FIELD

        '''<remarks/>
        INVALID_FILTER_LANGUAGE

        '''<remarks/>
        INVALID_FILTER_VALUE

        '''<remarks/>
        INVALID_ID_FIELD

        '''<remarks/>
        INVALID_INPUT_COMBINATION

        '''<remarks/>
        INVALID_LOCALE_LANGUAGE

        '''<remarks/>
        INVALID_LOCATOR

        '''<remarks/>
        INVALID_LOGIN

        '''<remarks/>
        INVALID_MULTIPART_REQUEST

        '''<remarks/>
        INVALID_NEW_PASSWORD

        '''<remarks/>
        INVALID_OPERATION

        '''<remarks/>
        INVALID_OPERATION_WITH_EXPIRED_PASSWORD

        '''<remarks/>
        INVALID_PACKAGE_VERSION

        '''<remarks/>
        INVALID_PAGING_OPTION

        '''<remarks/>
        INVALID_QUERY_FILTER_OPERATOR

        '''<remarks/>
        INVALID_QUERY_LOCATOR

        '''<remarks/>
        INVALID_QUERY_SCOPE

        '''<remarks/>
        INVALID_REPLICATION_DATE

        '''<remarks/>
        INVALID_SEARCH

        '''<remarks/>
        INVALID_SEARCH_SCOPE

        '''<remarks/>
        INVALID_SESSION_ID

        '''<remarks/>
        INVALID_SOAP_HEADER

        '''<remarks/>
        INVALID_SORT_OPTION

        '''<remarks/>
        INVALID_SSO_GATEWAY_URL

        '''<remarks/>
        INVALID_TYPE

        '''<remarks/>
        INVALID_TYPE_FOR_OPERATION

        '''<remarks/>
        JIGSAW_ACTION_DISABLED

        '''<remarks/>
        JIGSAW_IMPORT_LIMIT_EXCEEDED

        '''<remarks/>
        JIGSAW_REQUEST_NOT_SUPPORTED

        '''<remarks/>
        JSON_PARSER_ERROR

        '''<remarks/>
        KEY_HAS_BEEN_DESTROYED

        '''<remarks/>
        LICENSING_DATA_ERROR

        '''<remarks/>
        LICENSING_UNKNOWN_ERROR

        '''<remarks/>
        LIMIT_EXCEEDED

        '''<remarks/>
        LOGIN_CHALLENGE_ISSUED

        '''<remarks/>
        LOGIN_CHALLENGE_PENDING

        '''<remarks/>
        LOGIN_DURING_RESTRICTED_DOMAIN

        '''<remarks/>
        LOGIN_DURING_RESTRICTED_TIME

        '''<remarks/>
        LOGIN_MUST_USE_SECURITY_TOKEN

        '''<remarks/>
        MALFORMED_ID

        '''<remarks/>
        MALFORMED_QUERY

        '''<remarks/>
        MALFORMED_SEARCH

        '''<remarks/>
        MISSING_ARGUMENT

        '''<remarks/>
        MISSING_RECORD

        '''<remarks/>
        MODIFIED

        '''<remarks/>
        MUTUAL_AUTHENTICATION_FAILED

        '''<remarks/>
        NOT_ACCEPTABLE

        '''<remarks/>
        NOT_MODIFIED

        '''<remarks/>
        NO_SOFTPHONE_LAYOUT

        '''<remarks/>
        NUMBER_OUTSIDE_VALID_RANGE

        '''<remarks/>
        OPERATION_TOO_LARGE

        '''<remarks/>
        ORG_IN_MAINTENANCE

        '''<remarks/>
        ORG_IS_DOT_ORG

        '''<remarks/>
        ORG_IS_SIGNING_UP

        '''<remarks/>
        ORG_LOCKED

        '''<remarks/>
        ORG_NOT_OWNED_BY_INSTANCE

        '''<remarks/>
        PASSWORD_LOCKOUT

        '''<remarks/>
        PORTAL_NO_ACCESS

        '''<remarks/>
        POST_BODY_PARSE_ERROR

        '''<remarks/>
        QUERY_TIMEOUT

        '''<remarks/>
        QUERY_TOO_COMPLICATED

        '''<remarks/>
        REQUEST_LIMIT_EXCEEDED

        '''<remarks/>
        REQUEST_RUNNING_TOO_LONG

        '''<remarks/>
        SERVER_UNAVAILABLE

        '''<remarks/>
        SERVICE_DESK_NOT_ENABLED

        '''<remarks/>
        SOCIALCRM_FEEDSERVICE_API_CLIENT_EXCEPTION

        '''<remarks/>
        SOCIALCRM_FEEDSERVICE_API_SERVER_EXCEPTION

        '''<remarks/>
        SOCIALCRM_FEEDSERVICE_API_UNAVAILABLE

        '''<remarks/>
        SSO_SERVICE_DOWN

        '''<remarks/>
        SST_ADMIN_FILE_DOWNLOAD_EXCEPTION

        '''<remarks/>
        TOO_MANY_APEX_REQUESTS

        '''<remarks/>
        TOO_MANY_RECIPIENTS

        '''<remarks/>
        TOO_MANY_RECORDS

        '''<remarks/>
        TRIAL_EXPIRED

        '''<remarks/>
        TXN_SECURITY_END_A_SESSION

        '''<remarks/>
        TXN_SECURITY_NO_ACCESS

        '''<remarks/>
        TXN_SECURITY_TWO_FA_REQUIRED

        '''<remarks/>
        UNABLE_TO_LOCK_ROW

        '''<remarks/>
        UNKNOWN_ATTACHMENT_EXCEPTION

        '''<remarks/>
        UNKNOWN_EXCEPTION

        '''<remarks/>
        UNSUPPORTED_API_VERSION

        '''<remarks/>
        UNSUPPORTED_ATTACHMENT_ENCODING

        '''<remarks/>
        UNSUPPORTED_CLIENT

        '''<remarks/>
        UNSUPPORTED_MEDIA_TYPE

        '''<remarks/>
        XML_PARSER_ERROR
    End Enum


#End Region


    '''<remarks/>
    <GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),
     SerializableAttribute(),
     XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com")>
    Public Enum CaseType

        '''<remarks/>
        Nominative

        '''<remarks/>
        Accusative

        '''<remarks/>
        Genitive

        '''<remarks/>
        Dative

        '''<remarks/>
        Inessive

        '''<remarks/>
        Elative

        '''<remarks/>
        Illative

        '''<remarks/>
        Adessive

        '''<remarks/>
        Ablative

        '''<remarks/>
        Allative

        '''<remarks/>
        Essive

        '''<remarks/>
        Translative

        '''<remarks/>
        Partitive

        '''<remarks/>
        Objective

        '''<remarks/>
        Subjective

        '''<remarks/>
        Instrumental

        '''<remarks/>
        Prepositional

        '''<remarks/>
        Locative

        '''<remarks/>
        Vocative

        '''<remarks/>
        Sublative

        '''<remarks/>
        Superessive

        '''<remarks/>
        Delative

        '''<remarks/>
        Causalfinal

        '''<remarks/>
        Essiveformal

        '''<remarks/>
        Termanative

        '''<remarks/>
        Distributive

        '''<remarks/>
        Ergative

        '''<remarks/>
        Adverbial

        '''<remarks/>
        Abessive

        '''<remarks/>
        Comitative
    End Enum

    '''<remarks/>
    <GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),
     SerializableAttribute(),
     XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com")>
    Public Enum DebugLevel

        '''<remarks/>
        None

        '''<remarks/>
        DebugOnly

        '''<remarks/>
        Db
    End Enum

    '''<remarks/>
    <GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),
     SerializableAttribute(),
     XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com")>
    Public Enum FeedLayoutFilterType

        '''<remarks/>
        AllUpdates

        '''<remarks/>
        FeedItemType

        '''<remarks/>
        Custom
    End Enum


    '''<remarks/>
    <GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),
     SerializableAttribute(),
     XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com")>
    Public Enum OwnerChangeOptionType

        '''<remarks/>
        TransferOpenActivities

        '''<remarks/>
        TransferNotesAndAttachments

        '''<remarks/>
        TransferOthersOpenOpportunities

        '''<remarks/>
        TransferOwnedOpenOpportunities

        '''<remarks/>
        TransferContracts

        '''<remarks/>
        TransferOrders

        '''<remarks/>
        TransferContacts
    End Enum

    '''<remarks/>
    <GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),
     SerializableAttribute(),
     XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com")>
    Public Enum ReportChartSize

        '''<remarks/>
        SMALL

        '''<remarks/>
        MEDIUM

        '''<remarks/>
        LARGE
    End Enum

    '''<remarks/>
    <GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),
     SerializableAttribute(),
     XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com")>
    Public Enum EmailPriority

        '''<remarks/>
        Highest

        '''<remarks/>
        High

        '''<remarks/>
        Normal

        '''<remarks/>
        Low

        '''<remarks/>
        Lowest
    End Enum

    '''<remarks/>
    <GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),
     SerializableAttribute(),
     XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com")>
    Public Enum SendEmailOptOutPolicy

        '''<remarks/>
        SEND

        '''<remarks/>
        FILTER

        '''<remarks/>
        REJECT
    End Enum

    '''<remarks/>
    <GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),
     SerializableAttribute(),
     XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com")>
    Public Enum ShareAccessLevel

        '''<remarks/>
        Read

        '''<remarks/>
        Edit

        '''<remarks/>
        All
    End Enum

    '''<remarks/>
    <GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),
     SerializableAttribute(),
     XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com")>
    Public Enum Article

        '''<remarks/>
        None

        '''<remarks/>
        Indefinite

        '''<remarks/>
        Definite
    End Enum

    '''<remarks/>
    <GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),
     SerializableAttribute(),
     XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com")>
    Public Enum Gender

        '''<remarks/>
        Neuter

        '''<remarks/>
        Masculine

        '''<remarks/>
        Feminine

        '''<remarks/>
        AnimateMasculine
    End Enum

    '''<remarks/>
    <GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),
     SerializableAttribute(),
     XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com")>
    Public Enum GrammaticalNumber

        '''<remarks/>
        Singular

        '''<remarks/>
        Plural
    End Enum
    '''<remarks/>
    <GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),
     SerializableAttribute(),
     XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com")>
    Public Enum AppMenuType

        '''<remarks/>
        AppSwitcher

        '''<remarks/>
        Salesforce1

        '''<remarks/>
        NetworkTabs
    End Enum

    '''<remarks/>
    <GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),
     SerializableAttribute(),
     XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com")>
    Public Enum Possessive

        '''<remarks/>
        None

        '''<remarks/>
        First

        '''<remarks/>
        Second
    End Enum

    '''<remarks/>
    <GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),
     SerializableAttribute(),
     XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com")>
    Public Enum StartsWith

        '''<remarks/>
        Consonant

        '''<remarks/>
        Vowel

        '''<remarks/>
        Special
    End Enum
    '''<remarks/>
    <GeneratedCodeAttribute("wsdl", "2.0.50727.3038"),
     SerializableAttribute(),
     XmlTypeAttribute([Namespace]:="urn:partner.soap.sforce.com")>
    Public Enum FlexipageContextTypeEnum

        '''<remarks/>
        ENTITYNAME
    End Enum

End Namespace
