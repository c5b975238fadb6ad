/*
 * Maps each value of the EventNotificationEvent enum to a string by running it through one switch
 * with a case for each listed member. Every case returns a verbatim literal spelled exactly like
 * its member's name. Any value without a case falls to Enum.ToString, so every input yields text
 * and nothing is thrown or returned as null. The method reads no fields and writes nothing itself.
 * It keeps no state and needs no call order relative to the rest of this partial writer class, and
 * editing one literal changes the text for that one value only.
 */
namespace Garvibex.SchemaEngine.Container {
    using System.Xml;
    using System.Xml.Serialization;
    using System;
    using Garvibex.SchemaEngine.Enumerations;
    using Garvibex.SchemaEngine.Enumerations.SchemaElements;

    public partial class XmlSerializationWriterSchemaContainerData : System.Xml.Serialization.XmlSerializationWriter {
        
        /// <summary>
        /// The enum is passed by value, so there is no null input to guard against. Each literal
        /// equals its member's name, and Enum.ToString on a named member returns that same name, so
        /// the explicit cases and the default agree for every named value: CreateTable gives
        /// "CreateTable" either way. The literals pin the text, though. If a member is renamed and
        /// its case label is updated to match, the case keeps returning the old spelling, while a
        /// member with no case here follows its new name through ToString.
        /// </summary>
        string Write97_EventNotificationEvent(Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent v) {
            // Starts as null, but every branch of the switch below, the default included, assigns
            // s before the return. The caller therefore always gets a non-null string.
            string s = null;
            // Case labels are enum constants, and C# rejects two labels with the same constant
            // value, so two members sharing one underlying number could not both be listed. The
            // order of the labels has no effect on which one matches, so cases can be moved or
            // regrouped without changing any result.
            switch (v) {
                // The first block pairs a verb with a schema object kind, and most kinds get
                // Create, Alter and Drop: tables, indexes, views, procedures, functions and
                // triggers each take three cases. The literal joins verb and object with no
                // separator and keeps the member's exact capitalisation.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateTable: s = @"CreateTable"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterTable: s = @"AlterTable"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropTable: s = @"DropTable"; break;
                // These are the general index cases. CreateXmlIndex and CreateSpatialIndex sit on
                // their own much further down, and their placement does not matter to the switch.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateIndex: s = @"CreateIndex"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterIndex: s = @"AlterIndex"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropIndex: s = @"DropIndex"; break;
                // Statistics use Update where most other kinds use Alter; no Alter case for
                // statistics appears in this switch. UpdateStatistics returns "UpdateStatistics"
                // like any other entry.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateStatistics: s = @"CreateStatistics"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.UpdateStatistics: s = @"UpdateStatistics"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropStatistics: s = @"DropStatistics"; break;
                // Synonyms have only Create and Drop listed. Any member of the enum that has no
                // case, whatever its name, still reaches the default branch and comes out as its
                // own name.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateSynonym: s = @"CreateSynonym"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropSynonym: s = @"DropSynonym"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateView: s = @"CreateView"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterView: s = @"AlterView"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropView: s = @"DropView"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateProcedure: s = @"CreateProcedure"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterProcedure: s = @"AlterProcedure"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropProcedure: s = @"DropProcedure"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateFunction: s = @"CreateFunction"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterFunction: s = @"AlterFunction"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropFunction: s = @"DropFunction"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateTrigger: s = @"CreateTrigger"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterTrigger: s = @"AlterTrigger"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropTrigger: s = @"DropTrigger"; break;
                // Event notifications, and the type cases just after, list only Create and Drop.
                // Nothing in this method checks that a kind has a full set of verbs.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateEventNotification: s = @"CreateEventNotification"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropEventNotification: s = @"DropEventNotification"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateType: s = @"CreateType"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropType: s = @"DropType"; break;
                // Assembly, user, role, application role and schema each have all three verbs. The
                // multiword object names, such as ApplicationRole, stay as single run-together
                // words in the literal, matching the member spelling character for character.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateAssembly: s = @"CreateAssembly"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterAssembly: s = @"AlterAssembly"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropAssembly: s = @"DropAssembly"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateUser: s = @"CreateUser"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterUser: s = @"AlterUser"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropUser: s = @"DropUser"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateRole: s = @"CreateRole"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterRole: s = @"AlterRole"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropRole: s = @"DropRole"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateApplicationRole: s = @"CreateApplicationRole"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterApplicationRole: s = @"AlterApplicationRole"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropApplicationRole: s = @"DropApplicationRole"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateSchema: s = @"CreateSchema"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterSchema: s = @"AlterSchema"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropSchema: s = @"DropSchema"; break;
                // Login cases follow the same three-verb pattern. They are separate from the audit
                // members further down whose names also mention logins, and each of those maps
                // only to its own text.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateLogin: s = @"CreateLogin"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterLogin: s = @"AlterLogin"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropLogin: s = @"DropLogin"; break;
                // Message types, queues, services and routes have all three verbs, while contracts
                // in the middle list only Create and Drop. Each literal is independent of its
                // neighbours, so editing one affects no other case.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateMessageType: s = @"CreateMessageType"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterMessageType: s = @"AlterMessageType"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropMessageType: s = @"DropMessageType"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateContract: s = @"CreateContract"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropContract: s = @"DropContract"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateQueue: s = @"CreateQueue"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterQueue: s = @"AlterQueue"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropQueue: s = @"DropQueue"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateService: s = @"CreateService"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterService: s = @"AlterService"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropService: s = @"DropService"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateRoute: s = @"CreateRoute"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterRoute: s = @"AlterRoute"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropRoute: s = @"DropRoute"; break;
                // Grant, Deny and Revoke each come in a Server and a Database form. That is three
                // verbs times two scopes, so 3 × 2 = 6 cases, each with its own member and
                // literal.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.GrantServer: s = @"GrantServer"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DenyServer: s = @"DenyServer"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.RevokeServer: s = @"RevokeServer"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.GrantDatabase: s = @"GrantDatabase"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DenyDatabase: s = @"DenyDatabase"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.RevokeDatabase: s = @"RevokeDatabase"; break;
                // Remote service bindings, XML schema collections, endpoints, partition functions,
                // partition schemes, certificates and databases all follow the three-verb pattern.
                // Note the mixed-case "Xml" in XmlSchemaCollection, which the literal keeps
                // exactly.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateRemoteServiceBinding: s = @"CreateRemoteServiceBinding"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterRemoteServiceBinding: s = @"AlterRemoteServiceBinding"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropRemoteServiceBinding: s = @"DropRemoteServiceBinding"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateXmlSchemaCollection: s = @"CreateXmlSchemaCollection"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterXmlSchemaCollection: s = @"AlterXmlSchemaCollection"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropXmlSchemaCollection: s = @"DropXmlSchemaCollection"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateEndpoint: s = @"CreateEndpoint"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterEndpoint: s = @"AlterEndpoint"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropEndpoint: s = @"DropEndpoint"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreatePartitionFunction: s = @"CreatePartitionFunction"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterPartitionFunction: s = @"AlterPartitionFunction"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropPartitionFunction: s = @"DropPartitionFunction"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreatePartitionScheme: s = @"CreatePartitionScheme"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterPartitionScheme: s = @"AlterPartitionScheme"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropPartitionScheme: s = @"DropPartitionScheme"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateCertificate: s = @"CreateCertificate"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterCertificate: s = @"AlterCertificate"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropCertificate: s = @"DropCertificate"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateDatabase: s = @"CreateDatabase"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterDatabase: s = @"AlterDatabase"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropDatabase: s = @"DropDatabase"; break;
                // The two authorization cases put the scope at the end of the name, after the
                // object word. They are the only Alter-authorization members listed here.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterAuthorizationServer: s = @"AlterAuthorizationServer"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterAuthorizationDatabase: s = @"AlterAuthorizationDatabase"; break;
                // This is the lone XML index case, separate from the general index cases at the
                // top. Switch matching ignores placement.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateXmlIndex: s = @"CreateXmlIndex"; break;
                // Role membership uses Add and Drop at two levels, database role and server role.
                // That gives 2 × 2 = 4 cases.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AddRoleMember: s = @"AddRoleMember"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropRoleMember: s = @"DropRoleMember"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AddServerRoleMember: s = @"AddServerRoleMember"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropServerRoleMember: s = @"DropServerRoleMember"; break;
                // This block is grouped by verb rather than by object: first the Alter cases, then
                // Bind, then Create, then Drop, then Rename and Unbind. Within each verb the
                // object names run roughly alphabetically. To find every case for one object kind,
                // look across all of these verb groups.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterExtendedProperty: s = @"AlterExtendedProperty"; break;
                // "Fulltext" is written as one word with a lower-case t in the catalog and index
                // members. The trace group near the end has "TrcFullText" with a capital T, and
                // each literal keeps its own casing.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterFulltextCatalog: s = @"AlterFulltextCatalog"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterFulltextIndex: s = @"AlterFulltextIndex"; break;
                // AlterInstance is the only case naming an instance; no Create or Drop counterpart
                // is listed.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterInstance: s = @"AlterInstance"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterMessage: s = @"AlterMessage"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterPlanGuide: s = @"AlterPlanGuide"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterRemoteServer: s = @"AlterRemoteServer"; break;
                // Defaults and rules each appear four times across this block: Bind, Create, Drop
                // and Unbind, spread over separate verb groups rather than side by side.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.BindDefault: s = @"BindDefault"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.BindRule: s = @"BindRule"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateDefault: s = @"CreateDefault"; break;
                // Extended procedures list Create and Drop but no Alter. Extended properties, just
                // below, list all three verbs across the groups.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateExtendedProcedure: s = @"CreateExtendedProcedure"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateExtendedProperty: s = @"CreateExtendedProperty"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateFulltextCatalog: s = @"CreateFulltextCatalog"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateFulltextIndex: s = @"CreateFulltextIndex"; break;
                // Linked servers are split. CreateLinkedServer is here, but DropLinkedServer and
                // AlterLinkedServer appear later, after the credential cases. A search for linked
                // server handling must check both places.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateLinkedServer: s = @"CreateLinkedServer"; break;
                // Linked server logins have Create here and Drop in the Drop group below; no Alter
                // case is listed.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateLinkedServerLogin: s = @"CreateLinkedServerLogin"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateMessage: s = @"CreateMessage"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreatePlanGuide: s = @"CreatePlanGuide"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateRule: s = @"CreateRule"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateRemoteServer: s = @"CreateRemoteServer"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropDefault: s = @"DropDefault"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropExtendedProcedure: s = @"DropExtendedProcedure"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropExtendedProperty: s = @"DropExtendedProperty"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropFulltextCatalog: s = @"DropFulltextCatalog"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropFulltextIndex: s = @"DropFulltextIndex"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropLinkedServerLogin: s = @"DropLinkedServerLogin"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropMessage: s = @"DropMessage"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropPlanGuide: s = @"DropPlanGuide"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropRule: s = @"DropRule"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropRemoteServer: s = @"DropRemoteServer"; break;
                // Rename stands alone, with no object kind in its name. It maps to the single word
                // "Rename".
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.Rename: s = @"Rename"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.UnbindDefault: s = @"UnbindDefault"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.UnbindRule: s = @"UnbindRule"; break;
                // Symmetric and asymmetric keys each have all three verbs. The service master key
                // case that follows is the only one for that object, and the master key after it
                // has all three.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateSymmetricKey: s = @"CreateSymmetricKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterSymmetricKey: s = @"AlterSymmetricKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropSymmetricKey: s = @"DropSymmetricKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateAsymmetricKey: s = @"CreateAsymmetricKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterAsymmetricKey: s = @"AlterAsymmetricKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropAsymmetricKey: s = @"DropAsymmetricKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterServiceMasterKey: s = @"AlterServiceMasterKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateMasterKey: s = @"CreateMasterKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterMasterKey: s = @"AlterMasterKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropMasterKey: s = @"DropMasterKey"; break;
                // Signatures come in a plain form and a SchemaObject form, each with Add and Drop.
                // That is 2 × 2 = 4 cases, with the object word placed after "Signature" in the
                // SchemaObject pair.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AddSignatureSchemaObject: s = @"AddSignatureSchemaObject"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropSignatureSchemaObject: s = @"DropSignatureSchemaObject"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AddSignature: s = @"AddSignature"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropSignature: s = @"DropSignature"; break;
                // Credentials take all three verbs.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateCredential: s = @"CreateCredential"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterCredential: s = @"AlterCredential"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropCredential: s = @"DropCredential"; break;
                // These two complete the linked server set begun in the Create block above.
                // Keeping them apart has no effect on matching.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropLinkedServer: s = @"DropLinkedServer"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterLinkedServer: s = @"AlterLinkedServer"; break;
                // Event sessions, resource pools and workload groups each have all three verbs.
                // AlterResourceGovernorConfig follows as a single case with no Create or Drop
                // partner.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateEventSession: s = @"CreateEventSession"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterEventSession: s = @"AlterEventSession"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropEventSession: s = @"DropEventSession"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateResourcePool: s = @"CreateResourcePool"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterResourcePool: s = @"AlterResourcePool"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropResourcePool: s = @"DropResourcePool"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateWorkloadGroup: s = @"CreateWorkloadGroup"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterWorkloadGroup: s = @"AlterWorkloadGroup"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropWorkloadGroup: s = @"DropWorkloadGroup"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterResourceGovernorConfig: s = @"AlterResourceGovernorConfig"; break;
                // The spatial index case stands alone, like the XML index case.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateSpatialIndex: s = @"CreateSpatialIndex"; break;
                // From here the pattern returns to Create, Alter, Drop triples, one after another.
                // This run covers cryptographic providers, database encryption keys, broker
                // priorities, server audits, server and database audit specifications, fulltext
                // stoplists, search property lists, server roles, sequences and availability
                // groups.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateCryptographicProvider: s = @"CreateCryptographicProvider"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterCryptographicProvider: s = @"AlterCryptographicProvider"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropCryptographicProvider: s = @"DropCryptographicProvider"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateDatabaseEncryptionKey: s = @"CreateDatabaseEncryptionKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterDatabaseEncryptionKey: s = @"AlterDatabaseEncryptionKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropDatabaseEncryptionKey: s = @"DropDatabaseEncryptionKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateBrokerPriority: s = @"CreateBrokerPriority"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterBrokerPriority: s = @"AlterBrokerPriority"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropBrokerPriority: s = @"DropBrokerPriority"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateServerAudit: s = @"CreateServerAudit"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterServerAudit: s = @"AlterServerAudit"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropServerAudit: s = @"DropServerAudit"; break;
                // Audit specifications come in Server and Database forms. Each form has the three
                // verbs, giving six cases.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateServerAuditSpecification: s = @"CreateServerAuditSpecification"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterServerAuditSpecification: s = @"AlterServerAuditSpecification"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropServerAuditSpecification: s = @"DropServerAuditSpecification"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateDatabaseAuditSpecification: s = @"CreateDatabaseAuditSpecification"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterDatabaseAuditSpecification: s = @"AlterDatabaseAuditSpecification"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropDatabaseAuditSpecification: s = @"DropDatabaseAuditSpecification"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateFulltextStoplist: s = @"CreateFulltextStoplist"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterFulltextStoplist: s = @"AlterFulltextStoplist"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropFulltextStoplist: s = @"DropFulltextStoplist"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateSearchPropertyList: s = @"CreateSearchPropertyList"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterSearchPropertyList: s = @"AlterSearchPropertyList"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropSearchPropertyList: s = @"DropSearchPropertyList"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateServerRole: s = @"CreateServerRole"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterServerRole: s = @"AlterServerRole"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropServerRole: s = @"DropServerRole"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateSequence: s = @"CreateSequence"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterSequence: s = @"AlterSequence"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropSequence: s = @"DropSequence"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateAvailabilityGroup: s = @"CreateAvailabilityGroup"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterAvailabilityGroup: s = @"AlterAvailabilityGroup"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropAvailabilityGroup: s = @"DropAvailabilityGroup"; break;
                // The audit triple is listed Create, Drop, Alter, not in the order used elsewhere.
                // Case order does not affect the result, so this ordering changes nothing.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateAudit: s = @"CreateAudit"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropAudit: s = @"DropAudit"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterAudit: s = @"AlterAudit"; break;
                // Security policies have all three verbs. Column master keys, just below, list
                // only Create and Drop.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateSecurityPolicy: s = @"CreateSecurityPolicy"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterSecurityPolicy: s = @"AlterSecurityPolicy"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropSecurityPolicy: s = @"DropSecurityPolicy"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateColumnMasterKey: s = @"CreateColumnMasterKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropColumnMasterKey: s = @"DropColumnMasterKey"; break;
                // Column encryption keys take all three verbs. AlterDatabaseScopedConfiguration
                // follows as a single case.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateColumnEncryptionKey: s = @"CreateColumnEncryptionKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterColumnEncryptionKey: s = @"AlterColumnEncryptionKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropColumnEncryptionKey: s = @"DropColumnEncryptionKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterDatabaseScopedConfiguration: s = @"AlterDatabaseScopedConfiguration"; break;
                // External resource pools are a separate triple from the plain resource pool cases
                // above. Their literals carry the "External" prefix.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CreateExternalResourcePool: s = @"CreateExternalResourcePool"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AlterExternalResourcePool: s = @"AlterExternalResourcePool"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DropExternalResourcePool: s = @"DropExternalResourcePool"; break;
                // From here the members are no longer verb-plus-object pairs. The rule is
                // unchanged: each case returns its member's name verbatim.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditLogin: s = @"AuditLogin"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditLogout: s = @"AuditLogout"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditLoginFailed: s = @"AuditLoginFailed"; break;
                // Both literals use a lower-case l in "log". String comparison on this output is
                // exact, so "EventLog" would be a different string from what this case returns.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.Eventlog: s = @"Eventlog"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.Errorlog: s = @"Errorlog"; break;
                // LockDeadlock and LockDeadlockChain, a few cases below, are distinct members with
                // distinct literals. The switch matches whole values, never prefixes.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.LockDeadlock: s = @"LockDeadlock"; break;
                // The enum type is written out in full on every label. Because System is imported,
                // a bare Exception would refer to System.Exception; the full name keeps this label
                // pointing at the enum member.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.Exception: s = @"Exception"; break;
                // These literals capitalise only the start, as in "SpCachemiss". The lower-case
                // tail is part of the text returned and must be kept if the spelling matters to
                // whatever reads it.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.SpCachemiss: s = @"SpCachemiss"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.SpCacheinsert: s = @"SpCacheinsert"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.SpCacheremove: s = @"SpCacheremove"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.SpRecompile: s = @"SpRecompile"; break;
                // ObjectCreated and ObjectDeleted are here, while ObjectAltered appears much
                // further down. The three are separate cases despite the shared prefix.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.ObjectCreated: s = @"ObjectCreated"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.ObjectDeleted: s = @"ObjectDeleted"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.HashWarning: s = @"HashWarning"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.LockDeadlockChain: s = @"LockDeadlockChain"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.LockEscalation: s = @"LockEscalation"; break;
                // This is one of several OLE DB-related members, the others appearing further
                // down, each spelled "Oledb" with a lower-case tail.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.OledbErrors: s = @"OledbErrors"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.ExecutionWarnings: s = @"ExecutionWarnings"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.SortWarnings: s = @"SortWarnings"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.MissingColumnStatistics: s = @"MissingColumnStatistics"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.MissingJoinPredicate: s = @"MissingJoinPredicate"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.ServerMemoryChange: s = @"ServerMemoryChange"; break;
                // There are ten numbered user-configurable members, 0 through 9, each with its own
                // case. The digit is part of the name and the literal; nothing generates these
                // from a counter.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.Userconfigurable0: s = @"Userconfigurable0"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.Userconfigurable1: s = @"Userconfigurable1"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.Userconfigurable2: s = @"Userconfigurable2"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.Userconfigurable3: s = @"Userconfigurable3"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.Userconfigurable4: s = @"Userconfigurable4"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.Userconfigurable5: s = @"Userconfigurable5"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.Userconfigurable6: s = @"Userconfigurable6"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.Userconfigurable7: s = @"Userconfigurable7"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.Userconfigurable8: s = @"Userconfigurable8"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.Userconfigurable9: s = @"Userconfigurable9"; break;
                // Auto grow and auto shrink each apply to data and log files. That is 2 × 2 = 4
                // cases.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DataFileAutoGrow: s = @"DataFileAutoGrow"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.LogFileAutoGrow: s = @"LogFileAutoGrow"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DataFileAutoShrink: s = @"DataFileAutoShrink"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.LogFileAutoShrink: s = @"LogFileAutoShrink"; break;
                // The audit members from here mostly end in "Event", and several carry "Gdr",
                // which is kept exactly as spelled in the member name.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditDatabaseScopeGdrEvent: s = @"AuditDatabaseScopeGdrEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditSchemaObjectGdrEvent: s = @"AuditSchemaObjectGdrEvent"; break;
                // "Addlogin" is written with a lower-case l, unlike "Login" in the neighbouring
                // AuditLoginGdrEvent. Each literal matches its member, so the two casings appear
                // side by side in the output.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditAddloginEvent: s = @"AuditAddloginEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditLoginGdrEvent: s = @"AuditLoginGdrEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditLoginChangePropertyEvent: s = @"AuditLoginChangePropertyEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditLoginChangePasswordEvent: s = @"AuditLoginChangePasswordEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditAddLoginToServerRoleEvent: s = @"AuditAddLoginToServerRoleEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditAddDbUserEvent: s = @"AuditAddDbUserEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditAddMemberToDbRoleEvent: s = @"AuditAddMemberToDbRoleEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditAddRoleEvent: s = @"AuditAddRoleEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditAppRoleChangePasswordEvent: s = @"AuditAppRoleChangePasswordEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditSchemaObjectAccessEvent: s = @"AuditSchemaObjectAccessEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditBackupRestoreEvent: s = @"AuditBackupRestoreEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditDbccEvent: s = @"AuditDbccEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditChangeAuditEvent: s = @"AuditChangeAuditEvent"; break;
                // The three OLE DB event cases keep the mixed casing of their member names, such
                // as "Queryinterface" and "Dataread".
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.OledbCallEvent: s = @"OledbCallEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.OledbQueryinterfaceEvent: s = @"OledbQueryinterfaceEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.OledbDatareadEvent: s = @"OledbDatareadEvent"; break;
                // ShowplanXml is the first of four showplan members; the other three appear
                // further down. Each maps only to its own full name.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.ShowplanXml: s = @"ShowplanXml"; break;
                // The two deprecation members differ only in their last word. Each maps to its own
                // literal.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DeprecationAnnouncement: s = @"DeprecationAnnouncement"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DeprecationFinalSupport: s = @"DeprecationFinalSupport"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.ExchangeSpillEvent: s = @"ExchangeSpillEvent"; break;
                // Audit management and impersonation events come in Database and Server forms,
                // each spelled out in its own member name.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditDatabaseManagementEvent: s = @"AuditDatabaseManagementEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditDatabaseObjectManagementEvent: s = @"AuditDatabaseObjectManagementEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditDatabasePrincipalManagementEvent: s = @"AuditDatabasePrincipalManagementEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditSchemaObjectManagementEvent: s = @"AuditSchemaObjectManagementEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditServerPrincipalImpersonationEvent: s = @"AuditServerPrincipalImpersonationEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditDatabasePrincipalImpersonationEvent: s = @"AuditDatabasePrincipalImpersonationEvent"; break;
                // The take-ownership audit events cover server objects, database objects and,
                // further down, schema objects, each as its own case.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditServerObjectTakeOwnershipEvent: s = @"AuditServerObjectTakeOwnershipEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditDatabaseObjectTakeOwnershipEvent: s = @"AuditDatabaseObjectTakeOwnershipEvent"; break;
                // BlockedProcessReport and DeadlockGraph sit among the audit members. They are
                // matched independently of the lock cases listed earlier.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.BlockedProcessReport: s = @"BlockedProcessReport"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.ShowplanXmlStatisticsProfile: s = @"ShowplanXmlStatisticsProfile"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DeadlockGraph: s = @"DeadlockGraph"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.TraceFileClose: s = @"TraceFileClose"; break;
                // This audit member has no "Event" suffix, unlike most of its neighbours. The
                // literal keeps the name exactly as declared.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditChangeDatabaseOwner: s = @"AuditChangeDatabaseOwner"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditSchemaObjectTakeOwnershipEvent: s = @"AuditSchemaObjectTakeOwnershipEvent"; break;
                // There are three crawl members, Started, Stopped and Aborted, each with the "Ft"
                // prefix kept as written.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.FtCrawlStarted: s = @"FtCrawlStarted"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.FtCrawlStopped: s = @"FtCrawlStopped"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.FtCrawlAborted: s = @"FtCrawlAborted"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.UserErrorMessage: s = @"UserErrorMessage"; break;
                // This completes the Object trio with ObjectCreated and ObjectDeleted, listed
                // earlier.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.ObjectAltered: s = @"ObjectAltered"; break;
                // "SqlStmtrecompile" capitalises only its first two parts. This differs from
                // "SpRecompile" above, and each literal follows its own member.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.SqlStmtrecompile: s = @"SqlStmtrecompile"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DatabaseMirroringStateChange: s = @"DatabaseMirroringStateChange"; break;
                // These are the remaining two showplan members, distinguished by their middle
                // word, "Xml" or "All".
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.ShowplanXmlForQueryCompile: s = @"ShowplanXmlForQueryCompile"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.ShowplanAllForQueryCompile: s = @"ShowplanAllForQueryCompile"; break;
                // More audit events in Server and Database scope, again ending in "Event". Both
                // "Gdr" members here keep that spelling.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditServerScopeGdrEvent: s = @"AuditServerScopeGdrEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditServerObjectGdrEvent: s = @"AuditServerObjectGdrEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditDatabaseObjectGdrEvent: s = @"AuditDatabaseObjectGdrEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditServerOperationEvent: s = @"AuditServerOperationEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditServerAlterTraceEvent: s = @"AuditServerAlterTraceEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditServerObjectManagementEvent: s = @"AuditServerObjectManagementEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditServerPrincipalManagementEvent: s = @"AuditServerPrincipalManagementEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditDatabaseOperationEvent: s = @"AuditDatabaseOperationEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditDatabaseObjectAccessEvent: s = @"AuditDatabaseObjectAccessEvent"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.OledbProviderInformation: s = @"OledbProviderInformation"; break;
                // These single-case members have no verb pattern. "XqueryStaticType" keeps its
                // lower-case q, exactly as in the member name.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.MountTape: s = @"MountTape"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AssemblyLoad: s = @"AssemblyLoad"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.XqueryStaticType: s = @"XqueryStaticType"; break;
                // There are four members sharing the "Qn" prefix, used as written and each mapped
                // to its own text.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.QnSubscription: s = @"QnSubscription"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.QnParameterTable: s = @"QnParameterTable"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.QnTemplate: s = @"QnTemplate"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.QnDynamics: s = @"QnDynamics"; break;
                // Warning and threshold members stand alone, each mapped to its own name.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.BitmapWarning: s = @"BitmapWarning"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DatabaseSuspectDataPage: s = @"DatabaseSuspectDataPage"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.CpuThresholdExceeded: s = @"CpuThresholdExceeded"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.AuditFulltext: s = @"AuditFulltext"; break;
                // From here the members start with "Ddl" and mostly end in "Events". Each is still
                // a single value with a single literal. DdlTableEvents, for example, returns only
                // "DdlTableEvents", and the switch never expands it into CreateTable or the other
                // table cases above.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlEvents: s = @"DdlEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlServerLevelEvents: s = @"DdlServerLevelEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlEndpointEvents: s = @"DdlEndpointEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlDatabaseEvents: s = @"DdlDatabaseEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlServerSecurityEvents: s = @"DdlServerSecurityEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlLoginEvents: s = @"DdlLoginEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlGdrServerEvents: s = @"DdlGdrServerEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlAuthorizationServerEvents: s = @"DdlAuthorizationServerEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlCredentialEvents: s = @"DdlCredentialEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlServiceMasterKeyEvents: s = @"DdlServiceMasterKeyEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlExtendedProcedureEvents: s = @"DdlExtendedProcedureEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlLinkedServerEvents: s = @"DdlLinkedServerEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlLinkedServerLoginEvents: s = @"DdlLinkedServerLoginEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlMessageEvents: s = @"DdlMessageEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlRemoteServerEvents: s = @"DdlRemoteServerEvents"; break;
                // The database-level member is separate from DdlDatabaseEvents further up. Similar
                // names do not merge into one case.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlDatabaseLevelEvents: s = @"DdlDatabaseLevelEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlTableViewEvents: s = @"DdlTableViewEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlTableEvents: s = @"DdlTableEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlViewEvents: s = @"DdlViewEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlIndexEvents: s = @"DdlIndexEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlStatisticsEvents: s = @"DdlStatisticsEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlSynonymEvents: s = @"DdlSynonymEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlFunctionEvents: s = @"DdlFunctionEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlProcedureEvents: s = @"DdlProcedureEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlTriggerEvents: s = @"DdlTriggerEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlEventNotificationEvents: s = @"DdlEventNotificationEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlAssemblyEvents: s = @"DdlAssemblyEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlTypeEvents: s = @"DdlTypeEvents"; break;
                // The security-related Ddl members continue with certificates, users, roles,
                // application roles and schemas, each a separate case.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlDatabaseSecurityEvents: s = @"DdlDatabaseSecurityEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlCertificateEvents: s = @"DdlCertificateEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlUserEvents: s = @"DdlUserEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlRoleEvents: s = @"DdlRoleEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlApplicationRoleEvents: s = @"DdlApplicationRoleEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlSchemaEvents: s = @"DdlSchemaEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlGdrDatabaseEvents: s = @"DdlGdrDatabaseEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlAuthorizationDatabaseEvents: s = @"DdlAuthorizationDatabaseEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlSymmetricKeyEvents: s = @"DdlSymmetricKeyEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlAsymmetricKeyEvents: s = @"DdlAsymmetricKeyEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlCryptoSignatureEvents: s = @"DdlCryptoSignatureEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlMasterKeyEvents: s = @"DdlMasterKeyEvents"; break;
                // "Ssb" is kept as written in both the member and the literal. The five Ddl
                // members after it each map to their own "Events" name.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlSsbEvents: s = @"DdlSsbEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlMessageTypeEvents: s = @"DdlMessageTypeEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlContractEvents: s = @"DdlContractEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlQueueEvents: s = @"DdlQueueEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlServiceEvents: s = @"DdlServiceEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlRouteEvents: s = @"DdlRouteEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlRemoteServiceBindingEvents: s = @"DdlRemoteServiceBindingEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlXmlSchemaCollectionEvents: s = @"DdlXmlSchemaCollectionEvents"; break;
                // The partition group member comes first, then one member each for partition
                // functions and partition schemes. All three are separate cases.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlPartitionEvents: s = @"DdlPartitionEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlPartitionFunctionEvents: s = @"DdlPartitionFunctionEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlPartitionSchemeEvents: s = @"DdlPartitionSchemeEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlDefaultEvents: s = @"DdlDefaultEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlExtendedPropertyEvents: s = @"DdlExtendedPropertyEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlFulltextCatalogEvents: s = @"DdlFulltextCatalogEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlPlanGuideEvents: s = @"DdlPlanGuideEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlRuleEvents: s = @"DdlRuleEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlEventSessionEvents: s = @"DdlEventSessionEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlResourceGovernorEvents: s = @"DdlResourceGovernorEvents"; break;
                // These two members have no "Events" suffix, unlike their neighbours, so their
                // text is "DdlResourcePool" and "DdlWorkloadGroup". The literal always follows the
                // declared name.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlResourcePool: s = @"DdlResourcePool"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlWorkloadGroup: s = @"DdlWorkloadGroup"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlCryptographicProviderEvents: s = @"DdlCryptographicProviderEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlDatabaseEncryptionKeyEvents: s = @"DdlDatabaseEncryptionKeyEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlBrokerPriorityEvents: s = @"DdlBrokerPriorityEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlServerAuditEvents: s = @"DdlServerAuditEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlServerAuditSpecificationEvents: s = @"DdlServerAuditSpecificationEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlDatabaseAuditSpecificationEvents: s = @"DdlDatabaseAuditSpecificationEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlFulltextStoplistEvents: s = @"DdlFulltextStoplistEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlSearchPropertyListEvents: s = @"DdlSearchPropertyListEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlSequenceEvents: s = @"DdlSequenceEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlAvailabilityGroupEvents: s = @"DdlAvailabilityGroupEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.DdlDatabaseAuditEvents: s = @"DdlDatabaseAuditEvents"; break;
                // There are sixteen members with the "Trc" prefix, through TrcQueryNotifications.
                // TrcAllEvents is one value like the rest: it maps to "TrcAllEvents" alone and
                // does not stand for the other cases in the output.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.TrcAllEvents: s = @"TrcAllEvents"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.TrcDatabase: s = @"TrcDatabase"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.TrcErrorsAndWarnings: s = @"TrcErrorsAndWarnings"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.TrcLocks: s = @"TrcLocks"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.TrcObjects: s = @"TrcObjects"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.TrcPerformance: s = @"TrcPerformance"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.TrcSecurityAudit: s = @"TrcSecurityAudit"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.TrcServer: s = @"TrcServer"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.TrcStoredProcedures: s = @"TrcStoredProcedures"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.TrcTsql: s = @"TrcTsql"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.TrcUserConfigurable: s = @"TrcUserConfigurable"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.TrcOledb: s = @"TrcOledb"; break;
                // "FullText" here has a capital T, unlike the "Fulltext" spelling in the DDL and
                // crawl-related members above.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.TrcFullText: s = @"TrcFullText"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.TrcDeprecation: s = @"TrcDeprecation"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.TrcClr: s = @"TrcClr"; break;
                // This is the last explicit case. Any value not matched by a label above goes to
                // the default branch next.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationEvent.TrcQueryNotifications: s = @"TrcQueryNotifications"; break;
                // No exception is raised for a value without a case. A named member comes out as
                // its name, so the default agrees with the explicit cases. A number that no member
                // carries, say (EventNotificationEvent)5000 if none does and the enum is not a
                // flags type, comes out as the digits "5000".
                default: s = v.ToString(); break;
            }
            // The result is either one of the literals above or the ToString text. Neither is
            // null, so callers can use it without a null check.
            return s;
        }
    }
}
