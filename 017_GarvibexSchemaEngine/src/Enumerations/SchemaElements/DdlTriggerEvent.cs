/*
 * Defines DdlTriggerEvent, which pairs an integer code with a Sql attribute holding the upper-case
 * event token for each server event name. The names run from single statements such as
 * CREATE_TABLE, through trace-style events such as LOCK_DEADLOCK, to grouped names such as
 * DDL_TABLE_EVENTS and TRC_LOCKS, so an event can be held as a typed value while its text stays
 * reachable through the attribute. Members are declared in strictly ascending numeric order and
 * fall into four bands: below 1000, 1014 to 1235, 10001 to 10076, and 11000 to 11021.
 */
namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using GarbeNix.Common.Sql.Attributes;

    /// <summary>
    /// https://docs.microsoft.com/en-us/sql/relational-databases/triggers/ddl-event-groups?view=sql-server-2017
    /// </summary>
    [Serializable]
    // ReSharper disable once CheckNamespace
    public enum DdlTriggerEvent
    {
        /// <summary>
        /// Single-statement events sit below 1000 and mostly come in blocks of create, alter and
        /// drop on consecutive values, here 21, 22 and 23. The enum has no Flags attribute and the
        /// values are not powers of two, so combining members with | gives a misleading result:
        /// CreateTable | AlterTable is 21 | 22 = 23, which is DropTable. Under binary serialization
        /// enum fields are stored as their integers, so renumbering a member changes what earlier
        /// stored numbers mean.
        /// </summary>
        [Sql("CREATE_TABLE")]
        CreateTable = 21,

        [Sql("ALTER_TABLE")]
        AlterTable = 22,

        [Sql("DROP_TABLE")]
        DropTable = 23,

        /// <summary>
        /// Index and statistics events follow the table block directly, at 24 to 29, instead of
        /// starting a new decade, so the tens digit alone does not identify the object kind.
        /// </summary>
        [Sql("CREATE_INDEX")]
        CreateIndex = 24,

        [Sql("ALTER_INDEX")]
        AlterIndex = 25,

        [Sql("DROP_INDEX")]
        DropIndex = 26,

        [Sql("CREATE_STATISTICS")]
        CreateStatistics = 27,

        [Sql("UPDATE_STATISTICS")]
        UpdateStatistics = 28,

        [Sql("DROP_STATISTICS")]
        DropStatistics = 29,

        /// <summary>
        /// Synonyms have create at 34 and drop at 36, with 35 unused. Casting 35 to this enum still
        /// compiles and runs, but Enum.IsDefined returns false for it and ToString yields "35"
        /// instead of a member name.
        /// </summary>
        [Sql("CREATE_SYNONYM")]
        CreateSynonym = 34,

        [Sql("DROP_SYNONYM")]
        DropSynonym = 36,

        [Sql("CREATE_VIEW")]
        CreateView = 41,

        [Sql("ALTER_VIEW")]
        AlterView = 42,

        [Sql("DROP_VIEW")]
        DropView = 43,

        [Sql("CREATE_PROCEDURE")]
        CreateProcedure = 51,

        [Sql("ALTER_PROCEDURE")]
        AlterProcedure = 52,

        [Sql("DROP_PROCEDURE")]
        DropProcedure = 53,

        [Sql("CREATE_FUNCTION")]
        CreateFunction = 61,

        [Sql("ALTER_FUNCTION")]
        AlterFunction = 62,

        [Sql("DROP_FUNCTION")]
        DropFunction = 63,

        [Sql("CREATE_TRIGGER")]
        CreateTrigger = 71,

        [Sql("ALTER_TRIGGER")]
        AlterTrigger = 72,

        [Sql("DROP_TRIGGER")]
        DropTrigger = 73,

        /// <summary>
        /// Event notifications repeat the same gap: 74 and 76 are defined and 75 is not.
        /// </summary>
        [Sql("CREATE_EVENT_NOTIFICATION")]
        CreateEventNotification = 74,

        [Sql("DROP_EVENT_NOTIFICATION")]
        DropEventNotification = 76,

        /// <summary>
        /// Types likewise define 91 and 93, with no member at 92.
        /// </summary>
        [Sql("CREATE_TYPE")]
        CreateType = 91,

        [Sql("DROP_TYPE")]
        DropType = 93,

        [Sql("CREATE_ASSEMBLY")]
        CreateAssembly = 101,

        [Sql("ALTER_ASSEMBLY")]
        AlterAssembly = 102,

        [Sql("DROP_ASSEMBLY")]
        DropAssembly = 103,

        /// <summary>
        /// User, role and application role events are packed into one run from 131 to 139, three
        /// values each in create, alter, drop order, instead of one decade per object kind.
        /// </summary>
        [Sql("CREATE_USER")]
        CreateUser = 131,

        [Sql("ALTER_USER")]
        AlterUser = 132,

        [Sql("DROP_USER")]
        DropUser = 133,

        [Sql("CREATE_ROLE")]
        CreateRole = 134,

        [Sql("ALTER_ROLE")]
        AlterRole = 135,

        [Sql("DROP_ROLE")]
        DropRole = 136,

        [Sql("CREATE_APPLICATION_ROLE")]
        CreateApplicationRole = 137,

        [Sql("ALTER_APPLICATION_ROLE")]
        AlterApplicationRole = 138,

        [Sql("DROP_APPLICATION_ROLE")]
        DropApplicationRole = 139,

        [Sql("CREATE_SCHEMA")]
        CreateSchema = 141,

        [Sql("ALTER_SCHEMA")]
        AlterSchema = 142,

        [Sql("DROP_SCHEMA")]
        DropSchema = 143,

        /// <summary>
        /// Login events continue the schema run at 144 to 146 instead of opening a new block. A
        /// lookup that assumes one object kind per decade would therefore group logins with
        /// schemas.
        /// </summary>
        [Sql("CREATE_LOGIN")]
        CreateLogin = 144,

        [Sql("ALTER_LOGIN")]
        AlterLogin = 145,

        [Sql("DROP_LOGIN")]
        DropLogin = 146,

        [Sql("CREATE_MESSAGE_TYPE")]
        CreateMessageType = 151,

        [Sql("ALTER_MESSAGE_TYPE")]
        AlterMessageType = 152,

        [Sql("DROP_MESSAGE_TYPE")]
        DropMessageType = 153,

        /// <summary>
        /// Contracts define only create at 154 and drop at 156, leaving 155 unassigned inside the
        /// Service Broker run from 151 to 166.
        /// </summary>
        [Sql("CREATE_CONTRACT")]
        CreateContract = 154,

        [Sql("DROP_CONTRACT")]
        DropContract = 156,

        [Sql("CREATE_QUEUE")]
        CreateQueue = 157,

        [Sql("ALTER_QUEUE")]
        AlterQueue = 158,

        [Sql("DROP_QUEUE")]
        DropQueue = 159,

        /// <summary>
        /// BROKER_QUEUE_DISABLED at 160 is not a create, alter or drop event, yet it sits between
        /// the queue block (157 to 159) and the service block (161 to 163).
        /// </summary>
        [Sql("BROKER_QUEUE_DISABLED")]
        BrokerQueueDisabled = 160,

        [Sql("CREATE_SERVICE")]
        CreateService = 161,

        [Sql("ALTER_SERVICE")]
        AlterService = 162,

        [Sql("DROP_SERVICE")]
        DropService = 163,

        [Sql("CREATE_ROUTE")]
        CreateRoute = 164,

        [Sql("ALTER_ROUTE")]
        AlterRoute = 165,

        [Sql("DROP_ROUTE")]
        DropRoute = 166,

        /// <summary>
        /// Permission events come in grant, deny, revoke order: 167 to 169 at server scope and 170
        /// to 172 at database scope.
        /// </summary>
        [Sql("GRANT_SERVER")]
        GrantServer = 167,

        [Sql("DENY_SERVER")]
        DenyServer = 168,

        [Sql("REVOKE_SERVER")]
        RevokeServer = 169,

        [Sql("GRANT_DATABASE")]
        GrantDatabase = 170,

        [Sql("DENY_DATABASE")]
        DenyDatabase = 171,

        [Sql("REVOKE_DATABASE")]
        RevokeDatabase = 172,

        [Sql("QUEUE_ACTIVATION")]
        QueueActivation = 173,

        [Sql("CREATE_REMOTE_SERVICE_BINDING")]
        CreateRemoteServiceBinding = 174,

        [Sql("ALTER_REMOTE_SERVICE_BINDING")]
        AlterRemoteServiceBinding = 175,

        [Sql("DROP_REMOTE_SERVICE_BINDING")]
        DropRemoteServiceBinding = 176,

        [Sql("CREATE_XML_SCHEMA_COLLECTION")]
        CreateXmlSchemaCollection = 177,

        [Sql("ALTER_XML_SCHEMA_COLLECTION")]
        AlterXmlSchemaCollection = 178,

        [Sql("DROP_XML_SCHEMA_COLLECTION")]
        DropXmlSchemaCollection = 179,

        /// <summary>
        /// Endpoints restart the decade pattern at 181 to 183, leaving 180 and 184 to 190
        /// unassigned.
        /// </summary>
        [Sql("CREATE_ENDPOINT")]
        CreateEndpoint = 181,

        [Sql("ALTER_ENDPOINT")]
        AlterEndpoint = 182,

        [Sql("DROP_ENDPOINT")]
        DropEndpoint = 183,

        /// <summary>
        /// Two object kinds share this decade: partition functions take 191 to 193 and partition
        /// schemes 194 to 196, and certificates follow at 197 to 199.
        /// </summary>
        [Sql("CREATE_PARTITION_FUNCTION")]
        CreatePartitionFunction = 191,

        [Sql("ALTER_PARTITION_FUNCTION")]
        AlterPartitionFunction = 192,

        [Sql("DROP_PARTITION_FUNCTION")]
        DropPartitionFunction = 193,

        [Sql("CREATE_PARTITION_SCHEME")]
        CreatePartitionScheme = 194,

        [Sql("ALTER_PARTITION_SCHEME")]
        AlterPartitionScheme = 195,

        [Sql("DROP_PARTITION_SCHEME")]
        DropPartitionScheme = 196,

        [Sql("CREATE_CERTIFICATE")]
        CreateCertificate = 197,

        [Sql("ALTER_CERTIFICATE")]
        AlterCertificate = 198,

        [Sql("DROP_CERTIFICATE")]
        DropCertificate = 199,

        /// <summary>
        /// Database events at 201 to 203 open a long run, up to 323, in which values are handed out
        /// one after another and not by decade. A new object kind can therefore begin at any digit.
        /// </summary>
        [Sql("CREATE_DATABASE")]
        CreateDatabase = 201,

        [Sql("ALTER_DATABASE")]
        AlterDatabase = 202,

        [Sql("DROP_DATABASE")]
        DropDatabase = 203,

        [Sql("ALTER_AUTHORIZATION_SERVER")]
        AlterAuthorizationServer = 204,

        [Sql("ALTER_AUTHORIZATION_DATABASE")]
        AlterAuthorizationDatabase = 205,

        [Sql("CREATE_XML_INDEX")]
        CreateXmlIndex = 206,

        [Sql("ADD_ROLE_MEMBER")]
        AddRoleMember = 207,

        [Sql("DROP_ROLE_MEMBER")]
        DropRoleMember = 208,

        [Sql("ADD_SERVER_ROLE_MEMBER")]
        AddServerRoleMember = 209,

        [Sql("DROP_SERVER_ROLE_MEMBER")]
        DropServerRoleMember = 210,

        [Sql("ALTER_EXTENDED_PROPERTY")]
        AlterExtendedProperty = 211,

        [Sql("ALTER_FULLTEXT_CATALOG")]
        AlterFulltextCatalog = 212,

        [Sql("ALTER_FULLTEXT_INDEX")]
        AlterFulltextIndex = 213,

        [Sql("ALTER_INSTANCE")]
        AlterInstance = 214,

        [Sql("ALTER_MESSAGE")]
        AlterMessage = 215,

        [Sql("ALTER_PLAN_GUIDE")]
        AlterPlanGuide = 216,

        [Sql("ALTER_REMOTE_SERVER")]
        AlterRemoteServer = 217,

        /// <summary>
        /// Bind and unbind events are split. BIND_DEFAULT and BIND_RULE sit at 218 and 219, their
        /// unbind counterparts at 242 and 243, and create and drop of defaults and rules fall
        /// between them at 220, 229, 231 and 239.
        /// </summary>
        [Sql("BIND_DEFAULT")]
        BindDefault = 218,

        [Sql("BIND_RULE")]
        BindRule = 219,

        [Sql("CREATE_DEFAULT")]
        CreateDefault = 220,

        [Sql("CREATE_EXTENDED_PROCEDURE")]
        CreateExtendedProcedure = 221,

        [Sql("CREATE_EXTENDED_PROPERTY")]
        CreateExtendedProperty = 222,

        [Sql("CREATE_FULLTEXT_CATALOG")]
        CreateFulltextCatalog = 223,

        [Sql("CREATE_FULLTEXT_INDEX")]
        CreateFulltextIndex = 224,

        [Sql("CREATE_LINKED_SERVER")]
        CreateLinkedServer = 225,

        [Sql("CREATE_LINKED_SERVER_LOGIN")]
        CreateLinkedServerLogin = 226,

        [Sql("CREATE_MESSAGE")]
        CreateMessage = 227,

        [Sql("CREATE_PLAN_GUIDE")]
        CreatePlanGuide = 228,

        [Sql("CREATE_RULE")]
        CreateRule = 229,

        [Sql("CREATE_REMOTE_SERVER")]
        CreateRemoteServer = 230,

        [Sql("DROP_DEFAULT")]
        DropDefault = 231,

        [Sql("DROP_EXTENDED_PROCEDURE")]
        DropExtendedProcedure = 232,

        [Sql("DROP_EXTENDED_PROPERTY")]
        DropExtendedProperty = 233,

        [Sql("DROP_FULLTEXT_CATALOG")]
        DropFulltextCatalog = 234,

        [Sql("DROP_FULLTEXT_INDEX")]
        DropFulltextIndex = 235,

        [Sql("DROP_LINKED_SERVER_LOGIN")]
        DropLinkedServerLogin = 236,

        [Sql("DROP_MESSAGE")]
        DropMessage = 237,

        [Sql("DROP_PLAN_GUIDE")]
        DropPlanGuide = 238,

        [Sql("DROP_RULE")]
        DropRule = 239,

        [Sql("DROP_REMOTE_SERVER")]
        DropRemoteServer = 240,

        /// <summary>
        /// RENAME is a bare token with no object kind, both in the member name and in the attribute
        /// text.
        /// </summary>
        [Sql("RENAME")]
        Rename = 241,

        [Sql("UNBIND_DEFAULT")]
        UnbindDefault = 242,

        [Sql("UNBIND_RULE")]
        UnbindRule = 243,

        [Sql("CREATE_SYMMETRIC_KEY")]
        CreateSymmetricKey = 244,

        [Sql("ALTER_SYMMETRIC_KEY")]
        AlterSymmetricKey = 245,

        [Sql("DROP_SYMMETRIC_KEY")]
        DropSymmetricKey = 246,

        [Sql("CREATE_ASYMMETRIC_KEY")]
        CreateAsymmetricKey = 247,

        [Sql("ALTER_ASYMMETRIC_KEY")]
        AlterAsymmetricKey = 248,

        [Sql("DROP_ASYMMETRIC_KEY")]
        DropAsymmetricKey = 249,

        /// <summary>
        /// 250 has no member. The service master key has only an alter member, at 251, just before
        /// the database master key block at 252 to 254.
        /// </summary>
        [Sql("ALTER_SERVICE_MASTER_KEY")]
        AlterServiceMasterKey = 251,

        [Sql("CREATE_MASTER_KEY")]
        CreateMasterKey = 252,

        [Sql("ALTER_MASTER_KEY")]
        AlterMasterKey = 253,

        [Sql("DROP_MASTER_KEY")]
        DropMasterKey = 254,

        [Sql("ADD_SIGNATURE_SCHEMA_OBJECT")]
        AddSignatureSchemaObject = 255,

        [Sql("DROP_SIGNATURE_SCHEMA_OBJECT")]
        DropSignatureSchemaObject = 256,

        [Sql("ADD_SIGNATURE")]
        AddSignature = 257,

        [Sql("DROP_SIGNATURE")]
        DropSignature = 258,

        [Sql("CREATE_CREDENTIAL")]
        CreateCredential = 259,

        [Sql("ALTER_CREDENTIAL")]
        AlterCredential = 260,

        [Sql("DROP_CREDENTIAL")]
        DropCredential = 261,

        /// <summary>
        /// Linked server events are spread out: create at 225, drop at 262 and alter at 263. Here
        /// drop has a lower value than alter, unlike the create, alter, drop order of most blocks.
        /// </summary>
        [Sql("DROP_LINKED_SERVER")]
        DropLinkedServer = 262,

        [Sql("ALTER_LINKED_SERVER")]
        AlterLinkedServer = 263,

        /// <summary>
        /// From 264 onward most object kinds again take three consecutive values in create, alter,
        /// drop order: event sessions 264 to 266, resource pools 267 to 269 and workload groups 270
        /// to 272. AlterResourceGovernorConfig at 273 and CreateSpatialIndex at 274 stand alone
        /// between them and the cryptographic provider block.
        /// </summary>
        [Sql("CREATE_EVENT_SESSION")]
        CreateEventSession = 264,

        [Sql("ALTER_EVENT_SESSION")]
        AlterEventSession = 265,

        [Sql("DROP_EVENT_SESSION")]
        DropEventSession = 266,

        [Sql("CREATE_RESOURCE_POOL")]
        CreateResourcePool = 267,

        [Sql("ALTER_RESOURCE_POOL")]
        AlterResourcePool = 268,

        [Sql("DROP_RESOURCE_POOL")]
        DropResourcePool = 269,

        [Sql("CREATE_WORKLOAD_GROUP")]
        CreateWorkloadGroup = 270,

        [Sql("ALTER_WORKLOAD_GROUP")]
        AlterWorkloadGroup = 271,

        [Sql("DROP_WORKLOAD_GROUP")]
        DropWorkloadGroup = 272,

        [Sql("ALTER_RESOURCE_GOVERNOR_CONFIG")]
        AlterResourceGovernorConfig = 273,

        [Sql("CREATE_SPATIAL_INDEX")]
        CreateSpatialIndex = 274,

        [Sql("CREATE_CRYPTOGRAPHIC_PROVIDER")]
        CreateCryptographicProvider = 275,

        [Sql("ALTER_CRYPTOGRAPHIC_PROVIDER")]
        AlterCryptographicProvider = 276,

        [Sql("DROP_CRYPTOGRAPHIC_PROVIDER")]
        DropCryptographicProvider = 277,

        [Sql("CREATE_DATABASE_ENCRYPTION_KEY")]
        CreateDatabaseEncryptionKey = 278,

        [Sql("ALTER_DATABASE_ENCRYPTION_KEY")]
        AlterDatabaseEncryptionKey = 279,

        [Sql("DROP_DATABASE_ENCRYPTION_KEY")]
        DropDatabaseEncryptionKey = 280,

        [Sql("CREATE_BROKER_PRIORITY")]
        CreateBrokerPriority = 281,

        [Sql("ALTER_BROKER_PRIORITY")]
        AlterBrokerPriority = 282,

        [Sql("DROP_BROKER_PRIORITY")]
        DropBrokerPriority = 283,

        [Sql("CREATE_SERVER_AUDIT")]
        CreateServerAudit = 284,

        [Sql("ALTER_SERVER_AUDIT")]
        AlterServerAudit = 285,

        [Sql("DROP_SERVER_AUDIT")]
        DropServerAudit = 286,

        [Sql("CREATE_SERVER_AUDIT_SPECIFICATION")]
        CreateServerAuditSpecification = 287,

        [Sql("ALTER_SERVER_AUDIT_SPECIFICATION")]
        AlterServerAuditSpecification = 288,

        [Sql("DROP_SERVER_AUDIT_SPECIFICATION")]
        DropServerAuditSpecification = 289,

        [Sql("CREATE_DATABASE_AUDIT_SPECIFICATION")]
        CreateDatabaseAuditSpecification = 290,

        [Sql("ALTER_DATABASE_AUDIT_SPECIFICATION")]
        AlterDatabaseAuditSpecification = 291,

        [Sql("DROP_DATABASE_AUDIT_SPECIFICATION")]
        DropDatabaseAuditSpecification = 292,

        [Sql("CREATE_FULLTEXT_STOPLIST")]
        CreateFulltextStoplist = 293,

        [Sql("ALTER_FULLTEXT_STOPLIST")]
        AlterFulltextStoplist = 294,

        [Sql("DROP_FULLTEXT_STOPLIST")]
        DropFulltextStoplist = 295,

        [Sql("ALTER_SERVER_CONFIGURATION")]
        AlterServerConfiguration = 296,

        [Sql("CREATE_SEARCH_PROPERTY_LIST")]
        CreateSearchPropertyList = 297,

        [Sql("ALTER_SEARCH_PROPERTY_LIST")]
        AlterSearchPropertyList = 298,

        [Sql("DROP_SEARCH_PROPERTY_LIST")]
        DropSearchPropertyList = 299,

        [Sql("CREATE_SERVER_ROLE")]
        CreateServerRole = 300,

        [Sql("ALTER_SERVER_ROLE")]
        AlterServerRole = 301,

        [Sql("DROP_SERVER_ROLE")]
        DropServerRole = 302,

        [Sql("CREATE_SEQUENCE")]
        CreateSequence = 303,

        [Sql("ALTER_SEQUENCE")]
        AlterSequence = 304,

        [Sql("DROP_SEQUENCE")]
        DropSequence = 305,

        [Sql("CREATE_AVAILABILITY_GROUP")]
        CreateAvailabilityGroup = 306,

        [Sql("ALTER_AVAILABILITY_GROUP")]
        AlterAvailabilityGroup = 307,

        [Sql("DROP_AVAILABILITY_GROUP")]
        DropAvailabilityGroup = 308,

        /// <summary>
        /// Audit events depart from the usual order within their block: create is 309, drop is 310
        /// and alter is 311. Finding alter or drop by adding 1 or 2 to a create value would give
        /// the wrong member here.
        /// </summary>
        [Sql("CREATE_AUDIT")]
        CreateAudit = 309,

        [Sql("DROP_AUDIT")]
        DropAudit = 310,

        [Sql("ALTER_AUDIT")]
        AlterAudit = 311,

        [Sql("CREATE_SECURITY_POLICY")]
        CreateSecurityPolicy = 312,

        [Sql("ALTER_SECURITY_POLICY")]
        AlterSecurityPolicy = 313,

        [Sql("DROP_SECURITY_POLICY")]
        DropSecurityPolicy = 314,

        /// <summary>
        /// Column master keys have only create and drop, at 315 and 316. Column encryption keys
        /// that follow take the full three values, 317 to 319.
        /// </summary>
        [Sql("CREATE_COLUMN_MASTER_KEY")]
        CreateColumnMasterKey = 315,

        [Sql("DROP_COLUMN_MASTER_KEY")]
        DropColumnMasterKey = 316,

        [Sql("CREATE_COLUMN_ENCRYPTION_KEY")]
        CreateColumnEncryptionKey = 317,

        [Sql("ALTER_COLUMN_ENCRYPTION_KEY")]
        AlterColumnEncryptionKey = 318,

        [Sql("DROP_COLUMN_ENCRYPTION_KEY")]
        DropColumnEncryptionKey = 319,

        [Sql("ALTER_DATABASE_SCOPED_CONFIGURATION")]
        AlterDatabaseScopedConfiguration = 320,

        [Sql("CREATE_EXTERNAL_RESOURCE_POOL")]
        CreateExternalResourcePool = 321,

        [Sql("ALTER_EXTERNAL_RESOURCE_POOL")]
        AlterExternalResourcePool = 322,

        [Sql("DROP_EXTERNAL_RESOURCE_POOL")]
        DropExternalResourcePool = 323,

        /// <summary>
        /// Values from 1014 upward are not DDL statements. They are event names such as
        /// AUDIT_LOGIN, LOCK_DEADLOCK and SP_CACHEMISS, and this band leaves many codes unassigned
        /// between members; for example, nothing lies between 1015 and 1020.
        /// </summary>
        [Sql("AUDIT_LOGIN")]
        AuditLogin = 1014,

        [Sql("AUDIT_LOGOUT")]
        AuditLogout = 1015,

        [Sql("AUDIT_LOGIN_FAILED")]
        AuditLoginFailed = 1020,

        [Sql("EVENTLOG")]
        Eventlog = 1021,

        [Sql("ERRORLOG")]
        Errorlog = 1022,

        [Sql("LOCK_DEADLOCK")]
        LockDeadlock = 1025,

        /// <summary>
        /// This member's simple name matches System.Exception, which the file imports. Outside the
        /// enum body it is always written as DdlTriggerEvent.Exception, so the two do not clash in
        /// calling code.
        /// </summary>
        [Sql("EXCEPTION")]
        Exception = 1033,

        [Sql("SP_CACHEMISS")]
        SpCachemiss = 1034,

        [Sql("SP_CACHEINSERT")]
        SpCacheinsert = 1035,

        [Sql("SP_CACHEREMOVE")]
        SpCacheremove = 1036,

        [Sql("SP_RECOMPILE")]
        SpRecompile = 1037,

        [Sql("OBJECT_CREATED")]
        ObjectCreated = 1046,

        [Sql("OBJECT_DELETED")]
        ObjectDeleted = 1047,

        [Sql("HASH_WARNING")]
        HashWarning = 1055,

        [Sql("LOCK_DEADLOCK_CHAIN")]
        LockDeadlockChain = 1059,

        [Sql("LOCK_ESCALATION")]
        LockEscalation = 1060,

        [Sql("OLEDB_ERRORS")]
        OledbErrors = 1061,

        [Sql("EXECUTION_WARNINGS")]
        ExecutionWarnings = 1067,

        [Sql("SORT_WARNINGS")]
        SortWarnings = 1069,

        [Sql("MISSING_COLUMN_STATISTICS")]
        MissingColumnStatistics = 1079,

        [Sql("MISSING_JOIN_PREDICATE")]
        MissingJoinPredicate = 1080,

        [Sql("SERVER_MEMORY_CHANGE")]
        ServerMemoryChange = 1081,

        /// <summary>
        /// USERCONFIGURABLE_0 to USERCONFIGURABLE_9 take 1082 to 1091, so slot N is 1082 + N; for
        /// example, Userconfigurable3 is 1085. The member names drop the underscore before the
        /// digit, so splitting a name on capital letters gives USERCONFIGURABLE0 and not the
        /// attribute text.
        /// </summary>
        [Sql("USERCONFIGURABLE_0")]
        Userconfigurable0 = 1082,

        [Sql("USERCONFIGURABLE_1")]
        Userconfigurable1 = 1083,

        [Sql("USERCONFIGURABLE_2")]
        Userconfigurable2 = 1084,

        [Sql("USERCONFIGURABLE_3")]
        Userconfigurable3 = 1085,

        [Sql("USERCONFIGURABLE_4")]
        Userconfigurable4 = 1086,

        [Sql("USERCONFIGURABLE_5")]
        Userconfigurable5 = 1087,

        [Sql("USERCONFIGURABLE_6")]
        Userconfigurable6 = 1088,

        [Sql("USERCONFIGURABLE_7")]
        Userconfigurable7 = 1089,

        [Sql("USERCONFIGURABLE_8")]
        Userconfigurable8 = 1090,

        [Sql("USERCONFIGURABLE_9")]
        Userconfigurable9 = 1091,

        /// <summary>
        /// File size events take four consecutive codes, 1092 to 1095, with data before log and
        /// grow before shrink.
        /// </summary>
        [Sql("DATA_FILE_AUTO_GROW")]
        DataFileAutoGrow = 1092,

        [Sql("LOG_FILE_AUTO_GROW")]
        LogFileAutoGrow = 1093,

        [Sql("DATA_FILE_AUTO_SHRINK")]
        DataFileAutoShrink = 1094,

        [Sql("LOG_FILE_AUTO_SHRINK")]
        LogFileAutoShrink = 1095,

        /// <summary>
        /// The AUDIT_..._EVENT members from 1102 onward are mostly one apart, with single skipped
        /// codes such as 1113, between 1112 and 1114, and 1118, between 1117 and 1119.
        /// </summary>
        [Sql("AUDIT_DATABASE_SCOPE_GDR_EVENT")]
        AuditDatabaseScopeGdrEvent = 1102,

        [Sql("AUDIT_SCHEMA_OBJECT_GDR_EVENT")]
        AuditSchemaObjectGdrEvent = 1103,

        [Sql("AUDIT_ADDLOGIN_EVENT")]
        AuditAddloginEvent = 1104,

        [Sql("AUDIT_LOGIN_GDR_EVENT")]
        AuditLoginGdrEvent = 1105,

        [Sql("AUDIT_LOGIN_CHANGE_PROPERTY_EVENT")]
        AuditLoginChangePropertyEvent = 1106,

        [Sql("AUDIT_LOGIN_CHANGE_PASSWORD_EVENT")]
        AuditLoginChangePasswordEvent = 1107,

        [Sql("AUDIT_ADD_LOGIN_TO_SERVER_ROLE_EVENT")]
        AuditAddLoginToServerRoleEvent = 1108,

        [Sql("AUDIT_ADD_DB_USER_EVENT")]
        AuditAddDbUserEvent = 1109,

        [Sql("AUDIT_ADD_MEMBER_TO_DB_ROLE_EVENT")]
        AuditAddMemberToDbRoleEvent = 1110,

        [Sql("AUDIT_ADD_ROLE_EVENT")]
        AuditAddRoleEvent = 1111,

        [Sql("AUDIT_APP_ROLE_CHANGE_PASSWORD_EVENT")]
        AuditAppRoleChangePasswordEvent = 1112,

        [Sql("AUDIT_SCHEMA_OBJECT_ACCESS_EVENT")]
        AuditSchemaObjectAccessEvent = 1114,

        [Sql("AUDIT_BACKUP_RESTORE_EVENT")]
        AuditBackupRestoreEvent = 1115,

        [Sql("AUDIT_DBCC_EVENT")]
        AuditDbccEvent = 1116,

        [Sql("AUDIT_CHANGE_AUDIT_EVENT")]
        AuditChangeAuditEvent = 1117,

        [Sql("OLEDB_CALL_EVENT")]
        OledbCallEvent = 1119,

        [Sql("OLEDB_QUERYINTERFACE_EVENT")]
        OledbQueryinterfaceEvent = 1120,

        [Sql("OLEDB_DATAREAD_EVENT")]
        OledbDatareadEvent = 1121,

        /// <summary>
        /// SHOWPLAN_XML at 1122 is followed by a gap of two codes, 1123 and 1124, before the
        /// deprecation events at 1125 and 1126.
        /// </summary>
        [Sql("SHOWPLAN_XML")]
        ShowplanXml = 1122,

        [Sql("DEPRECATION_ANNOUNCEMENT")]
        DeprecationAnnouncement = 1125,

        [Sql("DEPRECATION_FINAL_SUPPORT")]
        DeprecationFinalSupport = 1126,

        [Sql("EXCHANGE_SPILL_EVENT")]
        ExchangeSpillEvent = 1127,

        [Sql("AUDIT_DATABASE_MANAGEMENT_EVENT")]
        AuditDatabaseManagementEvent = 1128,

        [Sql("AUDIT_DATABASE_OBJECT_MANAGEMENT_EVENT")]
        AuditDatabaseObjectManagementEvent = 1129,

        [Sql("AUDIT_DATABASE_PRINCIPAL_MANAGEMENT_EVENT")]
        AuditDatabasePrincipalManagementEvent = 1130,

        [Sql("AUDIT_SCHEMA_OBJECT_MANAGEMENT_EVENT")]
        AuditSchemaObjectManagementEvent = 1131,

        [Sql("AUDIT_SERVER_PRINCIPAL_IMPERSONATION_EVENT")]
        AuditServerPrincipalImpersonationEvent = 1132,

        [Sql("AUDIT_DATABASE_PRINCIPAL_IMPERSONATION_EVENT")]
        AuditDatabasePrincipalImpersonationEvent = 1133,

        [Sql("AUDIT_SERVER_OBJECT_TAKE_OWNERSHIP_EVENT")]
        AuditServerObjectTakeOwnershipEvent = 1134,

        [Sql("AUDIT_DATABASE_OBJECT_TAKE_OWNERSHIP_EVENT")]
        AuditDatabaseObjectTakeOwnershipEvent = 1135,

        [Sql("BLOCKED_PROCESS_REPORT")]
        BlockedProcessReport = 1137,

        [Sql("SHOWPLAN_XML_STATISTICS_PROFILE")]
        ShowplanXmlStatisticsProfile = 1146,

        [Sql("DEADLOCK_GRAPH")]
        DeadlockGraph = 1148,

        [Sql("TRACE_FILE_CLOSE")]
        TraceFileClose = 1150,

        /// <summary>
        /// AUDIT_CHANGE_DATABASE_OWNER has no _EVENT suffix, unlike the
        /// AUDIT_SCHEMA_OBJECT_TAKE_OWNERSHIP_EVENT that follows at 1153. The suffix therefore
        /// cannot be used to recognise members of this band.
        /// </summary>
        [Sql("AUDIT_CHANGE_DATABASE_OWNER")]
        AuditChangeDatabaseOwner = 1152,

        [Sql("AUDIT_SCHEMA_OBJECT_TAKE_OWNERSHIP_EVENT")]
        AuditSchemaObjectTakeOwnershipEvent = 1153,

        [Sql("FT_CRAWL_STARTED")]
        FtCrawlStarted = 1155,

        [Sql("FT_CRAWL_STOPPED")]
        FtCrawlStopped = 1156,

        [Sql("FT_CRAWL_ABORTED")]
        FtCrawlAborted = 1157,

        [Sql("USER_ERROR_MESSAGE")]
        UserErrorMessage = 1162,

        [Sql("OBJECT_ALTERED")]
        ObjectAltered = 1164,

        [Sql("SQL_STMTRECOMPILE")]
        SqlStmtrecompile = 1166,

        [Sql("DATABASE_MIRRORING_STATE_CHANGE")]
        DatabaseMirroringStateChange = 1167,

        [Sql("SHOWPLAN_XML_FOR_QUERY_COMPILE")]
        ShowplanXmlForQueryCompile = 1168,

        [Sql("SHOWPLAN_ALL_FOR_QUERY_COMPILE")]
        ShowplanAllForQueryCompile = 1169,

        [Sql("AUDIT_SERVER_SCOPE_GDR_EVENT")]
        AuditServerScopeGdrEvent = 1170,

        [Sql("AUDIT_SERVER_OBJECT_GDR_EVENT")]
        AuditServerObjectGdrEvent = 1171,

        [Sql("AUDIT_DATABASE_OBJECT_GDR_EVENT")]
        AuditDatabaseObjectGdrEvent = 1172,

        [Sql("AUDIT_SERVER_OPERATION_EVENT")]
        AuditServerOperationEvent = 1173,

        [Sql("AUDIT_SERVER_ALTER_TRACE_EVENT")]
        AuditServerAlterTraceEvent = 1175,

        [Sql("AUDIT_SERVER_OBJECT_MANAGEMENT_EVENT")]
        AuditServerObjectManagementEvent = 1176,

        [Sql("AUDIT_SERVER_PRINCIPAL_MANAGEMENT_EVENT")]
        AuditServerPrincipalManagementEvent = 1177,

        [Sql("AUDIT_DATABASE_OPERATION_EVENT")]
        AuditDatabaseOperationEvent = 1178,

        [Sql("AUDIT_DATABASE_OBJECT_ACCESS_EVENT")]
        AuditDatabaseObjectAccessEvent = 1180,

        [Sql("OLEDB_PROVIDER_INFORMATION")]
        OledbProviderInformation = 1194,

        [Sql("MOUNT_TAPE")]
        MountTape = 1195,

        [Sql("ASSEMBLY_LOAD")]
        AssemblyLoad = 1196,

        [Sql("XQUERY_STATIC_TYPE")]
        XqueryStaticType = 1198,

        /// <summary>
        /// The query notification tokens have a double underscore after QN, while the member names
        /// collapse it. QnSubscription maps to QN__SUBSCRIPTION, so text rebuilt from the member
        /// name would have one underscore and would not match.
        /// </summary>
        [Sql("QN__SUBSCRIPTION")]
        QnSubscription = 1199,

        [Sql("QN__PARAMETER_TABLE")]
        QnParameterTable = 1200,

        [Sql("QN__TEMPLATE")]
        QnTemplate = 1201,

        [Sql("QN__DYNAMICS")]
        QnDynamics = 1202,

        [Sql("BITMAP_WARNING")]
        BitmapWarning = 1212,

        [Sql("DATABASE_SUSPECT_DATA_PAGE")]
        DatabaseSuspectDataPage = 1213,

        [Sql("CPU_THRESHOLD_EXCEEDED")]
        CpuThresholdExceeded = 1214,

        /// <summary>
        /// AUDIT_FULLTEXT at 1235 is the highest value in this band and follows
        /// CPU_THRESHOLD_EXCEEDED at 1214 after a gap of twenty unassigned codes.
        /// </summary>
        [Sql("AUDIT_FULLTEXT")]
        AuditFulltext = 1235,

        /// <summary>
        /// All defined events.
        /// </summary>
        [Sql("DDL_EVENTS")]
        DdlEvents = 10001,

        /// <summary>
        /// Group names begin at 10001 and each stands for a set of single events. Nothing in the
        /// values links a group to its members; for example, DdlTableEvents at 10018 has no numeric
        /// tie to CreateTable at 21. Membership is therefore not recoverable from this enum by
        /// arithmetic or range checks.
        /// </summary>
        [Sql("DDL_SERVER_LEVEL_EVENTS")]
        DdlServerLevelEvents = 10002,

        [Sql("DDL_ENDPOINT_EVENTS")]
        DdlEndpointEvents = 10003,

        [Sql("DDL_DATABASE_EVENTS")]
        DdlDatabaseEvents = 10004,

        [Sql("DDL_SERVER_SECURITY_EVENTS")]
        DdlServerSecurityEvents = 10005,

        [Sql("DDL_LOGIN_EVENTS")]
        DdlLoginEvents = 10006,

        [Sql("DDL_GDR_SERVER_EVENTS")]
        DdlGdrServerEvents = 10007,

        [Sql("DDL_AUTHORIZATION_SERVER_EVENTS")]
        DdlAuthorizationServerEvents = 10008,

        [Sql("DDL_CREDENTIAL_EVENTS")]
        DdlCredentialEvents = 10009,

        [Sql("DDL_SERVICE_MASTER_KEY_EVENTS")]
        DdlServiceMasterKeyEvents = 10010,

        [Sql("DDL_EXTENDED_PROCEDURE_EVENTS")]
        DdlExtendedProcedureEvents = 10011,

        [Sql("DDL_LINKED_SERVER_EVENTS")]
        DdlLinkedServerEvents = 10012,

        [Sql("DDL_LINKED_SERVER_LOGIN_EVENTS")]
        DdlLinkedServerLoginEvents = 10013,

        [Sql("DDL_MESSAGE_EVENTS")]
        DdlMessageEvents = 10014,

        [Sql("DDL_REMOTE_SERVER_EVENTS")]
        DdlRemoteServerEvents = 10015,

        [Sql("DDL_DATABASE_LEVEL_EVENTS")]
        DdlDatabaseLevelEvents = 10016,

        [Sql("DDL_TABLE_VIEW_EVENTS")]
        DdlTableViewEvents = 10017,

        [Sql("DDL_TABLE_EVENTS")]
        DdlTableEvents = 10018,

        [Sql("DDL_VIEW_EVENTS")]
        DdlViewEvents = 10019,

        [Sql("DDL_INDEX_EVENTS")]
        DdlIndexEvents = 10020,

        [Sql("DDL_STATISTICS_EVENTS")]
        DdlStatisticsEvents = 10021,

        [Sql("DDL_SYNONYM_EVENTS")]
        DdlSynonymEvents = 10022,

        [Sql("DDL_FUNCTION_EVENTS")]
        DdlFunctionEvents = 10023,

        [Sql("DDL_PROCEDURE_EVENTS")]
        DdlProcedureEvents = 10024,

        [Sql("DDL_TRIGGER_EVENTS")]
        DdlTriggerEvents = 10025,

        [Sql("DDL_EVENT_NOTIFICATION_EVENTS")]
        DdlEventNotificationEvents = 10026,

        [Sql("DDL_ASSEMBLY_EVENTS")]
        DdlAssemblyEvents = 10027,

        [Sql("DDL_TYPE_EVENTS")]
        DdlTypeEvents = 10028,

        [Sql("DDL_DATABASE_SECURITY_EVENTS")]
        DdlDatabaseSecurityEvents = 10029,

        [Sql("DDL_CERTIFICATE_EVENTS")]
        DdlCertificateEvents = 10030,

        [Sql("DDL_USER_EVENTS")]
        DdlUserEvents = 10031,

        [Sql("DDL_ROLE_EVENTS")]
        DdlRoleEvents = 10032,

        [Sql("DDL_APPLICATION_ROLE_EVENTS")]
        DdlApplicationRoleEvents = 10033,

        [Sql("DDL_SCHEMA_EVENTS")]
        DdlSchemaEvents = 10034,

        [Sql("DDL_GDR_DATABASE_EVENTS")]
        DdlGdrDatabaseEvents = 10035,

        [Sql("DDL_AUTHORIZATION_DATABASE_EVENTS")]
        DdlAuthorizationDatabaseEvents = 10036,

        [Sql("DDL_SYMMETRIC_KEY_EVENTS")]
        DdlSymmetricKeyEvents = 10037,

        [Sql("DDL_ASYMMETRIC_KEY_EVENTS")]
        DdlAsymmetricKeyEvents = 10038,

        [Sql("DDL_CRYPTO_SIGNATURE_EVENTS")]
        DdlCryptoSignatureEvents = 10039,

        [Sql("DDL_MASTER_KEY_EVENTS")]
        DdlMasterKeyEvents = 10040,

        [Sql("DDL_SSB_EVENTS")]
        DdlSsbEvents = 10041,

        [Sql("DDL_MESSAGE_TYPE_EVENTS")]
        DdlMessageTypeEvents = 10042,

        [Sql("DDL_CONTRACT_EVENTS")]
        DdlContractEvents = 10043,

        [Sql("DDL_QUEUE_EVENTS")]
        DdlQueueEvents = 10044,

        [Sql("DDL_SERVICE_EVENTS")]
        DdlServiceEvents = 10045,

        [Sql("DDL_ROUTE_EVENTS")]
        DdlRouteEvents = 10046,

        [Sql("DDL_REMOTE_SERVICE_BINDING_EVENTS")]
        DdlRemoteServiceBindingEvents = 10047,

        [Sql("DDL_XML_SCHEMA_COLLECTION_EVENTS")]
        DdlXmlSchemaCollectionEvents = 10048,

        /// <summary>
        /// Partition groups follow a parent-first order here: DDL_PARTITION_EVENTS at 10049 comes
        /// just before its function and scheme groups at 10050 and 10051. Earlier groups such as
        /// DDL_TABLE_VIEW_EVENTS at 10017, followed by the table and view groups, use the same
        /// order.
        /// </summary>
        [Sql("DDL_PARTITION_EVENTS")]
        DdlPartitionEvents = 10049,

        [Sql("DDL_PARTITION_FUNCTION_EVENTS")]
        DdlPartitionFunctionEvents = 10050,

        [Sql("DDL_PARTITION_SCHEME_EVENTS")]
        DdlPartitionSchemeEvents = 10051,

        [Sql("DDL_DEFAULT_EVENTS")]
        DdlDefaultEvents = 10052,

        [Sql("DDL_EXTENDED_PROPERTY_EVENTS")]
        DdlExtendedPropertyEvents = 10053,

        [Sql("DDL_FULLTEXT_CATALOG_EVENTS")]
        DdlFulltextCatalogEvents = 10054,

        [Sql("DDL_PLAN_GUIDE_EVENTS")]
        DdlPlanGuideEvents = 10055,

        [Sql("DDL_RULE_EVENTS")]
        DdlRuleEvents = 10056,

        [Sql("DDL_EVENT_SESSION_EVENTS")]
        DdlEventSessionEvents = 10057,

        [Sql("DDL_RESOURCE_GOVERNOR_EVENTS")]
        DdlResourceGovernorEvents = 10058,

        /// <summary>
        /// DDL_RESOURCE_POOL and DDL_WORKLOAD_GROUP lack the _EVENTS suffix that every other DDL_
        /// group token carries, and their member names drop Events to match. A check for that
        /// suffix would miss these two groups.
        /// </summary>
        [Sql("DDL_RESOURCE_POOL")]
        DdlResourcePool = 10059,

        [Sql("DDL_WORKLOAD_GROUP")]
        DdlWorkloadGroup = 10060,

        [Sql("DDL_CRYPTOGRAPHIC_PROVIDER_EVENTS")]
        DdlCryptographicProviderEvents = 10061,

        [Sql("DDL_DATABASE_ENCRYPTION_KEY_EVENTS")]
        DdlDatabaseEncryptionKeyEvents = 10062,

        [Sql("DDL_BROKER_PRIORITY_EVENTS")]
        DdlBrokerPriorityEvents = 10063,

        [Sql("DDL_SERVER_AUDIT_EVENTS")]
        DdlServerAuditEvents = 10064,

        [Sql("DDL_SERVER_AUDIT_SPECIFICATION_EVENTS")]
        DdlServerAuditSpecificationEvents = 10065,

        [Sql("DDL_DATABASE_AUDIT_SPECIFICATION_EVENTS")]
        DdlDatabaseAuditSpecificationEvents = 10066,

        [Sql("DDL_FULLTEXT_STOPLIST_EVENTS")]
        DdlFulltextStoplistEvents = 10067,

        /// <summary>
        /// 10068 has no member, so the search property list group at 10069 follows the full-text
        /// stoplist group at 10067 directly.
        /// </summary>
        [Sql("DDL_SEARCH_PROPERTY_LIST_EVENTS")]
        DdlSearchPropertyListEvents = 10069,

        [Sql("DDL_SEQUENCE_EVENTS")]
        DdlSequenceEvents = 10070,

        [Sql("DDL_AVAILABILITY_GROUP_EVENTS")]
        DdlAvailabilityGroupEvents = 10071,

        [Sql("DDL_DATABASE_AUDIT_EVENTS")]
        DdlDatabaseAuditEvents = 10072,

        [Sql("DDL_SECURITY_POLICY_EVENTS")]
        DdlSecurityPolicyEvents = 10073,

        [Sql("DDL_COLUMN_MASTER_KEY_EVENTS")]
        DdlColumnMasterKeyEvents = 10074,

        [Sql("DDL_COLUMN_ENCRYPTION_KEY_EVENTS")]
        DdlColumnEncryptionKeyEvents = 10075,

        [Sql("DDL_EXTERNAL_RESOURCE_POOL_EVENTS")]
        DdlExternalResourcePoolEvents = 10076,

        /// <summary>
        /// TRC_ groups occupy 11000 to 11021 with gaps at 11001, 11007, 11010, 11012, 11016 and
        /// 11019. As with the DDL_ groups, these numbers carry no link to the single events in the
        /// 1014 to 1235 band.
        /// </summary>
        [Sql("TRC_ALL_EVENTS")]
        TrcAllEvents = 11000,

        [Sql("TRC_DATABASE")]
        TrcDatabase = 11002,

        [Sql("TRC_ERRORS_AND_WARNINGS")]
        TrcErrorsAndWarnings = 11003,

        [Sql("TRC_LOCKS")]
        TrcLocks = 11004,

        [Sql("TRC_OBJECTS")]
        TrcObjects = 11005,

        [Sql("TRC_PERFORMANCE")]
        TrcPerformance = 11006,

        [Sql("TRC_SECURITY_AUDIT")]
        TrcSecurityAudit = 11008,

        [Sql("TRC_SERVER")]
        TrcServer = 11009,

        [Sql("TRC_STORED_PROCEDURES")]
        TrcStoredProcedures = 11011,

        [Sql("TRC_TSQL")]
        TrcTsql = 11013,

        [Sql("TRC_USER_CONFIGURABLE")]
        TrcUserConfigurable = 11014,

        [Sql("TRC_OLEDB")]
        TrcOledb = 11015,

        [Sql("TRC_FULL_TEXT")]
        TrcFullText = 11017,

        [Sql("TRC_DEPRECATION")]
        TrcDeprecation = 11018,

        [Sql("TRC_CLR")]
        TrcClr = 11020,

        /// <summary>
        /// TrcQueryNotifications holds the largest value, 11021, well within the default int
        /// underlying type. default(DdlTriggerEvent) is 0, which matches no member, so an unset
        /// field of this type reads as an undefined value instead of any real event.
        /// </summary>
        [Sql("TRC_QUERY_NOTIFICATIONS")]
        TrcQueryNotifications = 11021,
    }
}
