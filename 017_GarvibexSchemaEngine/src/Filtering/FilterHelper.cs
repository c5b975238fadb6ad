/*
 * Answers two questions about kinds of database objects, using fixed switch tables over
 * enumeration values: whether a subclass belongs to a named group (BelongsTo), and whether one
 * subclass can sit directly under another (IsParentedBy). Both are extension methods on the
 * subclass enumeration, so calls read as subclass.BelongsTo(group) or child.IsParentedBy(parent).
 * Neither method reads or writes shared state, so they can be called in any order and from any
 * thread. A subclass can be in several groups and can accept several parents. Any group or parent
 * value that has no case falls through to false rather than throwing.
 */
using System;

namespace Garvibex.SchemaEngine.Filtering
{
    /// <summary>
    /// Static holder for the two lookup extension methods; it has no fields, and every answer comes
    /// straight from the case lists below, so changing a grouping or a parent rule means editing
    /// those lists directly.
    /// </summary>
    internal static class FilterHelper
    {

        /// <summary>
        /// Returns true when objectSubClass is one of the values listed under objectSubClassGroup.
        /// The switch picks the group, and that case returns the OR of equality tests against its
        /// fixed members. Groups overlap on purpose in the data: for example View returns true for
        /// DataStorageObjects, AllSqlProgrammableObjects and AllProgrammableObjects, and
        /// ScalarFunction returns true for AllSqlProgrammableObjects, AllProgrammableObjects,
        /// AllSqlFunctions and AllFunctions.
        /// </summary>
        internal static bool BelongsTo(this Enumerations.DatabaseObjectSubClass objectSubClass, Enumerations.DatabaseObjectSubClassGroup objectSubClassGroup)
        {
            // The switch is keyed on the group and not on the subclass, so adding a new subclass
            // to the model means finding every group case it should appear in and adding it to
            // each one by hand.
            switch (objectSubClassGroup)
            {
                // Four principal kinds: the two role kinds, database users, and role memberships.
                case Enumerations.DatabaseObjectSubClassGroup.PrincipalsAndMemberships:
                        return objectSubClass == Enumerations.DatabaseObjectSubClass.ApplicationRole
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.DatabaseRole
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.DatabaseUser
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.RoleMember;

                // Only Table and View count as data storage here, and View is also listed in both
                // programmable-object groups below.
                case Enumerations.DatabaseObjectSubClassGroup.DataStorageObjects:
                        return objectSubClass == Enumerations.DatabaseObjectSubClass.Table
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.View;

                // Full-text group of four: catalog, index, stop list and property list.
                // FullTextIndex appears only here among the groups, not under Indexes.
                case Enumerations.DatabaseObjectSubClassGroup.FullTextIndexingObjects:
                        return objectSubClass == Enumerations.DatabaseObjectSubClass.FullTextCatalog
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.FullTextIndex
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.FullTextPropertyList
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.FullTextStopList;

                // Three relational index kinds. FullTextIndex is not included, so a caller
                // filtering on Indexes will not match full-text indexes.
                case Enumerations.DatabaseObjectSubClassGroup.Indexes:
                        return objectSubClass == Enumerations.DatabaseObjectSubClass.XmlIndex
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.Index
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.SpatialIndex;

                // Eight T-SQL programmable kinds, including View and both DML and DDL triggers.
                // None of the assembly-backed variants are in this list; those are in the next
                // case.
                case Enumerations.DatabaseObjectSubClassGroup.AllSqlProgrammableObjects:
                        return objectSubClass == Enumerations.DatabaseObjectSubClass.StoredProcedure
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.ReplicationFilterProcedure
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.View
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.ScalarFunction
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.InlineTableFunction
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.TableFunction
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.DmlTrigger
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.DdlTrigger;

                // Six CLR (assembly-backed) programmable kinds. AggregateFunction is listed here
                // and has no T-SQL counterpart in the previous case.
                case Enumerations.DatabaseObjectSubClassGroup.AllClrProgrammableObjects:
                        return objectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyStoredProcedure
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.AggregateFunction
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyScalarFunction
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyTableFunction
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyDmlTrigger
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyDdlTrigger;

                // Exactly the union of the previous two cases (8 T-SQL plus 6 CLR gives 14
                // members, with no overlap). The list is written out separately and does not call
                // the other cases, so adding a member to either sublist needs the same addition
                // here to keep it the union.
                case Enumerations.DatabaseObjectSubClassGroup.AllProgrammableObjects:
                        return objectSubClass == Enumerations.DatabaseObjectSubClass.StoredProcedure
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyStoredProcedure
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.ReplicationFilterProcedure
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.View
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.AggregateFunction
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.ScalarFunction
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyScalarFunction
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyTableFunction
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.InlineTableFunction
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.TableFunction
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyDmlTrigger
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyDdlTrigger
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.DmlTrigger
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.DdlTrigger;

                // Four binding kinds, made of type and column bindings for both defaults and
                // rules. The Default and Rule objects themselves are not members; they are parents
                // of these bindings in IsParentedBy.
                case Enumerations.DatabaseObjectSubClassGroup.RuleOrDefaultBindings:
                        return objectSubClass == Enumerations.DatabaseObjectSubClass.TypeDefaultBinding
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.TypeRuleBinding
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.ColumnDefaultBinding
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.ColumnRuleBinding;

                // The five constraint kinds. They are also members of TableChildObjects below, and
                // the IsParentedBy cases for Table and Schema accept all five as children.
                case Enumerations.DatabaseObjectSubClassGroup.Constraints:
                        return objectSubClass == Enumerations.DatabaseObjectSubClass.PrimaryKeyConstraint
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.CheckConstraint
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.UniqueConstraint
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.DefaultConstraint
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.ForeignKeyConstraint;

                // Twelve kinds that sit under a table: the five constraints, relational and
                // spatial and XML indexes, both DML trigger kinds, statistics and columns.
                // FullTextIndex is not in this list, although IsParentedBy accepts it under Table.
                // So the two methods give different answers for that one kind.
                case Enumerations.DatabaseObjectSubClassGroup.TableChildObjects:
                        return objectSubClass == Enumerations.DatabaseObjectSubClass.XmlIndex
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.PrimaryKeyConstraint
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.CheckConstraint
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.UniqueConstraint
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.DefaultConstraint
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.ForeignKeyConstraint
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyDmlTrigger
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.DmlTrigger
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.Index
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.SpatialIndex
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.Statistics
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.Column;

                // Three T-SQL function kinds; the CLR function kinds are left to AllFunctions.
                case Enumerations.DatabaseObjectSubClassGroup.AllSqlFunctions:
                        return objectSubClass == Enumerations.DatabaseObjectSubClass.ScalarFunction
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.InlineTableFunction
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.TableFunction;

                // Six function kinds: the three T-SQL ones from AllSqlFunctions plus
                // AggregateFunction, AssemblyScalarFunction and AssemblyTableFunction. As in
                // AllProgrammableObjects, the members are written out rather than derived from the
                // other cases.
                case Enumerations.DatabaseObjectSubClassGroup.AllFunctions:
                        return objectSubClass == Enumerations.DatabaseObjectSubClass.AggregateFunction
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.ScalarFunction
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyScalarFunction
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyTableFunction
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.InlineTableFunction
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.TableFunction;

                // DML triggers in both forms, T-SQL and assembly-backed.
                case Enumerations.DatabaseObjectSubClassGroup.AllDmlTriggers:
                        return objectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyDmlTrigger
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.DmlTrigger;

                // DDL triggers in both forms, T-SQL and assembly-backed.
                case Enumerations.DatabaseObjectSubClassGroup.AllDdlTriggers:
                        return objectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyDdlTrigger
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.DdlTrigger;

                // Partition function and scheme. IsParentedBy links them as parent and child.
                case Enumerations.DatabaseObjectSubClassGroup.AllPartitioningObjects:
                        return objectSubClass == Enumerations.DatabaseObjectSubClass.PartitionFunction
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.PartitionScheme;

                // Five Service Broker kinds. EventNotification is grouped here and appears in no
                // other group.
                case Enumerations.DatabaseObjectSubClassGroup.AllServiceBrokerObjects:
                        return objectSubClass == Enumerations.DatabaseObjectSubClass.EventNotification
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.ServiceMessageType
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.Service
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.ServiceQueue
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.ServiceContract;

                // Eight members: the six CLR programmable kinds from AllClrProgrammableObjects,
                // plus Assembly itself and AssemblyType. Assembly is the only member here that is
                // not also accepted as a child of Assembly in IsParentedBy.
                case Enumerations.DatabaseObjectSubClassGroup.AllAssemblyObjects:
                        return objectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyStoredProcedure
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.AggregateFunction
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyScalarFunction
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyTableFunction
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyDmlTrigger
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyDdlTrigger
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.Assembly
                                || objectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyType;

                // Any group value without a case, including an integer cast to the enum that
                // matches no named member, yields false. No exception is thrown, so an unhandled
                // group simply matches nothing.
                default:
                        return false;
            }
        }

        /// <summary>
        /// Returns true when childObjectSubClass may appear directly under parentObjectSubClass.
        /// The switch picks the parent, and that case ORs equality tests against its allowed
        /// children. The relation only covers direct parents and is not transitive. For example,
        /// FullTextStopList.IsParentedBy(FullTextIndex) and FullTextIndex.IsParentedBy(Table) are
        /// both true, but FullTextStopList.IsParentedBy(Table) is false. A child may have several
        /// parents: CheckConstraint is accepted under Table, Column and Schema.
        /// </summary>
        internal static bool IsParentedBy(this Enumerations.DatabaseObjectSubClass childObjectSubClass, Enumerations.DatabaseObjectSubClass parentObjectSubClass)
        {
            // Keyed on the parent, so giving a kind a new possible parent means adding it to that
            // parent's list. Adding a new parent kind means adding a case here, and removing it
            // from the leaf list below.
            switch (parentObjectSubClass)
            {
                // Thirteen table children: the five constraints, four index kinds including
                // FullTextIndex, two DML trigger kinds, statistics and columns.
                case Enumerations.DatabaseObjectSubClass.Table:

                        return childObjectSubClass == Enumerations.DatabaseObjectSubClass.XmlIndex
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.PrimaryKeyConstraint
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.CheckConstraint
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.UniqueConstraint
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.DefaultConstraint
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.ForeignKeyConstraint
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyDmlTrigger
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.DmlTrigger
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.Index
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.FullTextIndex
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.Statistics
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.SpatialIndex
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.Column;

                // A Default object is parent only to the two default bindings, one on a type and
                // one on a column.
                case Enumerations.DatabaseObjectSubClass.Default:

                        return childObjectSubClass == Enumerations.DatabaseObjectSubClass.TypeDefaultBinding
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.ColumnDefaultBinding;

                // Mirrors the Default case: a Rule is parent only to the type and column rule
                // bindings.
                case Enumerations.DatabaseObjectSubClass.Rule:

                        return childObjectSubClass == Enumerations.DatabaseObjectSubClass.TypeRuleBinding
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.ColumnRuleBinding;

                // Six view children, a subset of the table's list. It has indexes, triggers and
                // statistics, but no columns, constraints or FullTextIndex.
                case Enumerations.DatabaseObjectSubClass.View:

                        return childObjectSubClass == Enumerations.DatabaseObjectSubClass.XmlIndex
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyDmlTrigger
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.DmlTrigger
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.Index
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.SpatialIndex
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.Statistics;

                // Seven assembly children, the members of AllAssemblyObjects apart from Assembly
                // itself. So an assembly is never accepted as its own child.
                case Enumerations.DatabaseObjectSubClass.Assembly:

                        return childObjectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyStoredProcedure
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.AggregateFunction
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyScalarFunction
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyTableFunction
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyDmlTrigger
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyDdlTrigger
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyType;

                // A partition function has only partition schemes as children. PartitionScheme is
                // listed among the leaf kinds below, so it has no children of its own.
                case Enumerations.DatabaseObjectSubClass.PartitionFunction:

                        return childObjectSubClass == Enumerations.DatabaseObjectSubClass.PartitionScheme;

                // A full-text catalog parents only full-text indexes.
                case Enumerations.DatabaseObjectSubClass.FullTextCatalog:

                        return childObjectSubClass == Enumerations.DatabaseObjectSubClass.FullTextIndex;

                // FullTextIndex is both a child (of Table and FullTextCatalog) and a parent,
                // holding stop lists and property lists. This makes the only three-level chain in
                // these tables that runs through a child of Table.
                case Enumerations.DatabaseObjectSubClass.FullTextIndex:

                        return childObjectSubClass == Enumerations.DatabaseObjectSubClass.FullTextStopList
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.FullTextPropertyList;

                // A queue parents services and event notifications. Service is also accepted under
                // ServiceContract below, so a service can have two kinds of parent.
                case Enumerations.DatabaseObjectSubClass.ServiceQueue:

                        return childObjectSubClass == Enumerations.DatabaseObjectSubClass.Service
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.EventNotification;

                // A contract parents only services.
                case Enumerations.DatabaseObjectSubClass.ServiceContract:

                        return childObjectSubClass == Enumerations.DatabaseObjectSubClass.Service;

                // Column is both a child of Table and the parent of check and default constraints.
                // Those two constraints are therefore accepted under Table, Column and Schema
                // alike.
                case Enumerations.DatabaseObjectSubClass.Column:

                        return childObjectSubClass == Enumerations.DatabaseObjectSubClass.CheckConstraint
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.DefaultConstraint;

                // Five kinds that a filegroup can hold: tables, three relational index kinds, and
                // full-text catalogs.
                case Enumerations.DatabaseObjectSubClass.FileGroup:

                        return childObjectSubClass == Enumerations.DatabaseObjectSubClass.Table
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.XmlIndex
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.Index
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.FullTextCatalog
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.SpatialIndex;

                // Twenty-five schema-scoped kinds. These include both constraint and trigger forms
                // that are also table children, and Default and Rule, which are parents in their
                // own right. DdlTrigger and AssemblyDdlTrigger are not listed, so neither is
                // accepted under a schema.
                case Enumerations.DatabaseObjectSubClass.Schema:

                        return childObjectSubClass == Enumerations.DatabaseObjectSubClass.Table
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.Synonym
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.Default
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.Rule
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.PrimaryKeyConstraint
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.CheckConstraint
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.UniqueConstraint
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.DefaultConstraint
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.ForeignKeyConstraint
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.StoredProcedure
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyStoredProcedure
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.ReplicationFilterProcedure
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.View
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.Sequence
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.AggregateFunction
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.ScalarFunction
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyScalarFunction
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyTableFunction
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.InlineTableFunction
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.TableFunction
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyDmlTrigger
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.DmlTrigger
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.AssemblyType
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.XmlSchemaCollection
                                || childObjectSubClass == Enumerations.DatabaseObjectSubClass.Type;

                // These kinds are known to have no children and return false, which is the same
                // result as default. Because C# rejects a duplicate case label, a kind listed here
                // must be removed from this list before it can be given its own case with
                // children.
                case Enumerations.DatabaseObjectSubClass.AsymmetricKey:
                case Enumerations.DatabaseObjectSubClass.Certificate:
                case Enumerations.DatabaseObjectSubClass.Credential:
                case Enumerations.DatabaseObjectSubClass.SymmetricKey:
                case Enumerations.DatabaseObjectSubClass.DatabaseUser:
                case Enumerations.DatabaseObjectSubClass.DatabaseRole:
                case Enumerations.DatabaseObjectSubClass.ApplicationRole:
                case Enumerations.DatabaseObjectSubClass.RoleMember:
                case Enumerations.DatabaseObjectSubClass.PartitionScheme:
                case Enumerations.DatabaseObjectSubClass.XmlSchemaCollection:
                case Enumerations.DatabaseObjectSubClass.Type:
                case Enumerations.DatabaseObjectSubClass.AssemblyType:
                case Enumerations.DatabaseObjectSubClass.TypeDefaultBinding:
                case Enumerations.DatabaseObjectSubClass.TypeRuleBinding:
                case Enumerations.DatabaseObjectSubClass.Sequence:
                case Enumerations.DatabaseObjectSubClass.ColumnDefaultBinding:
                case Enumerations.DatabaseObjectSubClass.ColumnRuleBinding:
                case Enumerations.DatabaseObjectSubClass.Synonym:
                case Enumerations.DatabaseObjectSubClass.ServiceMessageType:
                case Enumerations.DatabaseObjectSubClass.Service:
                case Enumerations.DatabaseObjectSubClass.PrimaryKeyConstraint:
                case Enumerations.DatabaseObjectSubClass.UniqueConstraint:
                case Enumerations.DatabaseObjectSubClass.Index:
                case Enumerations.DatabaseObjectSubClass.ForeignKeyConstraint:
                case Enumerations.DatabaseObjectSubClass.XmlIndex:
                case Enumerations.DatabaseObjectSubClass.SpatialIndex:
                case Enumerations.DatabaseObjectSubClass.Statistics:
                case Enumerations.DatabaseObjectSubClass.FullTextStopList:
                case Enumerations.DatabaseObjectSubClass.FullTextPropertyList:
                case Enumerations.DatabaseObjectSubClass.AssemblyStoredProcedure:
                case Enumerations.DatabaseObjectSubClass.AggregateFunction:
                case Enumerations.DatabaseObjectSubClass.AssemblyScalarFunction:
                case Enumerations.DatabaseObjectSubClass.AssemblyTableFunction:
                case Enumerations.DatabaseObjectSubClass.AssemblyDmlTrigger:
                case Enumerations.DatabaseObjectSubClass.AssemblyDdlTrigger:
                case Enumerations.DatabaseObjectSubClass.CheckConstraint:
                case Enumerations.DatabaseObjectSubClass.DefaultConstraint:
                case Enumerations.DatabaseObjectSubClass.StoredProcedure:
                case Enumerations.DatabaseObjectSubClass.ReplicationFilterProcedure:
                case Enumerations.DatabaseObjectSubClass.ScalarFunction:
                case Enumerations.DatabaseObjectSubClass.InlineTableFunction:
                case Enumerations.DatabaseObjectSubClass.TableFunction:
                case Enumerations.DatabaseObjectSubClass.DmlTrigger:
                case Enumerations.DatabaseObjectSubClass.DdlTrigger:
                case Enumerations.DatabaseObjectSubClass.EventNotification:
                case Enumerations.DatabaseObjectSubClass.ExtendedProperty:
                case Enumerations.DatabaseObjectSubClass.Permission:
                case Enumerations.DatabaseObjectSubClass.Parameter:
                        return false;

    

                // Catches every parent value not named above. This includes any enum member
                // missing from both the parent cases and the leaf list, and any out-of-range cast
                // value. Such a parent accepts no children.
                default:
                    return false;
            }
        }





    }
}
