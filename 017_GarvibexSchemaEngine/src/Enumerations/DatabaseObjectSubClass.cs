#region File Header

#region using Directives

using System;

using Garvibex.SchemaEngine.Attributes;

using GarbeNix.Common.Attributes;

#endregion

#endregion

namespace Garvibex.SchemaEngine.Enumerations {
	/// <summary>
	///     Sub-classifies a SQL Server entity whose type is determined by the <see cref="DatabaseObjectClass"/>.
	/// </summary>
	[Serializable]
	public enum DatabaseObjectSubClass {
		#region Public Members

		#region Unknown

		/// <summary>
		///     Unknown type.
		/// </summary>
		[Noun("Unknown"), Plural("Unknown"), OrderingKey(0),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		Unknown = 0,

		#endregion

		#region API-independent Types

		/// <summary>
		///     A database.
		/// </summary>
		[Noun("Database"), Plural("Databases"), OrderingKey(100),

		Level0Type("!EXTENDED"), Level1Type(""), Level2Type(""),

		LegacyLevel0Type("!EXTENDED"), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		Database = 1,

		/// <summary>
		///     A database property.
		/// </summary>
		[Noun("Database Property"), Plural("Database Properties"), OrderingKey(100),

		Level0Type("!EXTENDED"), Level1Type(""), Level2Type(""),

		LegacyLevel0Type("!EXTENDED"), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		DatabaseProperty = 2,

		#endregion

		#region Database Types

		/// <summary>
		///     A column master key.
		/// </summary>
		[Noun("Column Master Key"), Plural("Column Master Keys"), OrderingKey(200),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ColumnMasterKey = 3,

		/// <summary>
		///     A column encryption key.
		/// </summary>
		[Noun("Column Encryption Key"), Plural("Column Encryption Keys"), OrderingKey(230),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ColumnEncryptionKey = 4,

		/// <summary>
		///     An asymmetric key.
		/// </summary>
		[Noun("Asymmetric Key"), Plural("Asymmetric Keys"), OrderingKey(270),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		AsymmetricKey = 5,

		/// <summary>
		///     A certificate.
		/// </summary>
		[Noun("Certificate"), Plural("Certificates"), OrderingKey(300),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		Certificate = 6,

		/// <summary>
		///     A credential.
		/// </summary>
		[Selectable(false),

		Noun("Credential"), Plural("Credentials"), OrderingKey(400),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		Credential = 7,

		/// <summary>
		///     A symmetric key.
		/// </summary>
		[Noun("Symmetric Key"), Plural("Symmetric Keys"), OrderingKey(500),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		SymmetricKey = 8,

		/// <summary>
		///     A database user.
		/// </summary>
		[Noun("Database User"), Plural("Database Users"), OrderingKey(600),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		DatabaseUser = 9,

		/// <summary>
		///     A database role.
		/// </summary>
		[Noun("Database Role"), Plural("Database Roles"), OrderingKey(625),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		DatabaseRole = 10,

		/// <summary>
		///     An application role.
		/// </summary>
		[Noun("Application Role"), Plural("Application Roles"), OrderingKey(650),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ApplicationRole = 11,

		/// <summary>
		///     A database role membership.
		/// </summary>
		[Noun("Role Member"), Plural("Role Members"), OrderingKey(700),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		RoleMember = 12,

		#endregion

		#region Schema Types

		/// <summary>
		///     A schema.
		/// </summary>
		[Noun("Schema"), Plural("Schemas"), OrderingKey(800),

		Level0Type("SCHEMA"), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		Schema = 13,

		/// <summary>
		///     A file group.
		/// </summary>
		[Noun("File Group"), Plural("File Groups"), OrderingKey(900),

		Level0Type("FILEGROUP"), Level1Type(""), Level2Type(""),

		LegacyLevel0Type("FILEGROUP"), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		FileGroup = 14,

		/// <summary>
		///     A partition function.
		/// </summary>
		[Noun("Partition Function"), Plural("Partition Functions"), OrderingKey(1000),

		Level0Type("PARTITION FUNCTION"), Level1Type(""),

		Level2Type(""), LegacyLevel0Type(""),

		LegacyLevel1Type(""), LegacyLevel2Type("")]

		PartitionFunction = 15,

		/// <summary>
		///     A partition scheme.
		/// </summary>
		[Noun("Partition Scheme"), Plural("Partition Schemes"), OrderingKey(1100),

		Level0Type("PARTITION SCHEME"), Level1Type(""),

		Level2Type(""), LegacyLevel0Type(""),

		LegacyLevel1Type(""), LegacyLevel2Type("")]

		PartitionScheme = 16,

		/// <summary>
		/// An external data source.
		/// </summary>
		[Noun("External Data Source"), Plural("External Data Sources"), OrderingKey(1150),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ExternalDataSource = 17,

		/// <summary>
		///     An external file format.
		/// </summary>
		[Noun("External File Format"), Plural("External File Formats"), OrderingKey(1150),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ExternalFileFormat = 18,

		/// <summary>
		///     A standalone bindable default.
		/// </summary>
		[Noun("Standalone Default"), Plural("Standalone Defaults"), OrderingKey(1200),

		Level0Type("SCHEMA"), Level1Type("DEFAULT"),

		Level2Type(""), LegacyLevel0Type("USER"),

		LegacyLevel1Type("DEFAULT"), LegacyLevel2Type("")]

		Default = 19,

		/// <summary>
		///     A standalone bindable rule.
		/// </summary>
		[Noun("Standalone Rule"), Plural("Standalone Rules"), OrderingKey(1200),

		Level0Type("SCHEMA"), Level1Type("RULE"),

		Level2Type(""), LegacyLevel0Type("USER"),

		LegacyLevel1Type("RULE"), LegacyLevel2Type("")]

		Rule = 20,

		/// <summary>
		///     A remote database.
		/// </summary>
		[Noun("Remote Database"), Plural("Remote Databases"), OrderingKey(1250),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		RemoteDatabase = 21,

		/// <summary>
		///     An XML schema collection.
		/// </summary>
		[Noun("XML Schema Collection"), Plural("XML Schema Collections"), OrderingKey(1300),

		Level0Type("SCHEMA"), Level1Type("XML SCHEMA COLLECTION"),

		Level2Type(""), LegacyLevel0Type(""),

		LegacyLevel1Type(""), LegacyLevel2Type("")]

		XmlSchemaCollection = 22,

		/// <summary>
		///     An assembly.
		/// </summary>
		[Noun("Assembly"), Plural("Assemblies"), OrderingKey(1400),

		Level0Type("ASSEMBLY"), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		Assembly = 23,

		/// <summary>
		///     An assembly file.
		/// </summary>
		[Noun("Assembly File"), Plural("Assembly Files"), OrderingKey(1450),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		AssemblyFile = 24,

		/// <summary>
		///     A SQL-bound T-SQL user-defined type.
		/// </summary>
		[Noun("User Defined Type"), Plural("User Defined Types"), OrderingKey(1500),

		Level0Type("SCHEMA"), Level1Type("!EXTENDED"),

		Level2Type(""), LegacyLevel0Type("TYPE"),

		LegacyLevel1Type(""), LegacyLevel2Type("")]

		Type = 25,

		/// <summary>
		///     An CLR-bound user-defined type.
		/// </summary>
		[Noun("Assembly User Defined Type"), Plural("Assembly User Defined Types"), OrderingKey(1500),

		Level0Type("SCHEMA"), Level1Type("TYPE"),

		Level2Type(""), LegacyLevel0Type(""),

		LegacyLevel1Type(""), LegacyLevel2Type("")]

		AssemblyType = 26,

		/// <summary>
		///     A bindable default for a user-defined type.
		/// </summary>
		[Noun("User Defined Type Default Binding"), Plural("User Defined Type Default Bindings"),

		OrderingKey(1600),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		TypeDefaultBinding = 27,

		/// <summary>
		///     A bindable rule for a user-defined type.
		/// </summary>
		[Noun("User Defined Type Rule Binding"), Plural("User Defined Type Rule Bindings"),

		OrderingKey(1600),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		TypeRuleBinding = 28,

		/// <summary>
		///     A sequence.
		/// </summary>
		[Noun("Sequence"), Plural("Sequences"), OrderingKey(1650),

		Level0Type("SCHEMA"), Level1Type("SEQUENCE"),

		Level2Type(""), LegacyLevel0Type(""),

		LegacyLevel1Type(""), LegacyLevel2Type("")]

		Sequence = 29,

		/// <summary>
		///     A schema-scoped table.
		/// </summary>
		[Noun("Table"), Plural("Tables"), OrderingKey(1700),

		Level0Type("SCHEMA"), Level1Type("TABLE"),

		Level2Type(""), LegacyLevel0Type("USER"),

		LegacyLevel1Type("TABLE"), LegacyLevel2Type("")]

		Table = 30,

		/// <summary>
		///     A schema-scoped column.
		/// </summary>
		[Noun("Column"), Plural("Columns"), OrderingKey(1800),

		Level0Type("SCHEMA"), Level1Type("!EXTENDED"),

		Level2Type("COLUMN"), LegacyLevel0Type("USER"),

		LegacyLevel1Type("!EXTENDED"), LegacyLevel2Type("COLUMN")]

		Column = 31,

		/// <summary>
		/// An external table.
		/// </summary>
		[Noun("External Table"), Plural("External Tables"), OrderingKey(1800),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ExternalTable = 32,

		/// <summary>
		///     A binding between a column and a standalone default.
		/// </summary>
		[Noun("Column Default Binding"), Plural("Column Default Bindings"), OrderingKey(1900),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ColumnDefaultBinding = 33,

		/// <summary>
		///     A binding between a column and a standalone rule.
		/// </summary>
		[Noun("Column Rule Binding"), Plural("Column Rule Bindings"), OrderingKey(1900),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ColumnRuleBinding = 34,

		/// <summary>
		///     A synonym.
		/// </summary>
		[Noun("Synonym"), Plural("Synonyms"), OrderingKey(2000),

		Level0Type("SCHEMA"), Level1Type("SYNONYM"),

		Level2Type(""), LegacyLevel0Type(""),

		LegacyLevel1Type(""), LegacyLevel2Type("")]

		Synonym = 35,

		/// <summary>
		///     A service queue.
		/// </summary>
		[Noun("Service Queue"), Plural("Service Queues"), OrderingKey(2100),

		Level0Type("SCHEMA"), Level1Type("QUEUE"),

		Level2Type(""), LegacyLevel0Type(""),

		LegacyLevel1Type(""), LegacyLevel2Type("")]

		ServiceQueue = 36,

		/// <summary>
		///     A service message type.
		/// </summary>
		[Noun("Service Message Type"), Plural("Service Message Types"), OrderingKey(2200),

		Level0Type("MESSAGE TYPE"), Level1Type(""),

		Level2Type(""), LegacyLevel0Type(""),

		LegacyLevel1Type(""), LegacyLevel2Type("")]

		ServiceMessageType = 37,

		/// <summary>
		///     A service contract.
		/// </summary>
		[Noun("Service Contract"), Plural("Service Contracts"), OrderingKey(2300),

		Level0Type("CONTRACT"), Level1Type(""),

		Level2Type(""), LegacyLevel0Type(""),

		LegacyLevel1Type(""), LegacyLevel2Type("")]

		ServiceContract = 38,

		/// <summary>
		/// A service.
		/// </summary>
		[Noun("Service"), Plural("Services"), OrderingKey(2400),

		Level0Type("SERVICE"), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		Service = 39,

		/// <summary>
		/// A service route.
		/// </summary>
		[Noun("Route"), Plural("Routes"), OrderingKey(2425),

		Level0Type("ROUTE"), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		Route = 40,

		/// <summary>
		///     Queue dialog priority.
		/// </summary>
		[Noun("Service Broker Priority"), Plural("Service Broker Priorities"), OrderingKey(2450),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		BrokerPriority = 41,

		/// <summary>
		/// A remote service binding.
		/// </summary>
		[Noun("Remote Service Binding"), Plural("Remote Service Bindings"), OrderingKey(2475),

		Level0Type("REMOTE SERVICE BINDING"), Level1Type(""),

		Level2Type(""), LegacyLevel0Type(""),

		LegacyLevel1Type(""), LegacyLevel2Type("")]

		RemoteServiceBinding = 42,

		/// <summary>
		///     A primary key constraint.
		/// </summary>
		[Noun("Primary Key Constraint"), Plural("Primary Key Constraints"), OrderingKey(2500),

		Level0Type("SCHEMA"), Level1Type("!EXTENDED"),

		Level2Type("CONSTRAINT"), LegacyLevel0Type("USER"),

		LegacyLevel1Type("!EXTENDED"), LegacyLevel2Type("CONSTRAINT")]

		PrimaryKeyConstraint = 43,

		/// <summary>
		///     A unique key / unique index constraint.
		/// </summary>
		[Noun("Unique Constraint"), Plural("Unique Constraints"), OrderingKey(2600),

		Level0Type("SCHEMA"), Level1Type("!EXTENDED"),

		Level2Type("CONSTRAINT"), LegacyLevel0Type("USER"),

		LegacyLevel1Type("!EXTENDED"), LegacyLevel2Type("CONSTRAINT")]

		UniqueConstraint = 44,

		/// <summary>
		///     An index.
		/// </summary>
		[Noun("Relational Index"), Plural("Relational Indexes"), OrderingKey(2700),

		Level0Type("SCHEMA"), Level1Type("!EXTENDED"),

		Level2Type("INDEX"), LegacyLevel0Type("USER"),

		LegacyLevel1Type("!EXTENDED"), LegacyLevel2Type("INDEX")]

		Index = 45,

		/// <summary>
		///     A foreign key constraint.
		/// </summary>
		[Noun("Foreign Key Constraint"), Plural("Foreign Key Constraints"), OrderingKey(2800),

		Level0Type("SCHEMA"), Level1Type("TABLE"),

		Level2Type("CONSTRAINT"), LegacyLevel0Type("USER"),

		LegacyLevel1Type("TABLE"), LegacyLevel2Type("CONSTRAINT")]

		ForeignKeyConstraint = 46,

		/// <summary>
		///     A schema-scoped XML index.
		/// </summary>
		[Noun("XML Index"), Plural("XML Indexes"), OrderingKey(2900),

		Level0Type("SCHEMA"), Level1Type("!EXTENDED"),

		Level2Type("INDEX"), LegacyLevel0Type(""),

		LegacyLevel1Type(""), LegacyLevel2Type("")]

		XmlIndex = 47,

		/// <summary>
		///     A schema-scoped spatial index.
		/// </summary>
		[Noun("Spatial Index"), Plural("Spatial Indexes"), OrderingKey(3000),

		Level0Type("SCHEMA"), Level1Type("!EXTENDED"),

		Level2Type("INDEX"), LegacyLevel0Type(""),

		LegacyLevel1Type(""), LegacyLevel2Type("")]

		SpatialIndex = 48,

		/// <summary>
		/// A statistics collection.
		/// </summary>
		[Noun("Statistics Collection"), Plural("Statistics Collections"), OrderingKey(3025),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		Statistics = 49,

		#region FILESTREAM Types

		/// <summary>
		/// A FILESTREAM enabled column.
		/// </summary>
		[Selectable(false),

		Noun("FILESTREAM column"), Plural("FILESTREAM columns"), OrderingKey(3050),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		FilestreamColumn = 50,

		#endregion

		#region Fulltext Types

		/// <summary>
		/// A fulltext catalog.
		/// </summary>
		[Noun("Full Text Catalog"), Plural("Full Text Catalogs"), OrderingKey(3100),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		FullTextCatalog = 51,

		/// <summary>
		/// A fulltext stop list.
		/// </summary>
		[Noun("Full Text Stop List"), Plural("Full Text Stop Lists"), OrderingKey(3200),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		FullTextStopList = 52,

		/// <summary>
		/// A fulltext property list.
		/// </summary>
		[Noun("Full Text Property List"), Plural("Full Text Property Lists"), OrderingKey(3250),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		FullTextPropertyList = 53,

		/// <summary>
		/// A fulltext index.
		/// </summary>
		[Noun("Full Text Index"), Plural("Full Text Indexes"), OrderingKey(3300),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		FullTextIndex = 54,

		#endregion

		#region Programmability Types

		/// <summary>
		/// A schema-scoped stored procedure.
		/// </summary>
		[Noun("Assembly Stored Procedure"), Plural("Assembly Stored Procedures"), OrderingKey(3400),

		Level0Type("SCHEMA"), Level1Type("PROCEDURE"),

		Level2Type(""), LegacyLevel0Type(""),

		LegacyLevel1Type(""), LegacyLevel2Type("")]

		AssemblyStoredProcedure = 55,

		/// <summary>
		///     An aggregate T-SQL function.
		/// </summary>
		[Noun("Aggregate Function"), Plural("Aggregate Functions"), OrderingKey(3500),

		Level0Type("SCHEMA"), Level1Type("AGGREGATE"),

		Level2Type(""), LegacyLevel0Type(""),

		LegacyLevel1Type(""), LegacyLevel2Type("")]

		AggregateFunction = 56,

		/// <summary>
		///     An assembly-hosted scalar-valued function.
		/// </summary>
		[Noun("Assembly Scalar Function"), Plural("Assembly Scalar Functions"), OrderingKey(3600),

		Level0Type("SCHEMA"), Level1Type("FUNCTION"),

		Level2Type(""), LegacyLevel0Type(""),

		LegacyLevel1Type(""), LegacyLevel2Type("")]

		AssemblyScalarFunction = 57,

		/// <summary>
		///     An assembly-hosted table-valued function.
		/// </summary>
		[Noun("Assembly Table Function"), Plural("Assembly Table Functions"), OrderingKey(3700),

		Level0Type("SCHEMA"), Level1Type("FUNCTION"),

		Level2Type(""), LegacyLevel0Type(""),

		LegacyLevel1Type(""), LegacyLevel2Type("")]

		AssemblyTableFunction = 58,

		/// <summary>
		///     An assembly-hosted DML trigger.
		/// </summary>
		[Noun("Assembly DML Trigger"), Plural("Assembly DML Triggers"), OrderingKey(3800),

		Level0Type("SCHEMA"), Level1Type("!EXTENDED"),

		Level2Type("TRIGGER"), LegacyLevel0Type(""),

		LegacyLevel1Type(""), LegacyLevel2Type("")]

		AssemblyDmlTrigger = 59,

		/// <summary>
		///     An assembly-hosted DDL trigger.
		/// </summary>
		[Noun("Assembly DDL Trigger"), Plural("Assembly DDL Triggers"), OrderingKey(3900),

		Level0Type("TRIGGER"), Level1Type(""),

		Level2Type(""), LegacyLevel0Type(""),

		LegacyLevel1Type(""), LegacyLevel2Type("")]

		AssemblyDdlTrigger = 60,

		/// <summary>
		///     A check constraint.
		/// </summary>
		[Noun("Check Constraint"), Plural("Check Constraints"), OrderingKey(4000),

		Level0Type("SCHEMA"), Level1Type("!EXTENDED"),

		Level2Type("CONSTRAINT"), LegacyLevel0Type("USER"),

		LegacyLevel1Type("!EXTENDED"), LegacyLevel2Type("CONSTRAINT")]

		CheckConstraint = 61,

		/// <summary>
		///     A default constraint.
		/// </summary>
		[Noun("Default Constraint"), Plural("Default Constraints"), OrderingKey(4000),

		Level0Type("SCHEMA"), Level1Type("!EXTENDED"),

		Level2Type("CONSTRAINT"), LegacyLevel0Type("USER"),

		LegacyLevel1Type("!EXTENDED"), LegacyLevel2Type("CONSTRAINT")]

		DefaultConstraint = 62,

		/// <summary>
		///     A schema-scoped stored procedure.
		/// </summary>
		[Noun("Stored Procedure"), Plural("Stored Procedures"), OrderingKey(4000),

		Level0Type("SCHEMA"), Level1Type("PROCEDURE"),

		Level2Type(""), LegacyLevel0Type("USER"),

		LegacyLevel1Type("PROCEDURE"), LegacyLevel2Type("")]

		StoredProcedure = 63,

		/// <summary>
		///     A schema-scoped replication filter procedure.
		/// </summary>
		[Noun("Replication Filter Procedure"), Plural("Replication Filter Procedures"), OrderingKey(4000),

		Level0Type("SCHEMA"), Level1Type("PROCEDURE"),

		Level2Type(""), LegacyLevel0Type("USER"),

		LegacyLevel1Type("PROCEDURE"), LegacyLevel2Type("")]

		ReplicationFilterProcedure = 64,

		/// <summary>
		///     A schema-scoped view.
		/// </summary>
		[Noun("View"), Plural("Views"), OrderingKey(4000),

		Level0Type("SCHEMA"), Level1Type("VIEW"),

		Level2Type(""), LegacyLevel0Type("USER"),

		LegacyLevel1Type("VIEW"), LegacyLevel2Type("")]

		View = 65,

		/// <summary>
		///     A T-SQL scalar function.
		/// </summary>
		[Noun("Scalar Function"), Plural("Scalar Functions"), OrderingKey(4000),

		Level0Type("SCHEMA"), Level1Type("FUNCTION"),

		Level2Type(""), LegacyLevel0Type("USER"),

		LegacyLevel1Type("FUNCTION"), LegacyLevel2Type("")]

		ScalarFunction = 66,

		/// <summary>
		///     A T-SQL inline table function.
		/// </summary>
		[Noun("Inline Table Function"), Plural("Inline Table Functions"), OrderingKey(4000),

		Level0Type("SCHEMA"), Level1Type("FUNCTION"),

		Level2Type(""), LegacyLevel0Type("USER"),

		LegacyLevel1Type("FUNCTION"), LegacyLevel2Type("")]

		InlineTableFunction = 67,

		/// <summary>
		///     A T-SQL multi-statement table-valued function.
		/// </summary>
		[Noun("Table Function"), Plural("Table Functions"), OrderingKey(4000),

		Level0Type("SCHEMA"), Level1Type("FUNCTION"),

		Level2Type(""), LegacyLevel0Type("USER"),

		LegacyLevel1Type("FUNCTION"), LegacyLevel2Type("")]

		TableFunction = 68,

		/// <summary>
		///     A T-SQL DML trigger.
		/// </summary>
		[Noun("SQL DML Trigger"), Plural("SQL DML Triggers"), OrderingKey(4000),

		Level0Type("SCHEMA"), Level1Type("!EXTENDED"),

		Level2Type("TRIGGER"), LegacyLevel0Type("USER"),

		LegacyLevel1Type("!EXTENDED"), LegacyLevel2Type("TRIGGER")]

		DmlTrigger = 69,

		/// <summary>
		///     A T-SQL DDL trigger.
		/// </summary>
		[Noun("SQL DDL Trigger"), Plural("SQL DDL Triggers"), OrderingKey(4000),

		Level0Type("TRIGGER"), Level1Type(""),

		Level2Type(""), LegacyLevel0Type(""),

		LegacyLevel1Type(""), LegacyLevel2Type("")]

		DdlTrigger = 70,

		/// <summary>
		/// An event notification.
		/// </summary>
		[Noun("Event Notification"), Plural("Event Notifications"), OrderingKey(4100),

		Level0Type("!EXTENDED"), Level1Type("!EXTENDED"),

		Level2Type("!EXTENDED"), LegacyLevel0Type(""),

		LegacyLevel1Type(""), LegacyLevel2Type("")]

		EventNotification = 71,

		#endregion

		#region Miscellaneous Top-Level Types

		/// <summary>
		///     An extended property.
		/// </summary>
		[Noun("Extended Property"), Plural("Extended Properties"), OrderingKey(4200),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ExtendedProperty = 72,

		/// <summary>
		/// A database permission.
		/// </summary>
		[Noun("Database Permission"), Plural("Database Permissions"), OrderingKey(4300),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		Permission = 73,

		/// <summary>
		/// A security policy.
		/// </summary>
		[Noun("Security Policy"), Plural("Security Policies"), OrderingKey(4300),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		SecurityPolicy = 74,

		/// <summary>
		/// A plan guide.
		/// </summary>
		[Noun("Plan Guide"), Plural("Plan Guides"), OrderingKey(4350),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		PlanGuide = 75,

		#endregion

		#endregion

		#region Non-Database Types

		/// <summary>
		/// A routine parameter.
		/// </summary>
		[Noun("Parameter"), Plural("Parameters"), OrderingKey(10000),

		Level0Type("SCHEMA"), Level1Type("!EXTENDED"),

		Level2Type("PARAMETER"), LegacyLevel0Type("USER"),

		LegacyLevel1Type("!EXTENDED"), LegacyLevel2Type("PARAMETER")]

		Parameter = 76,

		#region Dependencies

		/// <summary>
		/// A dependency of a dependent on a referenced object.
		/// </summary>
		[Selectable(false),

		Noun("Executable Dependency"), Plural("Executable Dependencies"), OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ExecutableDependency = 77,

		/// <summary>
		/// A dependency on a column.
		/// </summary>
		[Selectable(false),

		Noun("Executable Column Dependency"), Plural("Executable Column Dependencies"), OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ExecutableColumnDependency = 78,

		/// <summary>
		/// A dependency on an XML schema collection.
		/// </summary>
		[Selectable(false)]
		[Noun("Executable XML Collection Dependency"), Plural("Executable XML Collection Dependencies"),
		OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ExecutableXmlCollectionDependency = 79,

		#endregion

		#region SQL Server Principal

		/// <summary>
		/// A SQL Server 2000 module definition.
		/// </summary>
		[Selectable(false),

		Noun("Object Definition"), Plural("Object Definitions"), OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		SqlServer2000ModuleDefinition = 80,

		/// <summary>
		/// A database.
		/// </summary>
		[Selectable(false),

		Noun("Database"), Plural("Databases"), OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		DatabaseEntry = 81,

		/// <summary>
		/// A collation.
		/// </summary>
		[Selectable(false),

		Noun("Collation"), Plural("Collations"), OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		Collation = 82,

		/// <summary>
		/// A linked server.
		/// </summary>
		[Selectable(false),

		Noun("Server"), Plural("Servers"), OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		LinkedServer = 83,

		/// <summary>
		/// A server principal.
		/// </summary>
		[Selectable(false),

		Noun("Server Principal"), Plural("Server Principals"), OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ServerPrincipal = 84,

		#endregion

		#region System and User System Stored Procedures

		/// <summary>
		/// A SQL 2000 system stored procedure.
		/// </summary>
		[Selectable(false),

		Noun("System Stored Procedure"), Plural("System Stored Procedures"), OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		SystemStoredProcedure = 85,

		/// <summary>
		/// A SQL 2000 user system stored procedure.
		/// </summary>
		[Selectable(false),

		Noun("User System Stored Procedure"), Plural("User System Stored Procedures"), OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		UserSystemStoredProcedure = 86,

		/// <summary>
		/// A SQL 2000 system stored procedure parameter.
		/// </summary>
		[Selectable(false),

		Noun("System Procedure Parameter"), Plural("System Procedure Parameters"), OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		SystemProcedureParameter = 87,

		/// <summary>
		/// A SQL 2000 user system stored procedure parameter.
		/// </summary>
		[Selectable(false),

		Noun("User System Procedure Parameter"), Plural("User System Procedure Parameters"),

		OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		UserSystemProcedureParameter = 88,

		#endregion

		#region CLR Middle-Tier Types

		/// <summary>
		/// A CLR type method.
		/// </summary>
		[Selectable(false),

		Noun("CLR Type Method"), Plural("CLR Type Methods"), OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ClrTypeMethod = 89,

		/// <summary>
		/// A CLR type property.
		/// </summary>
		[Selectable(false),

		Noun("CLR Type Property"), Plural("CLR Type Properties"), OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ClrTypeProperty = 90,

		/// <summary>
		/// A CLR class.
		/// </summary>
		[Selectable(false),

		Noun("CLR Class"), Plural("CLR Classes"), OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ClrClass = 91,

		/// <summary>
		/// A CLR class method.
		/// </summary>
		[Selectable(false),

		Noun("CLR Class Method"), Plural("CLR Class Methods"), OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ClrClassMethod = 92,

		#endregion

		#region Synonym Item Types

		/// <summary>
		/// A synonym to an aggregate function.
		/// </summary>
		[Selectable(false),

		Noun("Synonym to an Aggregate Function"), Plural("Synonyms to Aggregate Functions"),

		OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ResolvedAggregateFunction = 93,

		/// <summary>
		/// A synonym to an assembly scalar function.
		/// </summary>
		[Selectable(false),

		Noun("Synonym to an Assembly Scalar Function"), Plural("Synonyms to Assembly Scalar Functions"),

		OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ResolvedAssemblyScalarFunction = 94,

		/// <summary>
		/// A synonym to an assembly stored procedure.
		/// </summary>
		[Selectable(false),

		Noun("Synonym to an Assembly Stored Procedure"), Plural("Synonyms to Assembly Stored Procedures"),

		OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ResolvedAssemblyStoredProcedure = 95,

		/// <summary>
		/// A synonym to an assembly table-valued function.
		/// </summary>
		[Selectable(false),

		Noun("Synonym to an Assembly Table Function"), Plural("Synonyms to Assembly Table Functions"),

		OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ResolvedAssemblyTableFunction = 96,

		/// <summary>
		/// A synonym to an inline table-valued function.
		/// </summary>
		[Selectable(false),

		Noun("Synonym to an Inline Table Function"), Plural("Synonyms to Inline Table Functions"),

		OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ResolvedInlineTableFunction = 97,

		/// <summary>
		/// A synonym to a replication filter procedure.
		/// </summary>
		[Selectable(false),

		Noun("Synonym to a Replication Filter Procedure"), Plural("Synonyms to Replication Filter Procedures"),
		OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ResolvedReplicationFilterProcedure = 98,

		/// <summary>
		/// A synonym to a scalar function.
		/// </summary>
		[Selectable(false),

		Noun("Synonym to a Scalar Function"), Plural("Synonyms to Scalar Functions"), OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ResolvedScalarFunction = 99,

		/// <summary>
		/// A synonym to a stored procedure.
		/// </summary>
		[Selectable(false),

		Noun("Synonym to a Stored Procedure"), Plural("Synonyms to Stored Procedures"), OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ResolvedStoredProcedure = 100,

		/// <summary>
		/// A synonym to a table-valued function.
		/// </summary>
		[Selectable(false),

		Noun("Synonym to a Table Function"), Plural("Synonyms to Table Functions"), OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ResolvedTableFunction = 101,

		/// <summary>
		/// A synonym to table.
		/// </summary>
		[Selectable(false),

		Noun("Synonym to a Table"), Plural("Synonyms to Tables"), OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ResolvedTable = 102,

		/// <summary>
		/// A synonym to a view.
		/// </summary>
		[Selectable(false),

		Noun("Synonym to a View"), Plural("Synonyms to Views"), OrderingKey(10000),

		Level0Type(""), Level1Type(""), Level2Type(""),

		LegacyLevel0Type(""), LegacyLevel1Type(""),

		LegacyLevel2Type("")]

		ResolvedView = 103,

		#endregion

		#region Built-In, System and Key Index Types (the SQL editor's completion lists)

		[Selectable(false), Noun("Scalar Function"), Plural("Scalar Functions")]
		BuiltInScalar = 104,

		[Selectable(false), Noun("Table Function"), Plural("Table Functions")]
		BuiltInTableValued = 105,

		[Selectable(false), Noun("Type"), Plural("Types")]
		BuiltInType = 106,

		[Selectable(false), Noun("Assembly Type"), Plural("Assembly Types")]
		BuiltInAssemblyType = 107,

		[Selectable(false), Noun("Table"), Plural("Tables")]
		SystemTable = 108,

		[Selectable(false), Noun("View"), Plural("Views")]
		SystemView = 109,

		[Selectable(false), Noun("Scalar Function"), Plural("Scalar Functions")]
		SystemScalar = 110,

		[Selectable(false), Noun("Table Function"), Plural("Table Functions")]
		SystemTableValued = 111,

		[Selectable(false), Noun("Key Index"), Plural("Key Indexes")]
		KeyIndex = 112

		#endregion

		#endregion

		#endregion
	}
}
