/*
 * Names groups of database object sub-classes, each paired through a System.ComponentModel
 * Description attribute with display text such as "Rule/Default Bindings". The enum only lists the
 * groups and records nothing about which object types fall in each one. Members take implicit
 * values 0 to 16 in declaration order, so inserting a member mid-list renumbers every member after
 * it.
 */
using System;
using System.ComponentModel;

namespace Garvibex.SchemaEngine.Enumerations
{
    [Serializable()]
    public enum DatabaseObjectSubClassGroup
    {
        [Description("Principals and Memberships")]
        PrincipalsAndMemberships,
        [Description("Data Storage Objects")]
        DataStorageObjects,
        [Description("Indexes")]
        Indexes,
        [Description("Full Text Indexing Objects")]
        FullTextIndexingObjects,
        [Description("All SQL Programmable Objects")]
        AllSqlProgrammableObjects,
        [Description("All CLR Programmable Objects")]
        AllClrProgrammableObjects,
        [Description("All Programmable Objects")]
        AllProgrammableObjects,
        /// <summary>
        /// The member name spells out "Or" where the display text uses a slash.
        /// </summary>
        [Description("Rule/Default Bindings")]
        RuleOrDefaultBindings,
        [Description("Constraints")]
        Constraints,
        [Description("Table Child Objects")]
        TableChildObjects,
        [Description("All SQL Functions")]
        AllSqlFunctions,
        [Description("All Functions")]
        AllFunctions,
        [Description("All DML Triggers")]
        AllDmlTriggers,
        [Description("All DDL Triggers")]
        AllDdlTriggers,
        [Description("All Partitioning Objects")]
        AllPartitioningObjects,
        [Description("All Service Broker Objects")]
        AllServiceBrokerObjects,
        [Description("All Assembly Objects")]
        AllAssemblyObjects
    }
}
