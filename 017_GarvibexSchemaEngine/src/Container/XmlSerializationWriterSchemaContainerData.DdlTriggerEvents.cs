/*
 * Turns one value of the DdlTriggerEvent enumeration into the fixed text that stands for it in
 * serialized XML. The work sits in a single instance method of a partial class derived from
 * XmlSerializationWriter, so its other parts can call it wherever such a value is written. No
 * fields are read or written here, and no other method is called except Enum.ToString on the
 * fallback path. The result depends only on the argument: the same value always gives the same
 * string, with no setup needed and no order of calls to follow.
 */
namespace Garvibex.SchemaEngine.Container {
    using System.Xml.Serialization;
    using System.Xml.Schema;
    using System;
    using System.ComponentModel;
    using System.Xml;
    
    
    public partial class XmlSerializationWriterSchemaContainerData : System.Xml.Serialization.XmlSerializationWriter {
        /// <summary>
        /// Maps v to its text with one switch over 393 constant case labels and returns it. For
        /// example, DdlTriggerEvent.CreateTable matches the first label, sets s to "CreateTable",
        /// breaks, and that string is returned. Each literal shown is spelled exactly like its
        /// member, including odd casing such as "SpCachemiss". So on this path the output equals
        /// the member's own name, but it comes from a fixed literal and not from reflection.
        /// </summary>
        string Write48_DDLTriggerEvent(Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent v) {
            // Starts as null, but every case and the default assign s before the switch ends.
            // Enum.ToString never returns null, so the method never returns null and a caller
            // needs no null check on the result.
            string s = null;
            // The C# compiler rejects two case labels with the same constant value, so the 393
            // labels below name members with distinct underlying values. If a later edit gives two
            // members the same number and both keep a case, the build fails. The order of the
            // labels has no effect on which branch runs, because each label is an exact constant
            // match.
            switch (v) {
                // Table, index, statistics, view, procedure, function, trigger and later groups
                // mostly come as Create, Alter and Drop triples, one label each, always in that
                // order. A new member belongs in this switch with its own literal. Without a label
                // it still reaches the default branch, which gives the same name for a defined
                // member.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateTable: s = @"CreateTable"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterTable: s = @"AlterTable"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropTable: s = @"DropTable"; break;
                // The index group has Create, Alter and Drop here. Other index kinds appear far
                // below as separate members: CreateXmlIndex and CreateSpatialIndex each have only
                // a Create label, with no Alter or Drop partner in this switch.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateIndex: s = @"CreateIndex"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterIndex: s = @"AlterIndex"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropIndex: s = @"DropIndex"; break;
                // Statistics uses Update in place of Alter: CreateStatistics, UpdateStatistics,
                // DropStatistics. The string for the middle member is "UpdateStatistics", so text
                // that expects an Alter form for this group will not match.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateStatistics: s = @"CreateStatistics"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.UpdateStatistics: s = @"UpdateStatistics"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropStatistics: s = @"DropStatistics"; break;
                // Synonyms have only Create and Drop labels here, with no AlterSynonym member
                // mapped. EventNotification, Type, Contract and ColumnMasterKey follow the same
                // two-label pattern below. A caller cannot count on a complete triple for every
                // object kind.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateSynonym: s = @"CreateSynonym"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropSynonym: s = @"DropSynonym"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateView: s = @"CreateView"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterView: s = @"AlterView"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropView: s = @"DropView"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateProcedure: s = @"CreateProcedure"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterProcedure: s = @"AlterProcedure"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropProcedure: s = @"DropProcedure"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateFunction: s = @"CreateFunction"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterFunction: s = @"AlterFunction"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropFunction: s = @"DropFunction"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateTrigger: s = @"CreateTrigger"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterTrigger: s = @"AlterTrigger"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropTrigger: s = @"DropTrigger"; break;
                // CreateEventNotification and DropEventNotification form a pair with no Alter
                // form. The literal keeps the full compound word, so the text for this member is
                // 23 characters, "CreateEventNotification", with no separators or abbreviation.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateEventNotification: s = @"CreateEventNotification"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropEventNotification: s = @"DropEventNotification"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateType: s = @"CreateType"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropType: s = @"DropType"; break;
                // The Assembly triple marks the start of a run of security and object kinds
                // (Assembly, User, Role, ApplicationRole, Schema, Login) that all map as full
                // Create, Alter and Drop sets.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateAssembly: s = @"CreateAssembly"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterAssembly: s = @"AlterAssembly"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropAssembly: s = @"DropAssembly"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateUser: s = @"CreateUser"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterUser: s = @"AlterUser"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropUser: s = @"DropUser"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateRole: s = @"CreateRole"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterRole: s = @"AlterRole"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropRole: s = @"DropRole"; break;
                // ApplicationRole is its own member, apart from Role.
                // DdlTriggerEvent.AlterApplicationRole maps to "AlterApplicationRole", never to
                // "AlterRole", so the two kinds stay apart in the output.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateApplicationRole: s = @"CreateApplicationRole"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterApplicationRole: s = @"AlterApplicationRole"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropApplicationRole: s = @"DropApplicationRole"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateSchema: s = @"CreateSchema"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterSchema: s = @"AlterSchema"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropSchema: s = @"DropSchema"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateLogin: s = @"CreateLogin"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterLogin: s = @"AlterLogin"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropLogin: s = @"DropLogin"; break;
                // MessageType, Contract, Queue, Service and Route are grouped here in the same
                // enum. Contract alone has no Alter label. Each literal still equals its member
                // name, so MessageType's three members give "CreateMessageType",
                // "AlterMessageType" and "DropMessageType".
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateMessageType: s = @"CreateMessageType"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterMessageType: s = @"AlterMessageType"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropMessageType: s = @"DropMessageType"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateContract: s = @"CreateContract"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropContract: s = @"DropContract"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateQueue: s = @"CreateQueue"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterQueue: s = @"AlterQueue"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropQueue: s = @"DropQueue"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateService: s = @"CreateService"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterService: s = @"AlterService"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropService: s = @"DropService"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateRoute: s = @"CreateRoute"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterRoute: s = @"AlterRoute"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropRoute: s = @"DropRoute"; break;
                // Permission-style members use Grant, Deny and Revoke in place of Create, Alter
                // and Drop, split by the suffix Server or Database. For example, DenyDatabase maps
                // to "DenyDatabase". This makes six labels in total for the two scopes.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.GrantServer: s = @"GrantServer"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DenyServer: s = @"DenyServer"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.RevokeServer: s = @"RevokeServer"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.GrantDatabase: s = @"GrantDatabase"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DenyDatabase: s = @"DenyDatabase"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.RevokeDatabase: s = @"RevokeDatabase"; break;
                // RemoteServiceBinding and XmlSchemaCollection are long compound names kept whole
                // in the literal. DropRemoteServiceBinding becomes "DropRemoteServiceBinding", 24
                // characters, so anything that stores this text must not cut it to a short length.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateRemoteServiceBinding: s = @"CreateRemoteServiceBinding"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterRemoteServiceBinding: s = @"AlterRemoteServiceBinding"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropRemoteServiceBinding: s = @"DropRemoteServiceBinding"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateXmlSchemaCollection: s = @"CreateXmlSchemaCollection"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterXmlSchemaCollection: s = @"AlterXmlSchemaCollection"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropXmlSchemaCollection: s = @"DropXmlSchemaCollection"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateEndpoint: s = @"CreateEndpoint"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterEndpoint: s = @"AlterEndpoint"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropEndpoint: s = @"DropEndpoint"; break;
                // Partition kinds come as two separate triples, PartitionFunction then
                // PartitionScheme. The higher-level name DdlPartitionEvents appears much later as
                // its own member, with its own label and literal, not linked to these six by the
                // code.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreatePartitionFunction: s = @"CreatePartitionFunction"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterPartitionFunction: s = @"AlterPartitionFunction"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropPartitionFunction: s = @"DropPartitionFunction"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreatePartitionScheme: s = @"CreatePartitionScheme"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterPartitionScheme: s = @"AlterPartitionScheme"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropPartitionScheme: s = @"DropPartitionScheme"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateCertificate: s = @"CreateCertificate"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterCertificate: s = @"AlterCertificate"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropCertificate: s = @"DropCertificate"; break;
                // The Database triple maps like the others. AlterDatabaseScopedConfiguration
                // further down is a distinct member with only an Alter label, and is not folded
                // into AlterDatabase.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateDatabase: s = @"CreateDatabase"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterDatabase: s = @"AlterDatabase"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropDatabase: s = @"DropDatabase"; break;
                // The two AlterAuthorization members differ only by the suffix Server or Database.
                // Both have only an Alter form in this switch, and each maps to its own full name.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterAuthorizationServer: s = @"AlterAuthorizationServer"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterAuthorizationDatabase: s = @"AlterAuthorizationDatabase"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateXmlIndex: s = @"CreateXmlIndex"; break;
                // Role membership uses Add and Drop as the verbs: AddRoleMember, DropRoleMember,
                // then the server-scope pair AddServerRoleMember and DropServerRoleMember. This
                // makes four labels, each mapped to its own name.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AddRoleMember: s = @"AddRoleMember"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropRoleMember: s = @"DropRoleMember"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AddServerRoleMember: s = @"AddServerRoleMember"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropServerRoleMember: s = @"DropServerRoleMember"; break;
                // From here to CreateRemoteServer the labels are ordered mostly by verb, not by
                // object: first a block of Alter members, then Bind, Create, Drop and Unbind. So
                // partners such as CreateDefault and DropDefault sit apart, and finding a member's
                // partners needs a search, not a look at the next lines.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterExtendedProperty: s = @"AlterExtendedProperty"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterFulltextCatalog: s = @"AlterFulltextCatalog"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterFulltextIndex: s = @"AlterFulltextIndex"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterInstance: s = @"AlterInstance"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterMessage: s = @"AlterMessage"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterPlanGuide: s = @"AlterPlanGuide"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterRemoteServer: s = @"AlterRemoteServer"; break;
                // Bind and Unbind members (BindDefault, BindRule, UnbindDefault, UnbindRule) use
                // verbs seen nowhere else in the enum. They map to their own names, like every
                // other label.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.BindDefault: s = @"BindDefault"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.BindRule: s = @"BindRule"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateDefault: s = @"CreateDefault"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateExtendedProcedure: s = @"CreateExtendedProcedure"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateExtendedProperty: s = @"CreateExtendedProperty"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateFulltextCatalog: s = @"CreateFulltextCatalog"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateFulltextIndex: s = @"CreateFulltextIndex"; break;
                // CreateLinkedServer and CreateLinkedServerLogin are separate members.
                // DropLinkedServerLogin appears in the Drop block below, while DropLinkedServer
                // and AlterLinkedServer are mapped much later, after the Credential triple.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateLinkedServer: s = @"CreateLinkedServer"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateLinkedServerLogin: s = @"CreateLinkedServerLogin"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateMessage: s = @"CreateMessage"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreatePlanGuide: s = @"CreatePlanGuide"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateRule: s = @"CreateRule"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateRemoteServer: s = @"CreateRemoteServer"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropDefault: s = @"DropDefault"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropExtendedProcedure: s = @"DropExtendedProcedure"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropExtendedProperty: s = @"DropExtendedProperty"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropFulltextCatalog: s = @"DropFulltextCatalog"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropFulltextIndex: s = @"DropFulltextIndex"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropLinkedServerLogin: s = @"DropLinkedServerLogin"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropMessage: s = @"DropMessage"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropPlanGuide: s = @"DropPlanGuide"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropRule: s = @"DropRule"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropRemoteServer: s = @"DropRemoteServer"; break;
                // Rename is the only member in this switch whose name is a bare verb with no
                // object. It maps to "Rename". Any code that splits these strings into a verb and
                // an object will find no object part for this value.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.Rename: s = @"Rename"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.UnbindDefault: s = @"UnbindDefault"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.UnbindRule: s = @"UnbindRule"; break;
                // Key kinds follow: SymmetricKey and AsymmetricKey as full triples, then
                // AlterServiceMasterKey alone, then the MasterKey triple. ServiceMasterKey and
                // MasterKey are separate members, each mapped to its own name.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateSymmetricKey: s = @"CreateSymmetricKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterSymmetricKey: s = @"AlterSymmetricKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropSymmetricKey: s = @"DropSymmetricKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateAsymmetricKey: s = @"CreateAsymmetricKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterAsymmetricKey: s = @"AlterAsymmetricKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropAsymmetricKey: s = @"DropAsymmetricKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterServiceMasterKey: s = @"AlterServiceMasterKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateMasterKey: s = @"CreateMasterKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterMasterKey: s = @"AlterMasterKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropMasterKey: s = @"DropMasterKey"; break;
                // Signature members use Add and Drop, with a SchemaObject variant first.
                // AddSignatureSchemaObject and AddSignature are distinct members with distinct
                // literals, so the longer name is never cut down to the shorter one.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AddSignatureSchemaObject: s = @"AddSignatureSchemaObject"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropSignatureSchemaObject: s = @"DropSignatureSchemaObject"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AddSignature: s = @"AddSignature"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropSignature: s = @"DropSignature"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateCredential: s = @"CreateCredential"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterCredential: s = @"AlterCredential"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropCredential: s = @"DropCredential"; break;
                // DropLinkedServer comes before AlterLinkedServer here. Since each label is an
                // exact constant match, this order changes nothing in the output.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropLinkedServer: s = @"DropLinkedServer"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterLinkedServer: s = @"AlterLinkedServer"; break;
                // EventSession, ResourcePool and WorkloadGroup come as triples.
                // AlterResourceGovernorConfig follows as a single Alter member.
                // ExternalResourcePool, far below, is a separate triple from ResourcePool.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateEventSession: s = @"CreateEventSession"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterEventSession: s = @"AlterEventSession"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropEventSession: s = @"DropEventSession"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateResourcePool: s = @"CreateResourcePool"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterResourcePool: s = @"AlterResourcePool"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropResourcePool: s = @"DropResourcePool"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateWorkloadGroup: s = @"CreateWorkloadGroup"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterWorkloadGroup: s = @"AlterWorkloadGroup"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropWorkloadGroup: s = @"DropWorkloadGroup"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterResourceGovernorConfig: s = @"AlterResourceGovernorConfig"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateSpatialIndex: s = @"CreateSpatialIndex"; break;
                // CryptographicProvider, DatabaseEncryptionKey, BrokerPriority, ServerAudit,
                // ServerAuditSpecification and DatabaseAuditSpecification each appear as a Create,
                // Alter, Drop triple in that order, 18 labels in a row with the same pattern.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateCryptographicProvider: s = @"CreateCryptographicProvider"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterCryptographicProvider: s = @"AlterCryptographicProvider"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropCryptographicProvider: s = @"DropCryptographicProvider"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateDatabaseEncryptionKey: s = @"CreateDatabaseEncryptionKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterDatabaseEncryptionKey: s = @"AlterDatabaseEncryptionKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropDatabaseEncryptionKey: s = @"DropDatabaseEncryptionKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateBrokerPriority: s = @"CreateBrokerPriority"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterBrokerPriority: s = @"AlterBrokerPriority"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropBrokerPriority: s = @"DropBrokerPriority"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateServerAudit: s = @"CreateServerAudit"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterServerAudit: s = @"AlterServerAudit"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropServerAudit: s = @"DropServerAudit"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateServerAuditSpecification: s = @"CreateServerAuditSpecification"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterServerAuditSpecification: s = @"AlterServerAuditSpecification"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropServerAuditSpecification: s = @"DropServerAuditSpecification"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateDatabaseAuditSpecification: s = @"CreateDatabaseAuditSpecification"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterDatabaseAuditSpecification: s = @"AlterDatabaseAuditSpecification"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropDatabaseAuditSpecification: s = @"DropDatabaseAuditSpecification"; break;
                // FulltextStoplist and SearchPropertyList triples follow. Note the casing:
                // "Fulltext" here, with a lower-case t, while TrcFullText further down uses an
                // upper-case T. Each literal keeps its member's casing exactly.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateFulltextStoplist: s = @"CreateFulltextStoplist"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterFulltextStoplist: s = @"AlterFulltextStoplist"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropFulltextStoplist: s = @"DropFulltextStoplist"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateSearchPropertyList: s = @"CreateSearchPropertyList"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterSearchPropertyList: s = @"AlterSearchPropertyList"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropSearchPropertyList: s = @"DropSearchPropertyList"; break;
                // ServerRole, Sequence and AvailabilityGroup are full triples. ServerRole is
                // distinct from Role and from the AddServerRoleMember pair above, so each of these
                // values gives its own text.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateServerRole: s = @"CreateServerRole"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterServerRole: s = @"AlterServerRole"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropServerRole: s = @"DropServerRole"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateSequence: s = @"CreateSequence"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterSequence: s = @"AlterSequence"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropSequence: s = @"DropSequence"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateAvailabilityGroup: s = @"CreateAvailabilityGroup"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterAvailabilityGroup: s = @"AlterAvailabilityGroup"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropAvailabilityGroup: s = @"DropAvailabilityGroup"; break;
                // Audit breaks the usual order: CreateAudit, then DropAudit, then AlterAudit. The
                // output for each is still its own name, since label order does not affect
                // matching.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateAudit: s = @"CreateAudit"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropAudit: s = @"DropAudit"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterAudit: s = @"AlterAudit"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateSecurityPolicy: s = @"CreateSecurityPolicy"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterSecurityPolicy: s = @"AlterSecurityPolicy"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropSecurityPolicy: s = @"DropSecurityPolicy"; break;
                // ColumnMasterKey has only Create and Drop. ColumnEncryptionKey just below has all
                // three verbs. A caller that builds Alter text for both kinds gets a mapped string
                // only for the encryption key.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateColumnMasterKey: s = @"CreateColumnMasterKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropColumnMasterKey: s = @"DropColumnMasterKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateColumnEncryptionKey: s = @"CreateColumnEncryptionKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterColumnEncryptionKey: s = @"AlterColumnEncryptionKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropColumnEncryptionKey: s = @"DropColumnEncryptionKey"; break;
                // AlterDatabaseScopedConfiguration is the last member shaped like a verb plus an
                // object before the ExternalResourcePool triple. After that, the names stop
                // following the Create/Alter/Drop pattern.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterDatabaseScopedConfiguration: s = @"AlterDatabaseScopedConfiguration"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CreateExternalResourcePool: s = @"CreateExternalResourcePool"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AlterExternalResourcePool: s = @"AlterExternalResourcePool"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DropExternalResourcePool: s = @"DropExternalResourcePool"; break;
                // From AuditLogin onward the members are named events rather than verb and object
                // pairs, for example AuditLoginFailed, LockDeadlock and HashWarning. The switch
                // treats them exactly like the others: each label maps to its own name.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditLogin: s = @"AuditLogin"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditLogout: s = @"AuditLogout"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditLoginFailed: s = @"AuditLoginFailed"; break;
                // Eventlog and Errorlog keep a lower-case l inside the word. The literals copy
                // that, so the text is "Eventlog", not "EventLog". A case-sensitive match on the
                // output must use this spelling.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.Eventlog: s = @"Eventlog"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.Errorlog: s = @"Errorlog"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.LockDeadlock: s = @"LockDeadlock"; break;
                // The member named Exception maps to the string "Exception". It is an enum member
                // with this name, not the System.Exception type, and nothing is thrown on this
                // path.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.Exception: s = @"Exception"; break;
                // The three SpCache members and SpRecompile keep lower-case letters inside the
                // word, such as "SpCachemiss" and "SpCacheinsert". SqlStmtrecompile further down
                // follows the same style. Each literal matches its member's casing exactly.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.SpCachemiss: s = @"SpCachemiss"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.SpCacheinsert: s = @"SpCacheinsert"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.SpCacheremove: s = @"SpCacheremove"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.SpRecompile: s = @"SpRecompile"; break;
                // ObjectCreated and ObjectDeleted are mapped here. ObjectAltered sits much later
                // in the switch. All three give their own names, with no shared prefix cut away.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.ObjectCreated: s = @"ObjectCreated"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.ObjectDeleted: s = @"ObjectDeleted"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.HashWarning: s = @"HashWarning"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.LockDeadlockChain: s = @"LockDeadlockChain"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.LockEscalation: s = @"LockEscalation"; break;
                // Members starting with Oledb are spread across the switch: OledbErrors here, then
                // OledbCallEvent, OledbQueryinterfaceEvent, OledbDatareadEvent and
                // OledbProviderInformation below. TrcOledb is a separate member with a different
                // prefix.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.OledbErrors: s = @"OledbErrors"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.ExecutionWarnings: s = @"ExecutionWarnings"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.SortWarnings: s = @"SortWarnings"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.MissingColumnStatistics: s = @"MissingColumnStatistics"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.MissingJoinPredicate: s = @"MissingJoinPredicate"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.ServerMemoryChange: s = @"ServerMemoryChange"; break;
                // Ten numbered members, Userconfigurable0 through Userconfigurable9, each have
                // their own label. The digit is part of the name, so Userconfigurable3 maps to
                // "Userconfigurable3", and no arithmetic on the number takes place.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.Userconfigurable0: s = @"Userconfigurable0"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.Userconfigurable1: s = @"Userconfigurable1"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.Userconfigurable2: s = @"Userconfigurable2"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.Userconfigurable3: s = @"Userconfigurable3"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.Userconfigurable4: s = @"Userconfigurable4"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.Userconfigurable5: s = @"Userconfigurable5"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.Userconfigurable6: s = @"Userconfigurable6"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.Userconfigurable7: s = @"Userconfigurable7"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.Userconfigurable8: s = @"Userconfigurable8"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.Userconfigurable9: s = @"Userconfigurable9"; break;
                // The four AutoGrow and AutoShrink members are split by Data and Log, giving four
                // distinct strings, for example LogFileAutoShrink maps to "LogFileAutoShrink".
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DataFileAutoGrow: s = @"DataFileAutoGrow"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.LogFileAutoGrow: s = @"LogFileAutoGrow"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DataFileAutoShrink: s = @"DataFileAutoShrink"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.LogFileAutoShrink: s = @"LogFileAutoShrink"; break;
                // Most names in this long Audit run end in Event, for example AuditAddDbUserEvent.
                // AuditChangeDatabaseOwner and AuditFulltext do not. A caller should not assume
                // the suffix, because each literal is copied from the member name as it stands.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditDatabaseScopeGdrEvent: s = @"AuditDatabaseScopeGdrEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditSchemaObjectGdrEvent: s = @"AuditSchemaObjectGdrEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditAddloginEvent: s = @"AuditAddloginEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditLoginGdrEvent: s = @"AuditLoginGdrEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditLoginChangePropertyEvent: s = @"AuditLoginChangePropertyEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditLoginChangePasswordEvent: s = @"AuditLoginChangePasswordEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditAddLoginToServerRoleEvent: s = @"AuditAddLoginToServerRoleEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditAddDbUserEvent: s = @"AuditAddDbUserEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditAddMemberToDbRoleEvent: s = @"AuditAddMemberToDbRoleEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditAddRoleEvent: s = @"AuditAddRoleEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditAppRoleChangePasswordEvent: s = @"AuditAppRoleChangePasswordEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditSchemaObjectAccessEvent: s = @"AuditSchemaObjectAccessEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditBackupRestoreEvent: s = @"AuditBackupRestoreEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditDbccEvent: s = @"AuditDbccEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditChangeAuditEvent: s = @"AuditChangeAuditEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.OledbCallEvent: s = @"OledbCallEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.OledbQueryinterfaceEvent: s = @"OledbQueryinterfaceEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.OledbDatareadEvent: s = @"OledbDatareadEvent"; break;
                // ShowplanXml, ShowplanXmlStatisticsProfile, ShowplanXmlForQueryCompile and
                // ShowplanAllForQueryCompile are four distinct members spread through the switch.
                // Each maps to its full name, and the shorter ones are not prefixes that get
                // matched instead.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.ShowplanXml: s = @"ShowplanXml"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DeprecationAnnouncement: s = @"DeprecationAnnouncement"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DeprecationFinalSupport: s = @"DeprecationFinalSupport"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.ExchangeSpillEvent: s = @"ExchangeSpillEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditDatabaseManagementEvent: s = @"AuditDatabaseManagementEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditDatabaseObjectManagementEvent: s = @"AuditDatabaseObjectManagementEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditDatabasePrincipalManagementEvent: s = @"AuditDatabasePrincipalManagementEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditSchemaObjectManagementEvent: s = @"AuditSchemaObjectManagementEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditServerPrincipalImpersonationEvent: s = @"AuditServerPrincipalImpersonationEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditDatabasePrincipalImpersonationEvent: s = @"AuditDatabasePrincipalImpersonationEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditServerObjectTakeOwnershipEvent: s = @"AuditServerObjectTakeOwnershipEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditDatabaseObjectTakeOwnershipEvent: s = @"AuditDatabaseObjectTakeOwnershipEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.BlockedProcessReport: s = @"BlockedProcessReport"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.ShowplanXmlStatisticsProfile: s = @"ShowplanXmlStatisticsProfile"; break;
                // DeadlockGraph is separate from LockDeadlock and LockDeadlockChain above. These
                // are three members with three different strings, even though their names overlap.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DeadlockGraph: s = @"DeadlockGraph"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.TraceFileClose: s = @"TraceFileClose"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditChangeDatabaseOwner: s = @"AuditChangeDatabaseOwner"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditSchemaObjectTakeOwnershipEvent: s = @"AuditSchemaObjectTakeOwnershipEvent"; break;
                // The three FtCrawl members (Started, Stopped, Aborted) form a group of three,
                // each mapped to its own name. The Ft prefix is kept as it stands.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.FtCrawlStarted: s = @"FtCrawlStarted"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.FtCrawlStopped: s = @"FtCrawlStopped"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.FtCrawlAborted: s = @"FtCrawlAborted"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.UserErrorMessage: s = @"UserErrorMessage"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.ObjectAltered: s = @"ObjectAltered"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.SqlStmtrecompile: s = @"SqlStmtrecompile"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DatabaseMirroringStateChange: s = @"DatabaseMirroringStateChange"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.ShowplanXmlForQueryCompile: s = @"ShowplanXmlForQueryCompile"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.ShowplanAllForQueryCompile: s = @"ShowplanAllForQueryCompile"; break;
                // The AuditServer and AuditDatabase members from here on pair up by scope, for
                // example AuditServerObjectGdrEvent and AuditDatabaseObjectGdrEvent. Each scope
                // has its own member and literal.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditServerScopeGdrEvent: s = @"AuditServerScopeGdrEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditServerObjectGdrEvent: s = @"AuditServerObjectGdrEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditDatabaseObjectGdrEvent: s = @"AuditDatabaseObjectGdrEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditServerOperationEvent: s = @"AuditServerOperationEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditServerAlterTraceEvent: s = @"AuditServerAlterTraceEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditServerObjectManagementEvent: s = @"AuditServerObjectManagementEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditServerPrincipalManagementEvent: s = @"AuditServerPrincipalManagementEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditDatabaseOperationEvent: s = @"AuditDatabaseOperationEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditDatabaseObjectAccessEvent: s = @"AuditDatabaseObjectAccessEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.OledbProviderInformation: s = @"OledbProviderInformation"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.MountTape: s = @"MountTape"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AssemblyLoad: s = @"AssemblyLoad"; break;
                // XqueryStaticType and the four Qn members keep their short prefixes exactly as
                // named. QnDynamics maps to "QnDynamics", and no expansion is applied.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.XqueryStaticType: s = @"XqueryStaticType"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.QnSubscription: s = @"QnSubscription"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.QnParameterTable: s = @"QnParameterTable"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.QnTemplate: s = @"QnTemplate"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.QnDynamics: s = @"QnDynamics"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.BitmapWarning: s = @"BitmapWarning"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DatabaseSuspectDataPage: s = @"DatabaseSuspectDataPage"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.CpuThresholdExceeded: s = @"CpuThresholdExceeded"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.AuditFulltext: s = @"AuditFulltext"; break;
                // From DdlEvents onward the members start with Ddl and mostly end in Events, as
                // group names. The switch treats them as plain members: DdlTableEvents maps to
                // "DdlTableEvents", with no expansion into the individual events the name
                // suggests.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlEvents: s = @"DdlEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlServerLevelEvents: s = @"DdlServerLevelEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlEndpointEvents: s = @"DdlEndpointEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlDatabaseEvents: s = @"DdlDatabaseEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlServerSecurityEvents: s = @"DdlServerSecurityEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlLoginEvents: s = @"DdlLoginEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlGdrServerEvents: s = @"DdlGdrServerEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlAuthorizationServerEvents: s = @"DdlAuthorizationServerEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlCredentialEvents: s = @"DdlCredentialEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlServiceMasterKeyEvents: s = @"DdlServiceMasterKeyEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlExtendedProcedureEvents: s = @"DdlExtendedProcedureEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlLinkedServerEvents: s = @"DdlLinkedServerEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlLinkedServerLoginEvents: s = @"DdlLinkedServerLoginEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlMessageEvents: s = @"DdlMessageEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlRemoteServerEvents: s = @"DdlRemoteServerEvents"; break;
                // DdlDatabaseLevelEvents and DdlServerLevelEvents above, and the more specific
                // group names after them, all map one to one. Even for nested-sounding names such
                // as DdlTableViewEvents and DdlTableEvents, each value gives only its own string.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlDatabaseLevelEvents: s = @"DdlDatabaseLevelEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlTableViewEvents: s = @"DdlTableViewEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlTableEvents: s = @"DdlTableEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlViewEvents: s = @"DdlViewEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlIndexEvents: s = @"DdlIndexEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlStatisticsEvents: s = @"DdlStatisticsEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlSynonymEvents: s = @"DdlSynonymEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlFunctionEvents: s = @"DdlFunctionEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlProcedureEvents: s = @"DdlProcedureEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlTriggerEvents: s = @"DdlTriggerEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlEventNotificationEvents: s = @"DdlEventNotificationEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlAssemblyEvents: s = @"DdlAssemblyEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlTypeEvents: s = @"DdlTypeEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlDatabaseSecurityEvents: s = @"DdlDatabaseSecurityEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlCertificateEvents: s = @"DdlCertificateEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlUserEvents: s = @"DdlUserEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlRoleEvents: s = @"DdlRoleEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlApplicationRoleEvents: s = @"DdlApplicationRoleEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlSchemaEvents: s = @"DdlSchemaEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlGdrDatabaseEvents: s = @"DdlGdrDatabaseEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlAuthorizationDatabaseEvents: s = @"DdlAuthorizationDatabaseEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlSymmetricKeyEvents: s = @"DdlSymmetricKeyEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlAsymmetricKeyEvents: s = @"DdlAsymmetricKeyEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlCryptoSignatureEvents: s = @"DdlCryptoSignatureEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlMasterKeyEvents: s = @"DdlMasterKeyEvents"; break;
                // DdlSsbEvents keeps its short form in the literal, "DdlSsbEvents". The message
                // type, contract, queue, service, route and binding groups that follow are
                // separate members with separate strings.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlSsbEvents: s = @"DdlSsbEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlMessageTypeEvents: s = @"DdlMessageTypeEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlContractEvents: s = @"DdlContractEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlQueueEvents: s = @"DdlQueueEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlServiceEvents: s = @"DdlServiceEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlRouteEvents: s = @"DdlRouteEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlRemoteServiceBindingEvents: s = @"DdlRemoteServiceBindingEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlXmlSchemaCollectionEvents: s = @"DdlXmlSchemaCollectionEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlPartitionEvents: s = @"DdlPartitionEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlPartitionFunctionEvents: s = @"DdlPartitionFunctionEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlPartitionSchemeEvents: s = @"DdlPartitionSchemeEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlDefaultEvents: s = @"DdlDefaultEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlExtendedPropertyEvents: s = @"DdlExtendedPropertyEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlFulltextCatalogEvents: s = @"DdlFulltextCatalogEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlPlanGuideEvents: s = @"DdlPlanGuideEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlRuleEvents: s = @"DdlRuleEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlEventSessionEvents: s = @"DdlEventSessionEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlResourceGovernorEvents: s = @"DdlResourceGovernorEvents"; break;
                // DdlResourcePool and DdlWorkloadGroup are the only Ddl group names here without
                // the Events suffix. Their strings copy that, so DdlResourcePool maps to
                // "DdlResourcePool", not "DdlResourcePoolEvents".
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlResourcePool: s = @"DdlResourcePool"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlWorkloadGroup: s = @"DdlWorkloadGroup"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlCryptographicProviderEvents: s = @"DdlCryptographicProviderEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlDatabaseEncryptionKeyEvents: s = @"DdlDatabaseEncryptionKeyEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlBrokerPriorityEvents: s = @"DdlBrokerPriorityEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlServerAuditEvents: s = @"DdlServerAuditEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlServerAuditSpecificationEvents: s = @"DdlServerAuditSpecificationEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlDatabaseAuditSpecificationEvents: s = @"DdlDatabaseAuditSpecificationEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlFulltextStoplistEvents: s = @"DdlFulltextStoplistEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlSearchPropertyListEvents: s = @"DdlSearchPropertyListEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlSequenceEvents: s = @"DdlSequenceEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlAvailabilityGroupEvents: s = @"DdlAvailabilityGroupEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.DdlDatabaseAuditEvents: s = @"DdlDatabaseAuditEvents"; break;
                // Members prefixed Trc close the switch. TrcAllEvents through
                // TrcQueryNotifications, 16 labels, map to their own names like the rest.
                // TrcFullText has an upper-case T, unlike the Fulltext members above.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.TrcAllEvents: s = @"TrcAllEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.TrcDatabase: s = @"TrcDatabase"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.TrcErrorsAndWarnings: s = @"TrcErrorsAndWarnings"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.TrcLocks: s = @"TrcLocks"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.TrcObjects: s = @"TrcObjects"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.TrcPerformance: s = @"TrcPerformance"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.TrcSecurityAudit: s = @"TrcSecurityAudit"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.TrcServer: s = @"TrcServer"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.TrcStoredProcedures: s = @"TrcStoredProcedures"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.TrcTsql: s = @"TrcTsql"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.TrcUserConfigurable: s = @"TrcUserConfigurable"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.TrcOledb: s = @"TrcOledb"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.TrcFullText: s = @"TrcFullText"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.TrcDeprecation: s = @"TrcDeprecation"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.TrcClr: s = @"TrcClr"; break;
                // This is the last named label. A value past it that no label names is handled by
                // the default branch.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent.TrcQueryNotifications: s = @"TrcQueryNotifications"; break;
                // Reached only by a value that matches none of the 393 labels, such as an integer
                // cast to DdlTriggerEvent, or a member added to the enum without a label here. The
                // cast to its own type changes nothing, and Enum.ToString does the mapping. For a
                // defined member it gives the member's name, the same text a label would give.
                // Otherwise it gives a name or a list of names if the enum has the Flags
                // attribute, or else the decimal digits of the number. No exception is raised here
                // for an unknown value.
                default: s = ((Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent)v).ToString(); break;
            }
            // Returns the text chosen above. Because the output is the literal name, renaming an
            // enum member leaves the old text in its case until the literal is edited as well. Any
            // code that reads this text back by name would need the same spelling.
            return s;
        }
    }
}
