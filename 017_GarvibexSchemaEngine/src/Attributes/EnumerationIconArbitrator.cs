/*
 * Maps values of several schema and filter enumerations to Image resources, with one static method
 * per enumeration, each a single switch that returns a property of the Resources class. The
 * methods share no state, do not call one another and need no call order, so any of them can be
 * called on its own. A value that no case matches, including an integer cast to the enum that is
 * outside its declared members, reaches the default branch. Every default branch returns
 * Resources.SysExecutableColumnDependency as a common fallback image. Several methods give one
 * image to more than one member, so an image does not always identify a single value.
 */
using System;
using System.Drawing;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Enumerations.Filtering;
using Garvibex.SchemaEngine.Properties;

namespace Garvibex.SchemaEngine.Attributes
{
	/// <summary>
	///     User-defined enumerations icon arbitration class
	/// </summary>
	/// <remarks>
	///     <para>This class is used to arbitrate any assigned icon for each public enumeration.</para>
	///     <para>
	///         The framework has very limited support for working with enumerations in Visual Studio Forms designer. There
	///         does not appear to be any viable means by which to specify a resource icon declaratively.
	///     </para>
	/// </remarks>
	public static class EnumerationIconArbitrator
	{
		/// <summary>
		///     Gets the icon for database object sub class group.
		/// </summary>
		/// <param name="objectSubClassGroup">The object sub class group.</param>
		public static Image GetIconForDatabaseObjectSubClassGroup(DatabaseObjectSubClassGroup objectSubClassGroup)
		{
			// Seventeen group values each get their own Group-prefixed image, one-to-one. Any
			// group member not listed here, such as one added to DatabaseObjectSubClassGroup
			// later, gets the fallback image and not an error, so a new group needs its own case
			// here to show a distinct icon.
			switch (objectSubClassGroup)
			{
				case DatabaseObjectSubClassGroup.PrincipalsAndMemberships:
					return Resources.GroupPrincipalsAndMemberships;
				case DatabaseObjectSubClassGroup.DataStorageObjects:
					return Resources.GroupDataStorageObjects;
				case DatabaseObjectSubClassGroup.Indexes:
					return Resources.GroupIndexes;
				case DatabaseObjectSubClassGroup.FullTextIndexingObjects:
					return Resources.GroupFullTextIndexingObjects;
				case DatabaseObjectSubClassGroup.AllSqlProgrammableObjects:
					return Resources.GroupAllSQLProgrammableObjects;
				case DatabaseObjectSubClassGroup.AllClrProgrammableObjects:
					return Resources.GroupAllCLRProgrammableObjects;
				case DatabaseObjectSubClassGroup.AllProgrammableObjects:
					return Resources.GroupAllProgrammableObjects;
				case DatabaseObjectSubClassGroup.RuleOrDefaultBindings:
					return Resources.GroupRuleOrDefaultBindings;
				case DatabaseObjectSubClassGroup.Constraints:
					return Resources.GroupConstraints;
				case DatabaseObjectSubClassGroup.TableChildObjects:
					return Resources.GroupTableChildObjects;
				case DatabaseObjectSubClassGroup.AllSqlFunctions:
					return Resources.GroupAllSQLFunctions;
				case DatabaseObjectSubClassGroup.AllFunctions:
					return Resources.GroupAllFunctions;
				case DatabaseObjectSubClassGroup.AllDmlTriggers:
					return Resources.GroupAllDMLTriggers;
				case DatabaseObjectSubClassGroup.AllDdlTriggers:
					return Resources.GroupAllDDLTriggers;
				case DatabaseObjectSubClassGroup.AllPartitioningObjects:
					return Resources.GroupAllPartitioningObjects;
				case DatabaseObjectSubClassGroup.AllServiceBrokerObjects:
					return Resources.GroupAllServiceBrokerObjects;
				case DatabaseObjectSubClassGroup.AllAssemblyObjects:
					return Resources.GroupAllAssemblyObjects;
				// The fallback is the same image that GetIconForScriptGenerationType returns for
				// ScriptGenerationType.None. A caller therefore cannot tell from the returned
				// image whether a value was unmapped or matched a case deliberately.
				default:
					return Resources.SysExecutableColumnDependency;
			}
		}

		/// <summary>
		///     Gets the icon for filter inheritance.
		/// </summary>
		/// <param name="inheritance">The inheritance.</param>
		public static Image GetIconForFilterInheritance(FilterInheritance inheritance)
		{
			// The three inheritance values map one-to-one. For example, FromParentObjectOnly
			// yields InheritanceParentOnly, and an unlisted or cast value falls to the default.
			switch (inheritance)
			{
				case FilterInheritance.None:
					return Resources.InheritanceNone;
				case FilterInheritance.FromParentObjectOnly:
					return Resources.InheritanceParentOnly;
                case FilterInheritance.FromAnyReferencedObject:
					return Resources.InheritanceAnyReferencedObject;
				// This is reached only for values outside None, FromParentObjectOnly and
				// FromAnyReferencedObject.
				default:
					return Resources.SysExecutableColumnDependency;
			}
		}

		/// <summary>
		///     Gets the icon for filter application mode.
		/// </summary>
		/// <param name="mode">The mode.</param>
		public static Image GetIconForFilterApplicationMode(FilterApplicationMode mode)
		{
			// Only two application modes are recognised, include-matching and exclude-matching.
			// Each has its own image, and every other value falls back.
			switch (mode)
			{
				case FilterApplicationMode.IncludeOnlyMatchingObjects:
					return Resources.IncludeMatchingObjects;
				case FilterApplicationMode.ExcludeMatchingObjects:
					return Resources.ExcludeMatchingObjects;
				default:
					return Resources.SysExecutableColumnDependency;
			}
		}

		/// <summary>
		///     Gets the icon for filte mode.
		/// </summary>
		/// <param name="mode">The mode.</param>
		public static Image GetIconForFilterMode(FilterMode mode)
		{
			// The logical modes And, Or and Xor each map to an image of their own. For example,
			// FilterMode.Xor returns Resources.XOR. A combined or cast flag value that equals none
			// of the three falls to the default.
			switch (mode)
			{
				case FilterMode.And:
					return Resources.And;
				case FilterMode.Or:
					return Resources.OR;
				case FilterMode.Xor:
					return Resources.XOR;
				default:
					return Resources.SysExecutableColumnDependency;
			}
		}

		/// <summary>
		///     Gets the icon for filter object type group match type.
		/// </summary>
		/// <param name="objectTypeGroupMatchType">Type of the object type group match.</param>
		public static Image GetIconForFilterObjectTypeGroupMatchType(FilterObjectTypeGroupMatchType objectTypeGroupMatchType)
		{
			// Group match types come as a positive and negated pair, and each side gets its own
			// image.
			switch (objectTypeGroupMatchType)
			{
				case FilterObjectTypeGroupMatchType.BelongsTo:
					return Resources.BelongsTo;
				case FilterObjectTypeGroupMatchType.DoesNotBelongTo:
					return Resources.DoesNotBelongTo;
				default:
					return Resources.SysExecutableColumnDependency;
			}
		}

		/// <summary>
		///     Gets the icon for filter object type match.
		/// </summary>
		/// <param name="objectTypeMatchType">Type of the object type match.</param>
		public static Image GetIconForFilterObjectTypeMatchType(FilterObjectTypeMatchType objectTypeMatchType)
		{
			// The six object-type match kinds each map to a distinct Object-prefixed image. The
			// negated forms, IsNot, IsNotParentedBy and IsNotAndIsNotParentedBy, have images
			// separate from their positive forms.
			switch (objectTypeMatchType)
			{
				case FilterObjectTypeMatchType.Is:
					return Resources.ObjectIs;
				case FilterObjectTypeMatchType.IsNot:
					return Resources.ObjectIsNot;
				case FilterObjectTypeMatchType.IsParentedBy:
					return Resources.ObjectIsParentedBy;
				case FilterObjectTypeMatchType.IsNotParentedBy:
					return Resources.ObjectIsNotParentedBy;
				case FilterObjectTypeMatchType.IsOrIsParentedBy:
					return Resources.ObjectIsOrIsParentedBy;
				case FilterObjectTypeMatchType.IsNotAndIsNotParentedBy:
					return Resources.ObjectIsNotAndIsNotParentedBy;
				default:
					return Resources.SysExecutableColumnDependency;
			}
		}

		/// <summary>
		///     Gets the icon for filter text matchee.
		/// </summary>
		/// <param name="textMatchee">The text matchee.</param>
		public static Image GetIconForFilterTextMatchee(FilterTextMatchee textMatchee)
		{
			// The name and definition matchees, with their parent and either-or variants, map
			// one-to-one onto same-named images. The schema, owner and qualified-name matchees
			// below reuse or rename images instead.
			switch (textMatchee)
			{
				case FilterTextMatchee.ObjectName:
					return Resources.ObjectName;
				case FilterTextMatchee.ParentObjectName:
					return Resources.ParentObjectName;
				case FilterTextMatchee.ObjectNameOrParentObjectName:
					return Resources.ObjectNameOrParentObjectName;
				case FilterTextMatchee.ObjectDefinition:
					return Resources.ObjectDefinition;
				case FilterTextMatchee.ParentObjectDefinition:
					return Resources.ParentObjectDefinition;
				case FilterTextMatchee.ObjectDefinitionOrParentObjectDefinition:
					return Resources.ObjectDefinitionOrParentObjectDefinition;
				// Schema and owner matchees use the SchemaName and OwnerName resources, whose
				// names drop the Object prefix of the enum members.
				case FilterTextMatchee.ObjectSchemaName:
					return Resources.SchemaName;
				case FilterTextMatchee.ObjectOwnerName:
					return Resources.OwnerName;
				// The three qualified-name matchees have no images of their own.
				// ObjectQualifiedName reuses ObjectName, while both ParentObjectQualifiedName and
				// ObjectOrParentObjectQualifiedName reuse ParentObjectName. Replacing either of
				// those two images therefore also changes how these matchees appear.
				case FilterTextMatchee.ObjectQualifiedName:
					return Resources.ObjectName;
				case FilterTextMatchee.ParentObjectQualifiedName:
					return Resources.ParentObjectName;
				case FilterTextMatchee.ObjectOrParentObjectQualifiedName:
					return Resources.ParentObjectName;
				default:
					return Resources.SysExecutableColumnDependency;
			}
		}

		/// <summary>
		///     Gets the icon for filter text match type.
		/// </summary>
		/// <param name="textMatchType">Type of the text match.</param>
		public static Image GetIconForFilterTextMatchType(FilterTextMatchType textMatchType)
		{
			// The ten text match types form five positive and negated pairs: contains, is, begins
			// with, ends with and regular expression. Each member has its own image. The two
			// regular-expression members map to the shorter MatchesRegex and DoesNotMatchRegex
			// resource names.
			switch (textMatchType)
			{
				case FilterTextMatchType.Contains:
					return Resources.Contains;
				case FilterTextMatchType.DoesNotContain:
					return Resources.DoesNotContain;
				case FilterTextMatchType.Is:
					return Resources.Is;
				case FilterTextMatchType.IsNot:
					return Resources.IsNot;
				case FilterTextMatchType.BeginsWith:
					return Resources.BeginsWith;
				case FilterTextMatchType.DoesNotBeginWith:
					return Resources.DoesNotBeginWith;
				case FilterTextMatchType.EndsWith:
					return Resources.EndsWith;
				case FilterTextMatchType.DoesNotEndWith:
					return Resources.DoesNotEndWith;
				case FilterTextMatchType.MatchesRegularExpression:
					return Resources.MatchesRegex;
				case FilterTextMatchType.DoesNotMatchRegularExpression:
					return Resources.DoesNotMatchRegex;
				default:
					return Resources.SysExecutableColumnDependency;
			}
		}

		/// <summary>
		///     Gets the icon for database object sub class.
		/// </summary>
		/// <param name="objectSubClass">The object sub class.</param>
		public static Image GetIconForDatabaseObjectSubClass(DatabaseObjectSubClass objectSubClass)
		{
			// Most sub-classes map to a Sys-prefixed image named after the member, such as Table
			// to SysTable. The exceptions are the CLR members, the Resolved members, the two
			// column key members and the external and security entries near the end. The default
			// branch below covers any sub-class that has no case here.
			switch (objectSubClass)
			{
				case DatabaseObjectSubClass.Database:
					return Resources.SysDatabase;
				case DatabaseObjectSubClass.DatabaseUser:
					return Resources.SysDatabaseUser;
				case DatabaseObjectSubClass.DatabaseRole:
					return Resources.SysDatabaseRole;
				case DatabaseObjectSubClass.ApplicationRole:
					return Resources.SysApplicationRole;
				case DatabaseObjectSubClass.Table:
					return Resources.SysTable;
				case DatabaseObjectSubClass.ExtendedProperty:
					return Resources.SysExtendedProperty;
				// Resource names spell some acronyms in capitals where the enum uses mixed case,
				// for example XmlIndex to SysXMLIndex and DmlTrigger to SysDMLTrigger. Matching on
				// the resource name alone can therefore miss these.
				case DatabaseObjectSubClass.XmlIndex:
					return Resources.SysXMLIndex;
				case DatabaseObjectSubClass.Synonym:
					return Resources.SysSynonym;
				case DatabaseObjectSubClass.Default:
					return Resources.SysDefault;
				case DatabaseObjectSubClass.Rule:
					return Resources.SysRule;
				case DatabaseObjectSubClass.PrimaryKeyConstraint:
					return Resources.SysPrimaryKeyConstraint;
				case DatabaseObjectSubClass.CheckConstraint:
					return Resources.SysCheckConstraint;
				case DatabaseObjectSubClass.UniqueConstraint:
					return Resources.SysUniqueConstraint;
				case DatabaseObjectSubClass.DefaultConstraint:
					return Resources.SysDefaultConstraint;
				case DatabaseObjectSubClass.ForeignKeyConstraint:
					return Resources.SysForeignKeyConstraint;
				case DatabaseObjectSubClass.StoredProcedure:
					return Resources.SysStoredProcedure;
				case DatabaseObjectSubClass.AssemblyStoredProcedure:
					return Resources.SysAssemblyStoredProcedure;
				case DatabaseObjectSubClass.ReplicationFilterProcedure:
					return Resources.SysReplicationFilterProcedure;
				case DatabaseObjectSubClass.View:
					return Resources.SysView;
				case DatabaseObjectSubClass.AggregateFunction:
					return Resources.SysAggregateFunction;
				case DatabaseObjectSubClass.ScalarFunction:
					return Resources.SysScalarFunction;
				case DatabaseObjectSubClass.AssemblyScalarFunction:
					return Resources.SysAssemblyScalarFunction;
				case DatabaseObjectSubClass.AssemblyTableFunction:
					return Resources.SysAssemblyTableFunction;
				case DatabaseObjectSubClass.InlineTableFunction:
					return Resources.SysInlineTableFunction;
				case DatabaseObjectSubClass.TableFunction:
					return Resources.SysTableFunction;
				case DatabaseObjectSubClass.AssemblyDmlTrigger:
					return Resources.SysAssemblyDMLTrigger;
				case DatabaseObjectSubClass.AssemblyDdlTrigger:
					return Resources.SysAssemblyDDLTrigger;
				case DatabaseObjectSubClass.DmlTrigger:
					return Resources.SysDMLTrigger;
				case DatabaseObjectSubClass.DdlTrigger:
					return Resources.SysDDLTrigger;
				case DatabaseObjectSubClass.TypeDefaultBinding:
					return Resources.SysTypeDefaultBinding;
				case DatabaseObjectSubClass.TypeRuleBinding:
					return Resources.SysTypeRuleBinding;
				case DatabaseObjectSubClass.ColumnDefaultBinding:
					return Resources.SysColumnDefaultBinding;
				case DatabaseObjectSubClass.ColumnRuleBinding:
					return Resources.SysColumnRuleBinding;
				case DatabaseObjectSubClass.ServiceQueue:
					return Resources.SysServiceQueue;
				case DatabaseObjectSubClass.Statistics:
					return Resources.SysStatistics;
				case DatabaseObjectSubClass.Index:
					return Resources.SysIndex;
				case DatabaseObjectSubClass.Assembly:
					return Resources.SysAssembly;
				case DatabaseObjectSubClass.AssemblyFile:
					return Resources.SysAssemblyFile;
				case DatabaseObjectSubClass.BrokerPriority:
					return Resources.SysBrokerPriority;
				case DatabaseObjectSubClass.Route:
					return Resources.SysRoute;
				case DatabaseObjectSubClass.RemoteServiceBinding:
					return Resources.SysRemoteServiceBinding;
				case DatabaseObjectSubClass.PlanGuide:
					return Resources.SysPlanGuide;
				case DatabaseObjectSubClass.Permission:
					return Resources.SysPermission;
				case DatabaseObjectSubClass.AssemblyType:
					return Resources.SysAssemblyType;
				case DatabaseObjectSubClass.PartitionFunction:
					return Resources.SysPartitionFunction;
				case DatabaseObjectSubClass.PartitionScheme:
					return Resources.SysPartitionScheme;
				case DatabaseObjectSubClass.FullTextCatalog:
					return Resources.SysFullTextCatalog;
				case DatabaseObjectSubClass.FullTextIndex:
					return Resources.SysFullTextIndex;
				case DatabaseObjectSubClass.FullTextStopList:
					return Resources.SysFullTextStopList;
				case DatabaseObjectSubClass.FullTextPropertyList:
					return Resources.SysFullTextPropertyList;
				case DatabaseObjectSubClass.DatabaseProperty:
					return Resources.SysDatabaseProperty;
				case DatabaseObjectSubClass.AsymmetricKey:
					return Resources.SysAsymmetricKey;
				case DatabaseObjectSubClass.Certificate:
					return Resources.SysCertificate;
				case DatabaseObjectSubClass.SymmetricKey:
					return Resources.SysSymmetricKey;
				case DatabaseObjectSubClass.EventNotification:
					return Resources.SysEventNotification;
				case DatabaseObjectSubClass.ServiceMessageType:
					return Resources.SysServiceMessageType;
				case DatabaseObjectSubClass.Service:
					return Resources.SysService;
				case DatabaseObjectSubClass.ServiceContract:
					return Resources.SysServiceContract;
				case DatabaseObjectSubClass.SpatialIndex:
					return Resources.SysSpatialIndex;
				case DatabaseObjectSubClass.XmlSchemaCollection:
					return Resources.SysXMLSchemaCollection;
				case DatabaseObjectSubClass.Column:
					return Resources.SysColumn;
				case DatabaseObjectSubClass.Parameter:
					return Resources.SysParameter;
				case DatabaseObjectSubClass.FileGroup:
					return Resources.SysFileGroup;
				case DatabaseObjectSubClass.Type:
					return Resources.SysType;
				case DatabaseObjectSubClass.Schema:
					return Resources.SysSchema;
				case DatabaseObjectSubClass.RoleMember:
					return Resources.SysRoleMember;
				case DatabaseObjectSubClass.ExecutableDependency:
					return Resources.SysExecutableDependency;
				case DatabaseObjectSubClass.ExecutableXmlCollectionDependency:
					return Resources.SysExecutableXMLCollectionDependency;
				case DatabaseObjectSubClass.DatabaseEntry:
					return Resources.SysDatabaseEntry;
				case DatabaseObjectSubClass.LinkedServer:
					return Resources.SysLinkedServer;
				case DatabaseObjectSubClass.Collation:
					return Resources.SysCollation;
				case DatabaseObjectSubClass.ServerPrincipal:
					return Resources.SysServerPrincipal;
				case DatabaseObjectSubClass.SystemProcedureParameter:
					return Resources.SysSystemProcedureParameter;
				case DatabaseObjectSubClass.SystemStoredProcedure:
					return Resources.SysSystemStoredProcedure;
				case DatabaseObjectSubClass.UserSystemProcedureParameter:
					return Resources.SysUserSystemProcedureParameter;
				case DatabaseObjectSubClass.UserSystemStoredProcedure:
					return Resources.SysUserSystemStoredProcedure;
				// The four CLR members use CLR-prefixed images without the Sys prefix.
				// ClrTypeMethod and ClrClassMethod get different images, CLRMethod and
				// CLRClassMethod.
				case DatabaseObjectSubClass.ClrTypeMethod:
					return Resources.CLRMethod;
				case DatabaseObjectSubClass.ClrTypeProperty:
					return Resources.CLRProperty;
				case DatabaseObjectSubClass.ClrClass:
					return Resources.CLRClass;
				case DatabaseObjectSubClass.ClrClassMethod:
					return Resources.CLRClassMethod;
				// Each Resolved member maps to the Synonym variant of its base object's image. For
				// example, ResolvedTable gives SysTableSynonym while Table gives SysTable, which
				// keeps a resolved object visually distinct from the object it resolves to.
				case DatabaseObjectSubClass.ResolvedAggregateFunction:
					return Resources.SysAggregateFunctionSynonym;
				case DatabaseObjectSubClass.ResolvedAssemblyScalarFunction:
					return Resources.SysAssemblyScalarFunctionSynonym;
				case DatabaseObjectSubClass.ResolvedAssemblyStoredProcedure:
					return Resources.SysAssemblyStoredProcedureSynonym;
				case DatabaseObjectSubClass.ResolvedAssemblyTableFunction:
					return Resources.SysAssemblyTableFunctionSynonym;
				case DatabaseObjectSubClass.ResolvedInlineTableFunction:
					return Resources.SysInlineTableFunctionSynonym;
				case DatabaseObjectSubClass.ResolvedReplicationFilterProcedure:
					return Resources.SysReplicationFilterProcedureSynonym;
				case DatabaseObjectSubClass.ResolvedScalarFunction:
					return Resources.SysScalarFunctionSynonym;
				case DatabaseObjectSubClass.ResolvedStoredProcedure:
					return Resources.SysStoredProcedureSynonym;
				case DatabaseObjectSubClass.ResolvedTable:
					return Resources.SysTableSynonym;
				case DatabaseObjectSubClass.ResolvedTableFunction:
					return Resources.SysTableFunctionSynonym;
				case DatabaseObjectSubClass.ResolvedView:
					return Resources.SysViewSynonym;
				case DatabaseObjectSubClass.Sequence:
					return Resources.SysSequence;
				// Both column key kinds share the single ColumnSecurity image, so the encryption
				// key and master key cannot be told apart by icon.
				case DatabaseObjectSubClass.ColumnEncryptionKey:
					return Resources.ColumnSecurity;
				case DatabaseObjectSubClass.ColumnMasterKey:
					return Resources.ColumnSecurity;
				case DatabaseObjectSubClass.Credential:
					return Resources.SysCredential;
				// The external objects and SecurityPolicy use resources without the Sys prefix.
				// RemoteDatabase maps to the differently named RemoteArchiveDatabase resource.
				case DatabaseObjectSubClass.ExternalDataSource:
					return Resources.ExternalDataSource;
				case DatabaseObjectSubClass.ExternalFileFormat:
					return Resources.ExternalFileFormat;
				case DatabaseObjectSubClass.ExternalTable:
					return Resources.ExternalTable;
				case DatabaseObjectSubClass.RemoteDatabase:
					return Resources.RemoteArchiveDatabase;
				case DatabaseObjectSubClass.SecurityPolicy:
					return Resources.SecurityPolicy;
				default:
					return Resources.SysExecutableColumnDependency;
			}
		}

		/// <summary>
		///     Gets the icon for script generation type.
		/// </summary>
		/// <param name="generationType">Type of the generation.</param>
		public static Image GetIconForScriptGenerationType(ScriptGenerationType generationType)
		{
			// Several generation types share an image. Cases are stacked where two members take
			// the same branch, while other shared images are repeated in separate cases. The
			// result is that the icon groups operations by kind rather than identifying each type.
			switch (generationType)
			{
				// None is matched explicitly but returns the same fallback image as the default
				// branch. Removing this case would not change the result for None.
				case ScriptGenerationType.None:
					return Resources.SysExecutableColumnDependency;
				// Drop and DropPostCreate fall through to one return, since C# lets empty case
				// labels stack. Both show Drop16.
				case ScriptGenerationType.Drop:
				case ScriptGenerationType.DropPostCreate:
					return Resources.Drop16;
				case ScriptGenerationType.Alter:
					return Resources.Alter16;
				// Create and CreatePostRestore share Add16 through stacked labels, the same way
				// the drop pair does.
				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:
					return Resources.Add16;
				// AlterAuthorization, AlterAuthorizationPreDrop and ChangeUserLogin all return
				// AlterAuth16, each from its own case. Changing that resource therefore affects
				// all three.
				case ScriptGenerationType.AlterAuthorization:
					return Resources.AlterAuth16;
				// Rename shows the same Alter16 image as Alter.
				case ScriptGenerationType.Rename:
					return Resources.Alter16;
				case ScriptGenerationType.AlterAuthorizationPreDrop:
					return Resources.AlterAuth16;
				// TransferSchema has its own AlterSchema16 image, and FullTextCatalogRebuild below
				// uses Rebuild, which has no size suffix.
				case ScriptGenerationType.TransferSchema:
					return Resources.AlterSchema16;
				case ScriptGenerationType.ChangeUserLogin:
					return Resources.AlterAuth16;
				case ScriptGenerationType.FullTextCatalogRebuild:
					return Resources.Rebuild;
				// Store and restore come in pairs, with the ClrTypeAlter variants stacked onto the
				// plain ones. TableStoreForClrTypeAlter therefore looks the same as TableStore,
				// and the two restore types share TableRestore16.
				case ScriptGenerationType.TableStore:
				case ScriptGenerationType.TableStoreForClrTypeAlter:
					return Resources.TableStore16;
				case ScriptGenerationType.TableRestore:
				case ScriptGenerationType.TableRestoreForClrTypeAlter:
					return Resources.TableRestore16;
				// Removing and adding an XML schema collection each have their own image.
				case ScriptGenerationType.RemoveXmlSchemaCollection:
					return Resources.RemoveXMLSchemaCollection;
				case ScriptGenerationType.AddXmlSchemaCollection:
					return Resources.AddXMLSchemaCollection;
				// Foreign key and DML trigger disable and enable steps for restore each have a
				// distinct image, four images for four types.
				case ScriptGenerationType.DisableForeignKeysForRestore:
					return Resources.DisableForeignKey16;
				case ScriptGenerationType.EnableForeignKeysForRestore:
					return Resources.EnableForeignKey16;
				case ScriptGenerationType.DisableDmlTriggersForRestore:
					return Resources.DisableTrigger16;
				case ScriptGenerationType.EnableDmlTriggersForRestore:
					return Resources.EnableTrigger16;
				// Reached for any generation type not listed above. It returns the same image as
				// None.
				default:
					return Resources.SysExecutableColumnDependency;
			}
		}
	}
}
