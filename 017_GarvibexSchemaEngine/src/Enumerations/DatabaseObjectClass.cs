/*
 * Classes of database object, each tagged with the permission prefix that GetPermissionPrefix
 * returns for it; an empty prefix means the class has none. Values up to 31 are numbered with
 * gaps. The classes from ExtendedProperty on start at 100000000, so they stay clear of that low
 * range. A number with no member, such as 8 or 28, has no field to look up, so the helper cannot
 * read a prefix for it.
 */
using System;
using Garvibex.SchemaEngine.Attributes;

namespace Garvibex.SchemaEngine.Enumerations
{
    [Serializable]
    public enum DatabaseObjectClass
    {
        /// <summary>
        /// None is -1, below Database at 0, so default(DatabaseObjectClass) is Database, not None.
        /// </summary>
        [PermissionPrefix("")] None = -1,                                        
        [PermissionPrefix("")] Database = 0,                                      
        [PermissionPrefix("OBJECT")] ObjectOrColumn = 1,
        [PermissionPrefix("")] Parameter = 2,
        [PermissionPrefix("SCHEMA")] Schema = 3,
        [PermissionPrefix("")] DatabasePrincipal = 4,
        [PermissionPrefix("ASSEMBLY")] Assembly = 5,
        [PermissionPrefix("TYPE")] Type = 6,
        [PermissionPrefix("")] Index = 7,                                               
        /// <summary>
        /// A prefix may span several words; XmlSchemaCollection yields "XML SCHEMA COLLECTION"
        /// unchanged.
        /// </summary>
        [PermissionPrefix("XML SCHEMA COLLECTION")] XmlSchemaCollection = 10,
        [PermissionPrefix("MESSAGE TYPE")] MessageType = 15,
        /// <summary>
        /// The prefix need not match the member name: ServiceContract yields "CONTRACT".
        /// </summary>
        [PermissionPrefix("CONTRACT")] ServiceContract = 16,
        [PermissionPrefix("SERVICE")] Service = 17,
        [PermissionPrefix("REMOTE SERVICE BINDING")] RemoteServiceBinding = 18,
        [PermissionPrefix("ROUTE")] Route = 19,
        [PermissionPrefix("")] DataSpace = 20,  
        [PermissionPrefix("")] PartitionFunction = 21,           
        [PermissionPrefix("")] DatabaseFile = 22,                
        [PermissionPrefix("FULLTEXT CATALOG")] FullTextCatalog = 23,
        [PermissionPrefix("SYMMETRIC KEY")] SymmetricKey = 24,
        [PermissionPrefix("CERTIFICATE")] Certificate = 25,
        [PermissionPrefix("ASYMMETRIC KEY")] AsymmetricKey = 26,
        [PermissionPrefix("")] PlanGuide = 27,
        [PermissionPrefix("FULLTEXT STOPLIST")] FullTextStopList = 29,
        /// <summary>
        /// FullTextPropertyList yields "SEARCH PROPERTY LIST", not a text built from its name.
        /// </summary>
        [PermissionPrefix("SEARCH PROPERTY LIST")] FullTextPropertyList = 31,
        /// <summary>
        /// From here on the values start at 100000000, and every prefix is empty.
        /// </summary>
        [PermissionPrefix("")] ExtendedProperty = 100000000,     
        [PermissionPrefix("")] Permission = 100000001,           
        [PermissionPrefix("")] Credential = 100000003,           
        [PermissionPrefix("")] TypeBinding = 100000005,          
        [PermissionPrefix("")] ColumnBinding = 100000006,
        [PermissionPrefix("")] RoleMember = 100000007,
        [PermissionPrefix("")] SqlServer2000ModuleDefinition = 100000008,  
        [PermissionPrefix("")] ServiceContractUsage = 100000009,    
        [PermissionPrefix("")] FullTextIndex = 100000010,
        [PermissionPrefix("")] Dependency = 100000012,                        
        [PermissionPrefix("")] ColumnDependency = 100000013,                     
        [PermissionPrefix("")] BrokerPriority = 100000014,                       
        [PermissionPrefix("")] AssemblyFile = 100000015,                         
        [PermissionPrefix("")] ExternalDataSource = 100000016,                   
        [PermissionPrefix("")] ExternalFileFormat = 100000017,                   
        [PermissionPrefix("")] ExternalTable = 100000018,   
        [PermissionPrefix("")] RemoteDatabase = 100000019,   
        [PermissionPrefix("")] SecurityPolicy = 100000020, 
        [PermissionPrefix("")] ColumnEncryptionKey = 100000021, 
        [PermissionPrefix("")] ColumnMasterKey = 100000022
    }
}
