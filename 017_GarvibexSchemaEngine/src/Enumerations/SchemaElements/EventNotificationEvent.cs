/*
 * Names a fixed set of event kinds and gives each member an explicit int value plus a SqlAttribute
 * string that spells it in upper case with underscores. The members fall into four numeric bands:
 * single operations from 21 to 323, further single events from 1014 to 1235, DDL_ group names from
 * 10001 to 10076, and TRC_ group names from 11000 to 11021. No code runs here. A cast yields the
 * number, and the upper-case text can only be reached by reading the attribute. Changing either
 * one changes what code relying on it receives. The enum is not marked [Flags], so group members
 * are plain values and not unions of bits.
 */
#region Using...

using System;
using GarbeNix.Common.Sql;
using GarbeNix.Common.Sql.Attributes;

#endregion
namespace Garvibex.SchemaEngine.Enumerations.SchemaElements
{
   /// <summary>
   /// Serializers that write an enum's underlying value tie stored data to these numbers, and
   /// name-based serializers tie it to the member names. Renumbering or renaming a member can
   /// therefore stop earlier serialized data from reading back as the same event. The default
   /// value, 0, has no member here, so an unset field holds a value that Enum.IsDefined rejects and
   /// ToString prints as "0".
   /// </summary>
   [Serializable()]
   public enum EventNotificationEvent
   {
      #region Misc Events {...}

      /// <summary>
      /// Every member sets its value explicitly, so reordering or inserting members never shifts
      /// existing numbers. Within this first band, one object kind usually shares a tens block and
      /// its create, alter and drop take the next three numbers. For example, table uses 21, 22 and
      /// 23, view 41 to 43, and procedure 51 to 53. Not every block follows that pattern.
      /// </summary>
      [SqlAttribute("CREATE_TABLE")]
      CreateTable = 21,

      [SqlAttribute("ALTER_TABLE")]
      AlterTable = 22,

      [SqlAttribute("DROP_TABLE")]
      DropTable = 23,

      [SqlAttribute("CREATE_INDEX")]
      CreateIndex = 24,

      [SqlAttribute("ALTER_INDEX")]
      AlterIndex = 25,

      [SqlAttribute("DROP_INDEX")]
      DropIndex = 26,

      [SqlAttribute("CREATE_STATISTICS")]
      CreateStatistics = 27,

      [SqlAttribute("UPDATE_STATISTICS")]
      UpdateStatistics = 28,

      [SqlAttribute("DROP_STATISTICS")]
      DropStatistics = 29,

      /// <summary>
      /// Synonym has create at 34 and drop at 36, with no member at 35. Casting 35 to this type is
      /// still legal, but the result has no name and Enum.IsDefined returns false for it.
      /// </summary>
      [SqlAttribute("CREATE_SYNONYM")]
      CreateSynonym = 34,

      [SqlAttribute("DROP_SYNONYM")]
      DropSynonym =36,

      [SqlAttribute("CREATE_VIEW")]
      CreateView = 41,

      [SqlAttribute("ALTER_VIEW")]
      AlterView = 42,

      [SqlAttribute("DROP_VIEW")]
      DropView = 43,

      /// <summary>
      /// Procedure, function and trigger each fill a complete create/alter/drop triple at 51–53,
      /// 61–63 and 71–73. The event-notification pair that follows reuses the 70s block instead of
      /// starting a new tens block.
      /// </summary>
      [SqlAttribute("CREATE_PROCEDURE")]
      CreateProcedure = 51,

      [SqlAttribute("ALTER_PROCEDURE")]
      AlterProcedure = 52,

      [SqlAttribute("DROP_PROCEDURE")]
      DropProcedure = 53,

      [SqlAttribute("CREATE_FUNCTION")]
      CreateFunction = 61,

      [SqlAttribute("ALTER_FUNCTION")]
      AlterFunction = 62,

      [SqlAttribute("DROP_FUNCTION")]
      DropFunction = 63,

      [SqlAttribute("CREATE_TRIGGER")]
      CreateTrigger = 71,

      [SqlAttribute("ALTER_TRIGGER")]
      AlterTrigger = 72,

      [SqlAttribute("DROP_TRIGGER")]
      DropTrigger = 73,

      /// <summary>
      /// Event notification takes 74 and 76 with nothing at 75, so it continues straight on from
      /// the trigger triple at 71–73.
      /// </summary>
      [SqlAttribute("CREATE_EVENT_NOTIFICATION")]
      CreateEventNotification = 74,

      [SqlAttribute("DROP_EVENT_NOTIFICATION")]
      DropEventNotification = 76,

      /// <summary>
      /// Type has create at 91 and drop at 93, and no member holds 92.
      /// </summary>
      [SqlAttribute("CREATE_TYPE")]
      CreateType = 91,

      [SqlAttribute("DROP_TYPE")]
      DropType = 93,

      [SqlAttribute("CREATE_ASSEMBLY")]
      CreateAssembly = 101,

      [SqlAttribute("ALTER_ASSEMBLY")]
      AlterAssembly = 102,

      [SqlAttribute("DROP_ASSEMBLY")]
      DropAssembly = 103,

      /// <summary>
      /// Users, roles and application roles run as three back-to-back triples from 131 to 139 in
      /// the order create, alter, drop. Schema then restarts at 141.
      /// </summary>
      [SqlAttribute("CREATE_USER")]
      CreateUser = 131,

      [SqlAttribute("ALTER_USER")]
      AlterUser = 132,

      [SqlAttribute("DROP_USER")]
      DropUser = 133,

      [SqlAttribute("CREATE_ROLE")]
      CreateRole = 134,

      [SqlAttribute("ALTER_ROLE")]
      AlterRole = 135,

      [SqlAttribute("DROP_ROLE")]
      DropRole = 136,

      [SqlAttribute("CREATE_APPLICATION_ROLE")]
      CreateApplicationRole = 137,

      [SqlAttribute("ALTER_APPLICATION_ROLE")]
      AlterApplicationRole = 138,

      [SqlAttribute("DROP_APPLICATION_ROLE")]
      DropApplicationRole = 139,

      [SqlAttribute("CREATE_SCHEMA")]
      CreateSchema = 141,

      [SqlAttribute("ALTER_SCHEMA")]
      AlterSchema = 142,

      [SqlAttribute("DROP_SCHEMA")]
      DropSchema = 143,

      /// <summary>
      /// Login continues the 140s block at 144–146, directly after the schema triple at 141–143,
      /// instead of opening a block of its own.
      /// </summary>
      [SqlAttribute("CREATE_LOGIN")]
      CreateLogin = 144,

      [SqlAttribute("ALTER_LOGIN")]
      AlterLogin = 145,

      [SqlAttribute("DROP_LOGIN")]
      DropLogin = 146,

      [SqlAttribute("CREATE_MESSAGE_TYPE")]
      CreateMessageType = 151,

      [SqlAttribute("ALTER_MESSAGE_TYPE")]
      AlterMessageType = 152,

      [SqlAttribute("DROP_MESSAGE_TYPE")]
      DropMessageType = 153,

      /// <summary>
      /// Contract has create at 154 and drop at 156, with no member at 155. The queue triple starts
      /// right after it at 157.
      /// </summary>
      [SqlAttribute("CREATE_CONTRACT")]
      CreateContract = 154,

      [SqlAttribute("DROP_CONTRACT")]
      DropContract = 156,

      [SqlAttribute("CREATE_QUEUE")]
      CreateQueue = 157,

      [SqlAttribute("ALTER_QUEUE")]
      AlterQueue = 158,

      [SqlAttribute("DROP_QUEUE")]
      DropQueue = 159,

      /// <summary>
      /// 160 belongs to a single event that is neither create, alter nor drop. It sits between the
      /// queue triple (157–159) and the service triple (161–163), so a run of nearby numbers is not
      /// always one object kind.
      /// </summary>
      [SqlAttribute("BROKER_QUEUE_DISABLED")]
      BrokerQueueDisabled = 160,

      [SqlAttribute("CREATE_SERVICE")]
      CreateService = 161,

      [SqlAttribute("ALTER_SERVICE")]
      AlterService = 162,

      [SqlAttribute("DROP_SERVICE")]
      DropService = 163,

      [SqlAttribute("CREATE_ROUTE")]
      CreateRoute = 164,

      [SqlAttribute("ALTER_ROUTE")]
      AlterRoute = 165,

      [SqlAttribute("DROP_ROUTE")]
      DropRoute = 166,

      /// <summary>
      /// The grant, deny and revoke members use 167–172 as two triples, one for the server scope
      /// and one for the database scope. They are not create/alter/drop verbs.
      /// </summary>
      [SqlAttribute("GRANT_SERVER")]
      GrantServer = 167,

      [SqlAttribute("DENY_SERVER")]
      DenyServer = 168,

      [SqlAttribute("REVOKE_SERVER")]
      RevokeServer = 169,

      [SqlAttribute("GRANT_DATABASE")]
      GrantDatabase = 170,

      [SqlAttribute("DENY_DATABASE")]
      DenyDatabase = 171,

      [SqlAttribute("REVOKE_DATABASE")]
      RevokeDatabase = 172,

      /// <summary>
      /// 173 is another single event placed inside the 170s block, between the database permission
      /// triple and the remote service binding triple at 174–176.
      /// </summary>
      [SqlAttribute("QUEUE_ACTIVATION")]
      QueueActivation = 173,

      [SqlAttribute("CREATE_REMOTE_SERVICE_BINDING")]
      CreateRemoteServiceBinding = 174,

      [SqlAttribute("ALTER_REMOTE_SERVICE_BINDING")]
      AlterRemoteServiceBinding = 175,

      [SqlAttribute("DROP_REMOTE_SERVICE_BINDING")]
      DropRemoteServiceBinding = 176,

      [SqlAttribute("CREATE_XML_SCHEMA_COLLECTION")]
      CreateXmlSchemaCollection = 177,

      [SqlAttribute("ALTER_XML_SCHEMA_COLLECTION")]
      AlterXmlSchemaCollection = 178,

      [SqlAttribute("DROP_XML_SCHEMA_COLLECTION")]
      DropXmlSchemaCollection = 179,

      /// <summary>
      /// Endpoint takes 181–183, and the next member jumps to 191. No member holds 180 or 184 to
      /// 190.
      /// </summary>
      [SqlAttribute("CREATE_ENDPOINT")]
      CreateEndpoint = 181,

      [SqlAttribute("ALTER_ENDPOINT")]
      AlterEndpoint = 182,

      [SqlAttribute("DROP_ENDPOINT")]
      DropEndpoint = 183,

      [SqlAttribute("CREATE_PARTITION_FUNCTION")]
      CreatePartitionFunction = 191,

      [SqlAttribute("ALTER_PARTITION_FUNCTION")]
      AlterPartitionFunction = 192,

      [SqlAttribute("DROP_PARTITION_FUNCTION")]
      DropPartitionFunction = 193,

      [SqlAttribute("CREATE_PARTITION_SCHEME")]
      CreatePartitionScheme = 194,

      [SqlAttribute("ALTER_PARTITION_SCHEME")]
      AlterPartitionScheme = 195,

      [SqlAttribute("DROP_PARTITION_SCHEME")]
      DropPartitionScheme = 196,

      /// <summary>
      /// Certificate ends at 199, and database starts at 201. No member holds 200.
      /// </summary>
      [SqlAttribute("CREATE_CERTIFICATE")]
      CreateCertificate = 197,

      [SqlAttribute("ALTER_CERTIFICATE")]
      AlterCertificate = 198,

      [SqlAttribute("DROP_CERTIFICATE")]
      DropCertificate = 199,

      [SqlAttribute("CREATE_DATABASE")]
      CreateDatabase = 201,

      [SqlAttribute("ALTER_DATABASE")]
      AlterDatabase = 202,

      [SqlAttribute("DROP_DATABASE")]
      DropDatabase = 203,

      /// <summary>
      /// The two authorization members at 204 and 205 differ only by scope suffix. From 204 onward,
      /// values run almost one per member with no tens-block grouping, so the next free number is
      /// found by scanning, not by pattern.
      /// </summary>
      [SqlAttribute("ALTER_AUTHORIZATION_SERVER")]
      AlterAuthorizationServer = 204,

      [SqlAttribute("ALTER_AUTHORIZATION_DATABASE")]
      AlterAuthorizationDatabase = 205,

      [SqlAttribute("CREATE_XML_INDEX")]
      CreateXmlIndex = 206,

      [SqlAttribute("ADD_ROLE_MEMBER")]
      AddRoleMember = 207,

      [SqlAttribute("DROP_ROLE_MEMBER")]
      DropRoleMember = 208,

      [SqlAttribute("ADD_SERVER_ROLE_MEMBER")]
      AddServerRoleMember = 209,

      [SqlAttribute("DROP_SERVER_ROLE_MEMBER")]
      DropServerRoleMember = 210,

      [SqlAttribute("ALTER_EXTENDED_PROPERTY")]
      AlterExtendedProperty = 211,

      [SqlAttribute("ALTER_FULLTEXT_CATALOG")]
      AlterFulltextCatalog = 212,

      [SqlAttribute("ALTER_FULLTEXT_INDEX")]
      AlterFulltextIndex = 213,

      [SqlAttribute("ALTER_INSTANCE")]
      AlterInstance = 214,

      [SqlAttribute("ALTER_MESSAGE")]
      AlterMessage = 215,

      [SqlAttribute("ALTER_PLAN_GUIDE")]
      AlterPlanGuide = 216,

      [SqlAttribute("ALTER_REMOTE_SERVER")]
      AlterRemoteServer = 217,

      [SqlAttribute("BIND_DEFAULT")]
      BindDefault = 218,

      [SqlAttribute("BIND_RULE")]
      BindRule = 219,

      [SqlAttribute("CREATE_DEFAULT")]
      CreateDefault = 220,

      [SqlAttribute("CREATE_EXTENDED_PROCEDURE")]
      CreateExtendedProcedure = 221,

      [SqlAttribute("CREATE_EXTENDED_PROPERTY")]
      CreateExtendedProperty = 222,

      [SqlAttribute("CREATE_FULLTEXT_CATALOG")]
      CreateFulltextCatalog = 223,

      [SqlAttribute("CREATE_FULLTEXT_INDEX")]
      CreateFulltextIndex = 224,

      [SqlAttribute("CREATE_LINKED_SERVER")]
      CreateLinkedServer = 225,

      [SqlAttribute("CREATE_LINKED_SERVER_LOGIN")]
      CreateLinkedServerLogin = 226,

      [SqlAttribute("CREATE_MESSAGE")]
      CreateMessage = 227,

      [SqlAttribute("CREATE_PLAN_GUIDE")]
      CreatePlanGuide = 228,

      [SqlAttribute("CREATE_RULE")]
      CreateRule = 229,

      [SqlAttribute("CREATE_REMOTE_SERVER")]
      CreateRemoteServer = 230,

      [SqlAttribute("DROP_DEFAULT")]
      DropDefault = 231,

      [SqlAttribute("DROP_EXTENDED_PROCEDURE")]
      DropExtendedProcedure = 232,

      [SqlAttribute("DROP_EXTENDED_PROPERTY")]
      DropExtendedProperty = 233,

      [SqlAttribute("DROP_FULLTEXT_CATALOG")]
      DropFulltextCatalog = 234,

      [SqlAttribute("DROP_FULLTEXT_INDEX")]
      DropFulltextIndex = 235,

      [SqlAttribute("DROP_LINKED_SERVER_LOGIN")]
      DropLinkedServerLogin = 236,

      [SqlAttribute("DROP_MESSAGE")]
      DropMessage = 237,

      [SqlAttribute("DROP_PLAN_GUIDE")]
      DropPlanGuide = 238,

      [SqlAttribute("DROP_RULE")]
      DropRule = 239,

      [SqlAttribute("DROP_REMOTE_SERVER")]
      DropRemoteServer = 240,

      /// <summary>
      /// 241 carries a verb alone with no object kind, unlike the create/alter/drop members around
      /// it.
      /// </summary>
      [SqlAttribute("RENAME")]
      Rename = 241,

      [SqlAttribute("UNBIND_DEFAULT")]
      UnbindDefault = 242,

      [SqlAttribute("UNBIND_RULE")]
      UnbindRule = 243,

      [SqlAttribute("CREATE_SYMMETRIC_KEY")]
      CreateSymmetricKey = 244,

      [SqlAttribute("ALTER_SYMMETRIC_KEY")]
      AlterSymmetricKey = 245,

      [SqlAttribute("DROP_SYMMETRIC_KEY")]
      DropSymmetricKey = 246,

      [SqlAttribute("CREATE_ASYMMETRIC_KEY")]
      CreateAsymmetricKey = 247,

      [SqlAttribute("ALTER_ASYMMETRIC_KEY")]
      AlterAsymmetricKey = 248,

      [SqlAttribute("DROP_ASYMMETRIC_KEY")]
      DropAsymmetricKey = 249,

      /// <summary>
      /// No member holds 250. The asymmetric key triple ends at 249, and this member starts at 251.
      /// </summary>
      [SqlAttribute("ALTER_SERVICE_MASTER_KEY")]
      AlterServiceMasterKey = 251,

      [SqlAttribute("CREATE_MASTER_KEY")]
      CreateMasterKey = 252,

      [SqlAttribute("ALTER_MASTER_KEY")]
      AlterMasterKey = 253,

      [SqlAttribute("DROP_MASTER_KEY")]
      DropMasterKey = 254,

      [SqlAttribute("ADD_SIGNATURE_SCHEMA_OBJECT")]
      AddSignatureSchemaObject = 255,

      [SqlAttribute("DROP_SIGNATURE_SCHEMA_OBJECT")]
      DropSignatureSchemaObject = 256,

      [SqlAttribute("ADD_SIGNATURE")]
      AddSignature = 257,

      [SqlAttribute("DROP_SIGNATURE")]
      DropSignature = 258,

      [SqlAttribute("CREATE_CREDENTIAL")]
      CreateCredential = 259,

      [SqlAttribute("ALTER_CREDENTIAL")]
      AlterCredential = 260,

      [SqlAttribute("DROP_CREDENTIAL")]
      DropCredential = 261,

      /// <summary>
      /// Linked server drop takes 262 and alter takes 263. This is the reverse of the
      /// create-before-alter-before-drop order seen in most blocks, and the create for linked
      /// servers is at 225, far from both.
      /// </summary>
      [SqlAttribute("DROP_LINKED_SERVER")]
      DropLinkedServer = 262,

      [SqlAttribute("ALTER_LINKED_SERVER")]
      AlterLinkedServer = 263,

      [SqlAttribute("CREATE_EVENT_SESSION")]
      CreateEventSession = 264,

      [SqlAttribute("ALTER_EVENT_SESSION")]
      AlterEventSession = 265,

      [SqlAttribute("DROP_EVENT_SESSION")]
      DropEventSession = 266,

      [SqlAttribute("CREATE_RESOURCE_POOL")]
      CreateResourcePool = 267,

      [SqlAttribute("ALTER_RESOURCE_POOL")]
      AlterResourcePool = 268,

      [SqlAttribute("DROP_RESOURCE_POOL")]
      DropResourcePool = 269,

      [SqlAttribute("CREATE_WORKLOAD_GROUP")]
      CreateWorkloadGroup = 270,

      [SqlAttribute("ALTER_WORKLOAD_GROUP")]
      AlterWorkloadGroup = 271,

      [SqlAttribute("DROP_WORKLOAD_GROUP")]
      DropWorkloadGroup = 272,

      [SqlAttribute("ALTER_RESOURCE_GOVERNOR_CONFIG")]
      AlterResourceGovernorConfig = 273,

      [SqlAttribute("CREATE_SPATIAL_INDEX")]
      CreateSpatialIndex = 274,

      [SqlAttribute("CREATE_CRYPTOGRAPHIC_PROVIDER")]
      CreateCryptographicProvider = 275,

      [SqlAttribute("ALTER_CRYPTOGRAPHIC_PROVIDER")]
      AlterCryptographicProvider = 276,

      [SqlAttribute("DROP_CRYPTOGRAPHIC_PROVIDER")]
      DropCryptographicProvider = 277,

      [SqlAttribute("CREATE_DATABASE_ENCRYPTION_KEY")]
      CreateDatabaseEncryptionKey = 278,

      [SqlAttribute("ALTER_DATABASE_ENCRYPTION_KEY")]
      AlterDatabaseEncryptionKey = 279,

      [SqlAttribute("DROP_DATABASE_ENCRYPTION_KEY")]
      DropDatabaseEncryptionKey = 280,

      [SqlAttribute("CREATE_BROKER_PRIORITY")]
      CreateBrokerPriority = 281,

      [SqlAttribute("ALTER_BROKER_PRIORITY")]
      AlterBrokerPriority = 282,

      [SqlAttribute("DROP_BROKER_PRIORITY")]
      DropBrokerPriority = 283,

      [SqlAttribute("CREATE_SERVER_AUDIT")]
      CreateServerAudit = 284,

      [SqlAttribute("ALTER_SERVER_AUDIT")]
      AlterServerAudit = 285,

      [SqlAttribute("DROP_SERVER_AUDIT")]
      DropServerAudit = 286,

      [SqlAttribute("CREATE_SERVER_AUDIT_SPECIFICATION")]
      CreateServerAuditSpecification = 287,

      [SqlAttribute("ALTER_SERVER_AUDIT_SPECIFICATION")]
      AlterServerAuditSpecification = 288,

      [SqlAttribute("DROP_SERVER_AUDIT_SPECIFICATION")]
      DropServerAuditSpecification = 289,

      [SqlAttribute("CREATE_DATABASE_AUDIT_SPECIFICATION")]
      CreateDatabaseAuditSpecification = 290,

      [SqlAttribute("ALTER_DATABASE_AUDIT_SPECIFICATION")]
      AlterDatabaseAuditSpecification = 291,

      [SqlAttribute("DROP_DATABASE_AUDIT_SPECIFICATION")]
      DropDatabaseAuditSpecification = 292,

      [SqlAttribute("CREATE_FULLTEXT_STOPLIST")]
      CreateFulltextStoplist = 293,

      [SqlAttribute("ALTER_FULLTEXT_STOPLIST")]
      AlterFulltextStoplist = 294,

      [SqlAttribute("DROP_FULLTEXT_STOPLIST")]
      DropFulltextStoplist = 295,

      [SqlAttribute("ALTER_SERVER_CONFIGURATION")]
      AlterServerConfiguration = 296,

      [SqlAttribute("CREATE_SEARCH_PROPERTY_LIST")]
      CreateSearchPropertyList = 297,

      [SqlAttribute("ALTER_SEARCH_PROPERTY_LIST")]
      AlterSearchPropertyList = 298,

      [SqlAttribute("DROP_SEARCH_PROPERTY_LIST")]
      DropSearchPropertyList = 299,

      [SqlAttribute("CREATE_SERVER_ROLE")]
      CreateServerRole = 300,

      [SqlAttribute("ALTER_SERVER_ROLE")]
      AlterServerRole = 301,

      [SqlAttribute("DROP_SERVER_ROLE")]
      DropServerRole = 302,

      [SqlAttribute("CREATE_SEQUENCE")]
      CreateSequence = 303,

      [SqlAttribute("ALTER_SEQUENCE")]
      AlterSequence = 304,

      [SqlAttribute("DROP_SEQUENCE")]
      DropSequence = 305,

      [SqlAttribute("CREATE_AVAILABILITY_GROUP")]
      CreateAvailabilityGroup = 306,

      [SqlAttribute("ALTER_AVAILABILITY_GROUP")]
      AlterAvailabilityGroup = 307,

      [SqlAttribute("DROP_AVAILABILITY_GROUP")]
      DropAvailabilityGroup = 308,

      /// <summary>
      /// The audit members run create 309, drop 310, alter 311. Here alter is 311, not 310, so code
      /// that assumed a fixed offset from the create value would land on the wrong member.
      /// </summary>
      [SqlAttribute("CREATE_AUDIT")]
      CreateAudit = 309,

      [SqlAttribute("DROP_AUDIT")]
      DropAudit = 310,

      [SqlAttribute("ALTER_AUDIT")]
      AlterAudit = 311,

      [SqlAttribute("CREATE_SECURITY_POLICY")]
      CreateSecurityPolicy = 312,

      [SqlAttribute("ALTER_SECURITY_POLICY")]
      AlterSecurityPolicy = 313,

      [SqlAttribute("DROP_SECURITY_POLICY")]
      DropSecurityPolicy = 314,

      [SqlAttribute("CREATE_COLUMN_MASTER_KEY")]
      CreateColumnMasterKey = 315,

      [SqlAttribute("DROP_COLUMN_MASTER_KEY")]
      DropColumnMasterKey = 316,

      [SqlAttribute("CREATE_COLUMN_ENCRYPTION_KEY")]
      CreateColumnEncryptionKey = 317,

      [SqlAttribute("ALTER_COLUMN_ENCRYPTION_KEY")]
      AlterColumnEncryptionKey = 318,

      [SqlAttribute("DROP_COLUMN_ENCRYPTION_KEY")]
      DropColumnEncryptionKey = 319,

      [SqlAttribute("ALTER_DATABASE_SCOPED_CONFIGURATION")]
      AlterDatabaseScopedConfiguration = 320,

      [SqlAttribute("CREATE_EXTERNAL_RESOURCE_POOL")]
      CreateExternalResourcePool = 321,

      [SqlAttribute("ALTER_EXTERNAL_RESOURCE_POOL")]
      AlterExternalResourcePool = 322,

      /// <summary>
      /// 323 is the highest value in the first band. The next member jumps to 1014.
      /// </summary>
      [SqlAttribute("DROP_EXTERNAL_RESOURCE_POOL")]
      DropExternalResourcePool = 323,
      #endregion
      #region Trace Events {...}

      /// <summary>
      /// The second band starts at 1014 and has many gaps. For example, 1015 is followed by 1020
      /// and then 1021, so values here cannot be derived from position. The members are declared in
      /// ascending value order throughout the enum. Enum.GetValues sorts by value, so it returns
      /// them in the order written here.
      /// </summary>
      [SqlAttribute("AUDIT_LOGIN")]
      AuditLogin = 1014,

      [SqlAttribute("AUDIT_LOGOUT")]
      AuditLogout = 1015,

      [SqlAttribute("AUDIT_LOGIN_FAILED")]
      AuditLoginFailed = 1020,

      [SqlAttribute("EVENTLOG")]
      Eventlog = 1021,

      [SqlAttribute("ERRORLOG")]
      Errorlog = 1022,

      [SqlAttribute("LOCK_DEADLOCK")]
      LockDeadlock = 1025,

      /// <summary>
      /// This member is named Exception, so inside the enum body that simple name refers to the
      /// member, not to System.Exception. Code elsewhere reaches it as
      /// EventNotificationEvent.Exception, which does not collide with the System type.
      /// </summary>
      [SqlAttribute("EXCEPTION")]
      Exception = 1033,

      /// <summary>
      /// The attribute text cannot always be rebuilt from the member name by inserting underscores
      /// at capitals. Here "SP_CACHEMISS" belongs to SpCachemiss, and splitting the name would give
      /// "SP_CACHEMISS" only by chance. Other pairs differ outright.
      /// </summary>
      [SqlAttribute("SP_CACHEMISS")]
      SpCachemiss = 1034,

      [SqlAttribute("SP_CACHEINSERT")]
      SpCacheinsert = 1035,

      [SqlAttribute("SP_CACHEREMOVE")]
      SpCacheremove = 1036,

      [SqlAttribute("SP_RECOMPILE")]
      SpRecompile = 1037,

      /// <summary>
      /// Object created and deleted take 1046 and 1047. Object altered sits much later at 1164, so
      /// these three related events are not contiguous.
      /// </summary>
      [SqlAttribute("OBJECT_CREATED")]
      ObjectCreated = 1046,

      [SqlAttribute("OBJECT_DELETED")]
      ObjectDeleted = 1047,

      [SqlAttribute("HASH_WARNING")]
      HashWarning = 1055,

      [SqlAttribute("LOCK_DEADLOCK_CHAIN")]
      LockDeadlockChain = 1059,

      [SqlAttribute("LOCK_ESCALATION")]
      LockEscalation = 1060,

      [SqlAttribute("OLEDB_ERRORS")]
      OledbErrors = 1061,

      [SqlAttribute("EXECUTION_WARNINGS")]
      ExecutionWarnings = 1067,

      [SqlAttribute("SORT_WARNINGS")]
      SortWarnings = 1069,

      [SqlAttribute("MISSING_COLUMN_STATISTICS")]
      MissingColumnStatistics = 1079,

      [SqlAttribute("MISSING_JOIN_PREDICATE")]
      MissingJoinPredicate = 1080,

      [SqlAttribute("SERVER_MEMORY_CHANGE")]
      ServerMemoryChange = 1081,

      /// <summary>
      /// Ten members with trailing digits 0 to 9 take the consecutive values 1082 to 1091. The
      /// member's digit equals its value minus 1082. For example, Userconfigurable4 is 1086.
      /// </summary>
      [SqlAttribute("USERCONFIGURABLE_0")]
      Userconfigurable0 = 1082,

      [SqlAttribute("USERCONFIGURABLE_1")]
      Userconfigurable1 = 1083,

      [SqlAttribute("USERCONFIGURABLE_2")]
      Userconfigurable2 = 1084,

      [SqlAttribute("USERCONFIGURABLE_3")]
      Userconfigurable3 = 1085,

      [SqlAttribute("USERCONFIGURABLE_4")]
      Userconfigurable4 = 1086,

      [SqlAttribute("USERCONFIGURABLE_5")]
      Userconfigurable5 = 1087,

      [SqlAttribute("USERCONFIGURABLE_6")]
      Userconfigurable6 = 1088,

      [SqlAttribute("USERCONFIGURABLE_7")]
      Userconfigurable7 = 1089,

      [SqlAttribute("USERCONFIGURABLE_8")]
      Userconfigurable8 = 1090,

      [SqlAttribute("USERCONFIGURABLE_9")]
      Userconfigurable9 = 1091,

      [SqlAttribute("DATA_FILE_AUTO_GROW")]
      DataFileAutoGrow = 1092,

      [SqlAttribute("LOG_FILE_AUTO_GROW")]
      LogFileAutoGrow = 1093,

      [SqlAttribute("DATA_FILE_AUTO_SHRINK")]
      DataFileAutoShrink = 1094,

      [SqlAttribute("LOG_FILE_AUTO_SHRINK")]
      LogFileAutoShrink = 1095,

      /// <summary>
      /// From 1102 to 1112 the values are consecutive. The band then skips 1113 and resumes at
      /// 1114, so an ascending scan meets a hole there.
      /// </summary>
      [SqlAttribute("AUDIT_DATABASE_SCOPE_GDR_EVENT")]
      AuditDatabaseScopeGdrEvent = 1102,

      [SqlAttribute("AUDIT_SCHEMA_OBJECT_GDR_EVENT")]
      AuditSchemaObjectGdrEvent = 1103,

      [SqlAttribute("AUDIT_ADDLOGIN_EVENT")]
      AuditAddloginEvent = 1104,

      [SqlAttribute("AUDIT_LOGIN_GDR_EVENT")]
      AuditLoginGdrEvent = 1105,

      [SqlAttribute("AUDIT_LOGIN_CHANGE_PROPERTY_EVENT")]
      AuditLoginChangePropertyEvent = 1106,

      [SqlAttribute("AUDIT_LOGIN_CHANGE_PASSWORD_EVENT")]
      AuditLoginChangePasswordEvent = 1107,

      [SqlAttribute("AUDIT_ADD_LOGIN_TO_SERVER_ROLE_EVENT")]
      AuditAddLoginToServerRoleEvent = 1108,

      [SqlAttribute("AUDIT_ADD_DB_USER_EVENT")]
      AuditAddDbUserEvent = 1109,

      [SqlAttribute("AUDIT_ADD_MEMBER_TO_DB_ROLE_EVENT")]
      AuditAddMemberToDbRoleEvent = 1110,

      [SqlAttribute("AUDIT_ADD_ROLE_EVENT")]
      AuditAddRoleEvent = 1111,

      [SqlAttribute("AUDIT_APP_ROLE_CHANGE_PASSWORD_EVENT")]
      AuditAppRoleChangePasswordEvent = 1112,

      [SqlAttribute("AUDIT_SCHEMA_OBJECT_ACCESS_EVENT")]
      AuditSchemaObjectAccessEvent = 1114,

      [SqlAttribute("AUDIT_BACKUP_RESTORE_EVENT")]
      AuditBackupRestoreEvent = 1115,

      [SqlAttribute("AUDIT_DBCC_EVENT")]
      AuditDbccEvent = 1116,

      [SqlAttribute("AUDIT_CHANGE_AUDIT_EVENT")]
      AuditChangeAuditEvent = 1117,

      [SqlAttribute("OLEDB_CALL_EVENT")]
      OledbCallEvent = 1119,

      [SqlAttribute("OLEDB_QUERYINTERFACE_EVENT")]
      OledbQueryinterfaceEvent = 1120,

      [SqlAttribute("OLEDB_DATAREAD_EVENT")]
      OledbDatareadEvent = 1121,

      /// <summary>
      /// 1122 is followed by 1125, and no member holds 1123 or 1124. The other showplan variants
      /// appear at 1146, 1168 and 1169.
      /// </summary>
      [SqlAttribute("SHOWPLAN_XML")]
      ShowplanXml = 1122,

      [SqlAttribute("DEPRECATION_ANNOUNCEMENT")]
      DeprecationAnnouncement = 1125,

      [SqlAttribute("DEPRECATION_FINAL_SUPPORT")]
      DeprecationFinalSupport = 1126,

      [SqlAttribute("EXCHANGE_SPILL_EVENT")]
      ExchangeSpillEvent = 1127,

      [SqlAttribute("AUDIT_DATABASE_MANAGEMENT_EVENT")]
      AuditDatabaseManagementEvent = 1128,

      [SqlAttribute("AUDIT_DATABASE_OBJECT_MANAGEMENT_EVENT")]
      AuditDatabaseObjectManagementEvent = 1129,

      [SqlAttribute("AUDIT_DATABASE_PRINCIPAL_MANAGEMENT_EVENT")]
      AuditDatabasePrincipalManagementEvent = 1130,

      [SqlAttribute("AUDIT_SCHEMA_OBJECT_MANAGEMENT_EVENT")]
      AuditSchemaObjectManagementEvent = 1131,

      [SqlAttribute("AUDIT_SERVER_PRINCIPAL_IMPERSONATION_EVENT")]
      AuditServerPrincipalImpersonationEvent = 1132,

      [SqlAttribute("AUDIT_DATABASE_PRINCIPAL_IMPERSONATION_EVENT")]
      AuditDatabasePrincipalImpersonationEvent = 1133,

      [SqlAttribute("AUDIT_SERVER_OBJECT_TAKE_OWNERSHIP_EVENT")]
      AuditServerObjectTakeOwnershipEvent = 1134,

      [SqlAttribute("AUDIT_DATABASE_OBJECT_TAKE_OWNERSHIP_EVENT")]
      AuditDatabaseObjectTakeOwnershipEvent = 1135,

      [SqlAttribute("BLOCKED_PROCESS_REPORT")]
      BlockedProcessReport = 1137,

      [SqlAttribute("SHOWPLAN_XML_STATISTICS_PROFILE")]
      ShowplanXmlStatisticsProfile = 1146,

      [SqlAttribute("DEADLOCK_GRAPH")]
      DeadlockGraph = 1148,

      [SqlAttribute("TRACE_FILE_CLOSE")]
      TraceFileClose = 1150,

      /// <summary>
      /// 1150, 1152 and 1153 leave 1151 unused. The take-ownership events are also split: server
      /// and database at 1134–1135, schema object here at 1153.
      /// </summary>
      [SqlAttribute("AUDIT_CHANGE_DATABASE_OWNER")]
      AuditChangeDatabaseOwner = 1152,

      [SqlAttribute("AUDIT_SCHEMA_OBJECT_TAKE_OWNERSHIP_EVENT")]
      AuditSchemaObjectTakeOwnershipEvent = 1153,

      [SqlAttribute("FT_CRAWL_STARTED")]
      FtCrawlStarted = 1155,

      [SqlAttribute("FT_CRAWL_STOPPED")]
      FtCrawlStopped = 1156,

      [SqlAttribute("FT_CRAWL_ABORTED")]
      FtCrawlAborted = 1157,

      [SqlAttribute("USER_ERROR_MESSAGE")]
      UserErrorMessage = 1162,

      [SqlAttribute("OBJECT_ALTERED")]
      ObjectAltered = 1164,

      [SqlAttribute("SQL_STMTRECOMPILE")]
      SqlStmtrecompile = 1166,

      [SqlAttribute("DATABASE_MIRRORING_STATE_CHANGE")]
      DatabaseMirroringStateChange = 1167,

      [SqlAttribute("SHOWPLAN_XML_FOR_QUERY_COMPILE")]
      ShowplanXmlForQueryCompile = 1168,

      [SqlAttribute("SHOWPLAN_ALL_FOR_QUERY_COMPILE")]
      ShowplanAllForQueryCompile = 1169,

      [SqlAttribute("AUDIT_SERVER_SCOPE_GDR_EVENT")]
      AuditServerScopeGdrEvent = 1170,

      [SqlAttribute("AUDIT_SERVER_OBJECT_GDR_EVENT")]
      AuditServerObjectGdrEvent = 1171,

      [SqlAttribute("AUDIT_DATABASE_OBJECT_GDR_EVENT")]
      AuditDatabaseObjectGdrEvent = 1172,

      [SqlAttribute("AUDIT_SERVER_OPERATION_EVENT")]
      AuditServerOperationEvent = 1173,

      [SqlAttribute("AUDIT_SERVER_ALTER_TRACE_EVENT")]
      AuditServerAlterTraceEvent = 1175,

      [SqlAttribute("AUDIT_SERVER_OBJECT_MANAGEMENT_EVENT")]
      AuditServerObjectManagementEvent = 1176,

      [SqlAttribute("AUDIT_SERVER_PRINCIPAL_MANAGEMENT_EVENT")]
      AuditServerPrincipalManagementEvent = 1177,

      [SqlAttribute("AUDIT_DATABASE_OPERATION_EVENT")]
      AuditDatabaseOperationEvent = 1178,

      [SqlAttribute("AUDIT_DATABASE_OBJECT_ACCESS_EVENT")]
      AuditDatabaseObjectAccessEvent = 1180,

      [SqlAttribute("OLEDB_PROVIDER_INFORMATION")]
      OledbProviderInformation = 1194,

      [SqlAttribute("MOUNT_TAPE")]
      MountTape = 1195,

      [SqlAttribute("ASSEMBLY_LOAD")]
      AssemblyLoad = 1196,

      [SqlAttribute("XQUERY_STATIC_TYPE")]
      XqueryStaticType = 1198,

      /// <summary>
      /// The attribute text for this member and the next three contains a double underscore after
      /// the first letters. The member name has none, so mapping text to member must match the
      /// attribute string exactly rather than normalising underscores.
      /// </summary>
      [SqlAttribute("QN__SUBSCRIPTION")]
      QnSubscription = 1199,

      [SqlAttribute("QN__PARAMETER_TABLE")]
      QnParameterTable = 1200,

      [SqlAttribute("QN__TEMPLATE")]
      QnTemplate = 1201,

      [SqlAttribute("QN__DYNAMICS")]
      QnDynamics = 1202,

      /// <summary>
      /// 1202 jumps to 1212, and 1212 to 1214 are consecutive.
      /// </summary>
      [SqlAttribute("BITMAP_WARNING")]
      BitmapWarning = 1212,

      [SqlAttribute("DATABASE_SUSPECT_DATA_PAGE")]
      DatabaseSuspectDataPage = 1213,

      [SqlAttribute("CPU_THRESHOLD_EXCEEDED")]
      CpuThresholdExceeded = 1214,

      /// <summary>
      /// 1235 is the last value in the second band. The next member jumps to 10001.
      /// </summary>
      [SqlAttribute("AUDIT_FULLTEXT")]
      AuditFulltext = 1235,
      #endregion
      #region Engine Trace Events {...}

      /// <summary>
      /// The third band starts at 10001 and holds group names, each beginning with DDL_. The
      /// group's value does not encode which first-band members belong to it.
      /// </summary>
      [SqlAttribute("DDL_EVENTS")]
      DdlEvents = 10001,

      [SqlAttribute("DDL_SERVER_LEVEL_EVENTS")]
      DdlServerLevelEvents = 10002,

      [SqlAttribute("DDL_ENDPOINT_EVENTS")]
      DdlEndpointEvents = 10003,

      [SqlAttribute("DDL_DATABASE_EVENTS")]
      DdlDatabaseEvents = 10004,

      [SqlAttribute("DDL_SERVER_SECURITY_EVENTS")]
      DdlServerSecurityEvents = 10005,

      [SqlAttribute("DDL_LOGIN_EVENTS")]
      DdlLoginEvents = 10006,

      [SqlAttribute("DDL_GDR_SERVER_EVENTS")]
      DdlGdrServerEvents = 10007,

      [SqlAttribute("DDL_AUTHORIZATION_SERVER_EVENTS")]
      DdlAuthorizationServerEvents = 10008,

      [SqlAttribute("DDL_CREDENTIAL_EVENTS")]
      DdlCredentialEvents = 10009,

      [SqlAttribute("DDL_SERVICE_MASTER_KEY_EVENTS")]
      DdlServiceMasterKeyEvents = 10010,

      [SqlAttribute("DDL_EXTENDED_PROCEDURE_EVENTS")]
      DdlExtendedProcedureEvents = 10011,

      [SqlAttribute("DDL_LINKED_SERVER_EVENTS")]
      DdlLinkedServerEvents = 10012,

      [SqlAttribute("DDL_LINKED_SERVER_LOGIN_EVENTS")]
      DdlLinkedServerLoginEvents = 10013,

      [SqlAttribute("DDL_MESSAGE_EVENTS")]
      DdlMessageEvents = 10014,

      [SqlAttribute("DDL_REMOTE_SERVER_EVENTS")]
      DdlRemoteServerEvents = 10015,

      [SqlAttribute("DDL_DATABASE_LEVEL_EVENTS")]
      DdlDatabaseLevelEvents = 10016,

      [SqlAttribute("DDL_TABLE_VIEW_EVENTS")]
      DdlTableViewEvents = 10017,

      /// <summary>
      /// 10018 is an ordinary value and not a combination of the table members 21, 22 and 23.
      /// Because the type is not [Flags], a bitwise test such as (value &amp; DdlTableEvents) tells
      /// nothing about membership.
      /// </summary>
      [SqlAttribute("DDL_TABLE_EVENTS")]
      DdlTableEvents = 10018,

      [SqlAttribute("DDL_VIEW_EVENTS")]
      DdlViewEvents = 10019,

      [SqlAttribute("DDL_INDEX_EVENTS")]
      DdlIndexEvents = 10020,

      [SqlAttribute("DDL_STATISTICS_EVENTS")]
      DdlStatisticsEvents = 10021,

      [SqlAttribute("DDL_SYNONYM_EVENTS")]
      DdlSynonymEvents = 10022,

      [SqlAttribute("DDL_FUNCTION_EVENTS")]
      DdlFunctionEvents = 10023,

      [SqlAttribute("DDL_PROCEDURE_EVENTS")]
      DdlProcedureEvents = 10024,

      [SqlAttribute("DDL_TRIGGER_EVENTS")]
      DdlTriggerEvents = 10025,

      [SqlAttribute("DDL_EVENT_NOTIFICATION_EVENTS")]
      DdlEventNotificationEvents = 10026,

      [SqlAttribute("DDL_ASSEMBLY_EVENTS")]
      DdlAssemblyEvents = 10027,

      [SqlAttribute("DDL_TYPE_EVENTS")]
      DdlTypeEvents = 10028,

      [SqlAttribute("DDL_DATABASE_SECURITY_EVENTS")]
      DdlDatabaseSecurityEvents = 10029,

      [SqlAttribute("DDL_CERTIFICATE_EVENTS")]
      DdlCertificateEvents = 10030,

      [SqlAttribute("DDL_USER_EVENTS")]
      DdlUserEvents = 10031,

      [SqlAttribute("DDL_ROLE_EVENTS")]
      DdlRoleEvents = 10032,

      [SqlAttribute("DDL_APPLICATION_ROLE_EVENTS")]
      DdlApplicationRoleEvents = 10033,

      [SqlAttribute("DDL_SCHEMA_EVENTS")]
      DdlSchemaEvents = 10034,

      [SqlAttribute("DDL_GDR_DATABASE_EVENTS")]
      DdlGdrDatabaseEvents = 10035,

      [SqlAttribute("DDL_AUTHORIZATION_DATABASE_EVENTS")]
      DdlAuthorizationDatabaseEvents = 10036,

      [SqlAttribute("DDL_SYMMETRIC_KEY_EVENTS")]
      DdlSymmetricKeyEvents = 10037,

      [SqlAttribute("DDL_ASYMMETRIC_KEY_EVENTS")]
      DdlAsymmetricKeyEvents = 10038,

      [SqlAttribute("DDL_CRYPTO_SIGNATURE_EVENTS")]
      DdlCryptoSignatureEvents = 10039,

      [SqlAttribute("DDL_MASTER_KEY_EVENTS")]
      DdlMasterKeyEvents = 10040,

      /// <summary>
      /// The Service Broker group takes 10041, and its kinds follow at 10042 to 10047. As
      /// everywhere in this band, the nesting exists only in the names.
      /// </summary>
      [SqlAttribute("DDL_SSB_EVENTS")]
      DdlSsbEvents = 10041,

      [SqlAttribute("DDL_MESSAGE_TYPE_EVENTS")]
      DdlMessageTypeEvents = 10042,

      [SqlAttribute("DDL_CONTRACT_EVENTS")]
      DdlContractEvents = 10043,

      [SqlAttribute("DDL_QUEUE_EVENTS")]
      DdlQueueEvents = 10044,

      [SqlAttribute("DDL_SERVICE_EVENTS")]
      DdlServiceEvents = 10045,

      [SqlAttribute("DDL_ROUTE_EVENTS")]
      DdlRouteEvents = 10046,

      [SqlAttribute("DDL_REMOTE_SERVICE_BINDING_EVENTS")]
      DdlRemoteServiceBindingEvents = 10047,

      [SqlAttribute("DDL_XML_SCHEMA_COLLECTION_EVENTS")]
      DdlXmlSchemaCollectionEvents = 10048,

      [SqlAttribute("DDL_PARTITION_EVENTS")]
      DdlPartitionEvents = 10049,

      [SqlAttribute("DDL_PARTITION_FUNCTION_EVENTS")]
      DdlPartitionFunctionEvents = 10050,

      [SqlAttribute("DDL_PARTITION_SCHEME_EVENTS")]
      DdlPartitionSchemeEvents = 10051,

      [SqlAttribute("DDL_DEFAULT_EVENTS")]
      DdlDefaultEvents = 10052,

      [SqlAttribute("DDL_EXTENDED_PROPERTY_EVENTS")]
      DdlExtendedPropertyEvents = 10053,

      [SqlAttribute("DDL_FULLTEXT_CATALOG_EVENTS")]
      DdlFulltextCatalogEvents = 10054,

      [SqlAttribute("DDL_PLAN_GUIDE_EVENTS")]
      DdlPlanGuideEvents = 10055,

      [SqlAttribute("DDL_RULE_EVENTS")]
      DdlRuleEvents = 10056,

      [SqlAttribute("DDL_EVENT_SESSION_EVENTS")]
      DdlEventSessionEvents = 10057,

      [SqlAttribute("DDL_RESOURCE_GOVERNOR_EVENTS")]
      DdlResourceGovernorEvents = 10058,

      /// <summary>
      /// This attribute text and the next one have no _EVENTS suffix, unlike their neighbours. The
      /// exact text must be copied from the attribute, not built from a naming pattern.
      /// </summary>
      [SqlAttribute("DDL_RESOURCE_POOL")]
      DdlResourcePool = 10059,

      [SqlAttribute("DDL_WORKLOAD_GROUP")]
      DdlWorkloadGroup = 10060,

      [SqlAttribute("DDL_CRYPTOGRAPHIC_PROVIDER_EVENTS")]
      DdlCryptographicProviderEvents = 10061,

      [SqlAttribute("DDL_DATABASE_ENCRYPTION_KEY_EVENTS")]
      DdlDatabaseEncryptionKeyEvents = 10062,

      [SqlAttribute("DDL_BROKER_PRIORITY_EVENTS")]
      DdlBrokerPriorityEvents = 10063,

      [SqlAttribute("DDL_SERVER_AUDIT_EVENTS")]
      DdlServerAuditEvents = 10064,

      [SqlAttribute("DDL_SERVER_AUDIT_SPECIFICATION_EVENTS")]
      DdlServerAuditSpecificationEvents = 10065,

      [SqlAttribute("DDL_DATABASE_AUDIT_SPECIFICATION_EVENTS")]
      DdlDatabaseAuditSpecificationEvents = 10066,

      [SqlAttribute("DDL_FULLTEXT_STOPLIST_EVENTS")]
      DdlFulltextStoplistEvents = 10067,

      /// <summary>
      /// 10067 is followed by 10069. No member holds 10068, so the third band is not fully
      /// contiguous.
      /// </summary>
      [SqlAttribute("DDL_SEARCH_PROPERTY_LIST_EVENTS")]
      DdlSearchPropertyListEvents = 10069,

      [SqlAttribute("DDL_SEQUENCE_EVENTS")]
      DdlSequenceEvents = 10070,

      [SqlAttribute("DDL_AVAILABILITY_GROUP_EVENTS")]
      DdlAvailabilityGroupEvents = 10071,

      [SqlAttribute("DDL_DATABASE_AUDIT_EVENTS")]
      DdlDatabaseAuditEvents = 10072,

      [SqlAttribute("DDL_SECURITY_POLICY_EVENTS")]
      DdlSecurityPolicyEvents = 10073,

      [SqlAttribute("DDL_COLUMN_MASTER_KEY_EVENTS")]
      DdlColumnMasterKeyEvents = 10074,

      [SqlAttribute("DDL_COLUMN_ENCRYPTION_KEY_EVENTS")]
      DdlColumnEncryptionKeyEvents = 10075,

      /// <summary>
      /// 10076 is the last value in the third band. The fourth band starts at 11000.
      /// </summary>
      [SqlAttribute("DDL_EXTERNAL_RESOURCE_POOL_EVENTS")]
      DdlExternalResourcePoolEvents = 10076,
      #endregion
      #region Specialized trace events {...}

      /// <summary>
      /// The fourth band holds group names beginning with TRC_. It starts at 11000, and no member
      /// holds 11001, so the first two members are not adjacent.
      /// </summary>
      [SqlAttribute("TRC_ALL_EVENTS")]
      TrcAllEvents = 11000,

      [SqlAttribute("TRC_DATABASE")]
      TrcDatabase = 11002,

      [SqlAttribute("TRC_ERRORS_AND_WARNINGS")]
      TrcErrorsAndWarnings = 11003,

      [SqlAttribute("TRC_LOCKS")]
      TrcLocks = 11004,

      [SqlAttribute("TRC_OBJECTS")]
      TrcObjects = 11005,

      [SqlAttribute("TRC_PERFORMANCE")]
      TrcPerformance = 11006,

      /// <summary>
      /// 11006 jumps to 11008, and no member holds 11007. Later gaps also skip 11010, 11012, 11016
      /// and 11019.
      /// </summary>
      [SqlAttribute("TRC_SECURITY_AUDIT")]
      TrcSecurityAudit = 11008,

      [SqlAttribute("TRC_SERVER")]
      TrcServer = 11009,

      [SqlAttribute("TRC_STORED_PROCEDURES")]
      TrcStoredProcedures = 11011,

      [SqlAttribute("TRC_TSQL")]
      TrcTsql = 11013,

      [SqlAttribute("TRC_USER_CONFIGURABLE")]
      TrcUserConfigurable = 11014,

      [SqlAttribute("TRC_OLEDB")]
      TrcOledb = 11015,

      [SqlAttribute("TRC_FULL_TEXT")]
      TrcFullText = 11017,

      [SqlAttribute("TRC_DEPRECATION")]
      TrcDeprecation = 11018,

      [SqlAttribute("TRC_CLR")]
      TrcClr = 11020,

      /// <summary>
      /// 11021 is the highest value in the enum. All values are positive and fit easily in int, the
      /// default underlying type.
      /// </summary>
      [SqlAttribute("TRC_QUERY_NOTIFICATIONS")]
      TrcQueryNotifications = 11021,
      #endregion
   }
}
