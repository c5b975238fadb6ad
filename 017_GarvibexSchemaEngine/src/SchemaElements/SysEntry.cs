#region

using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.SchemaElements.Concrete;
using GarbeNix.Common.Sql;

#endregion

namespace Garvibex.SchemaEngine.SchemaElements
{
	/// <summary>
	/// Base class for all database schema elements.
	/// </summary>
	[XmlInclude(typeof(SysComment))]
	[XmlInclude(typeof(SysDatabase))]
	[XmlInclude(typeof(SysDatabaseEntry))]
	[XmlInclude(typeof(SysDatabaseProperty))]
	[XmlInclude(typeof(SysSequence))]
	[XmlInclude(typeof(SysFullTextPropertyList))]
	[XmlInclude(typeof(SysFullTextPropertyListEntry))]
	[XmlInclude(typeof(SysCollation))]
	[XmlInclude(typeof(SysLinkedServer))]
	[XmlInclude(typeof(SysServerPrincipal))]
	[XmlInclude(typeof(SysSystemStoredProcedure))]
	[XmlInclude(typeof(SysUserSystemStoredProcedure))]
	[XmlInclude(typeof(SysSystemProcedureParameter))]
	[XmlInclude(typeof(SysUserSystemProcedureParameter))]
	[XmlInclude(typeof(SysDatabaseUser))]
	[XmlInclude(typeof(SysDatabaseRole))]
	[XmlInclude(typeof(SysApplicationRole))]
	[XmlInclude(typeof(SysTable))]
	[XmlInclude(typeof(SysExtendedProperty))]
	[XmlInclude(typeof(SysXmlIndex))]
	[XmlInclude(typeof(SysSynonym))]
	[XmlInclude(typeof(SysDefault))]
	[XmlInclude(typeof(SysRule))]
	[XmlInclude(typeof(SysPrimaryKeyConstraint))]
	[XmlInclude(typeof(SysPrimaryKeyConstraintColumn))]
	[XmlInclude(typeof(SysCheckConstraint))]
	[XmlInclude(typeof(SysUniqueConstraint))]
	[XmlInclude(typeof(SysUniqueConstraintColumn))]
	[XmlInclude(typeof(SysDefaultConstraint))]
	[XmlInclude(typeof(SysForeignKeyConstraint))]
	[XmlInclude(typeof(SysForeignKeyConstraintColumn))]
	[XmlInclude(typeof(SysStoredProcedure))]
	[XmlInclude(typeof(SysAssemblyStoredProcedure))]
	[XmlInclude(typeof(SysReplicationFilterProcedure))]
	[XmlInclude(typeof(SysView))]
	[XmlInclude(typeof(SysAggregateFunction))]
	[XmlInclude(typeof(SysScalarFunction))]
	[XmlInclude(typeof(SysAssemblyScalarFunction))]
	[XmlInclude(typeof(SysAssemblyTableFunction))]
	[XmlInclude(typeof(SysAssemblyTableFunctionOrderColumn))]
	[XmlInclude(typeof(SysInlineTableFunction))]
	[XmlInclude(typeof(SysTableFunction))]
	[XmlInclude(typeof(SysAssemblyDmlTrigger))]
	[XmlInclude(typeof(SysAssemblyDMLTriggerEvent))]
	[XmlInclude(typeof(SysAssemblyDdlTrigger))]
	[XmlInclude(typeof(SysAssemblyDDLTriggerEvent))]
	[XmlInclude(typeof(SysDmlTrigger))]
	[XmlInclude(typeof(SysDMLTriggerEvent))]
	[XmlInclude(typeof(SysDdlTrigger))]
	[XmlInclude(typeof(SysDDLTriggerEvent))]
	[XmlInclude(typeof(SysTypeDefaultBinding))]
	[XmlInclude(typeof(SysTypeRuleBinding))]
	[XmlInclude(typeof(SysColumnDefaultBinding))]
	[XmlInclude(typeof(SysColumnRuleBinding))]
	[XmlInclude(typeof(SysServiceQueue))]
	[XmlInclude(typeof(SysStatistics))]
	[XmlInclude(typeof(SysStatisticsColumn))]
	[XmlInclude(typeof(SysIndex))]
	[XmlInclude(typeof(SysIndexColumn))]
	[XmlInclude(typeof(SysAssembly))]
	[XmlInclude(typeof(SysAssemblyReference))]
	[XmlInclude(typeof(SysAssemblyFile))]
	[XmlInclude(typeof(SysBrokerPriority))]
	[XmlInclude(typeof(SysRoute))]
	[XmlInclude(typeof(SysRemoteServiceBinding))]
	[XmlInclude(typeof(SysPlanGuide))]
	[XmlInclude(typeof(SysPermission))]
	[XmlInclude(typeof(SysAssemblyType))]
	[XmlInclude(typeof(SysPartitionFunction))]
	[XmlInclude(typeof(SysPartitionFunctionBoundaryValue))]
	[XmlInclude(typeof(SysPartitionScheme))]
	[XmlInclude(typeof(SysPartitionSchemeDestination))]
	[XmlInclude(typeof(SysFullTextCatalog))]
	[XmlInclude(typeof(SysFullTextIndex))]
	[XmlInclude(typeof(SysFullTextIndexColumn))]
	[XmlInclude(typeof(SysFullTextStopList))]
	[XmlInclude(typeof(SysFullTextStopWord))]
	[XmlInclude(typeof(SysAsymmetricKey))]
	[XmlInclude(typeof(SysCertificate))]
	[XmlInclude(typeof(SysSymmetricKey))]
	[XmlInclude(typeof(SysEventNotification))]
	[XmlInclude(typeof(SysEventNotificationEventType))]
	[XmlInclude(typeof(SysServiceMessageType))]
	[XmlInclude(typeof(SysService))]
	[XmlInclude(typeof(SysServiceContractUsage))]
	[XmlInclude(typeof(SysServiceContract))]
	[XmlInclude(typeof(SysServiceContractMessageUsage))]
	[XmlInclude(typeof(SysSpatialIndex))]
	[XmlInclude(typeof(SysXmlSchemaCollection))]
	[XmlInclude(typeof(SysColumn))]
	[XmlInclude(typeof(SysParameter))]
	[XmlInclude(typeof(SysFileGroup))]
	[XmlInclude(typeof(SysType))]
	[XmlInclude(typeof(SysSchema))]
	[XmlInclude(typeof(SysRoleMember))]
	[XmlInclude(typeof(SysExecutableDependency))]
	[XmlInclude(typeof(SysExecutableXmlCollectionDependency))]
	[XmlInclude(typeof(SysExecutableColumnDependency))]
	[XmlInclude(typeof(SysExternalDataSource))]
	[XmlInclude(typeof(SysExternalFileFormat))]
	[XmlInclude(typeof(SysExternalTable))]
	[XmlInclude(typeof(SysSecurityPolicy))]
	[XmlInclude(typeof(SysRemoteDatabase))]
	[XmlInclude(typeof(SysSecurityPredicate))]
	[XmlInclude(typeof(SysDatabaseScopedCredential))]
	[XmlInclude(typeof(SysColumnMasterKey))]
	[XmlInclude(typeof(SysColumnEncryptionKey))]
	[XmlInclude(typeof(SysColumnEncryptionKeyValue))]

	public abstract class SysEntry :
		IDataInstantiable,
		IComparable,
		IEntry
	{
		protected SysEntry()
		{
		}

		private SchemaContainer _container;
		private List<SysEntry> _referencedObjects;
		private List<SysEntry> _executableReferencedObjects;
		private List<SysEntry> _referencedXmlSchemaCollections;
		private List<SysEntry> _executableReferencingObjects;
		private bool _isCreatable;
		private List<SysEntry> _referencedObjectsAtAllLevels;

		#region IContainerResolver Methods

		/// <summary>
		/// Gets the resolved system entry if the tool container resolver is to be used.
		/// </summary>
		/// <param name="resolver">The container resolver for the tool.</param>
		/// <param name="useResolution">if set to <c>true</c> [use resolution].</param>
		/// <returns></returns>
		public SysEntry GetResolvedSysEntry(IContainerResolver resolver, bool useResolution)
		{
			// When resolution is off, or this type is not resolvable, the entry is returned
			// unchanged.
			if (!useResolution)
			{
				return this;
			}

			var resolvable = this as IResolvableObject;

			if (resolvable == null)
			{
				return this;
			}

			IResolvedObject resolvedObject = resolvable.Resolve(resolver);

			if (resolvedObject == null)
			{
				return this;
			}

			// If the resolved object is not a SysEntry, the entry falls back to itself, so the
			// method never returns null.
			return resolvedObject as SysEntry ?? this;
		}

		#endregion //IContainerResolver Methods

		#region Properties

		/// <summary>
		/// Stores whether this entry has been emitted
		/// </summary>
		[XmlIgnore]
		public bool PreEmitted { get; set; }

		/// <summary>
		/// Returns whether or not the schema element should be included in
		/// script creation
		/// </summary>
		[XmlIgnore]
		public bool IsCreatable
		{
			get
			{
				// Any container mode other than the default makes every entry creatable, whatever
				// the stored flag says. This getter reads the container, so the entry must be
				// attached to one first.
				return _container.Mode != default(ContainerMode) || _isCreatable;
			}
			set
			{
				_isCreatable = value;
			}
		}

		#endregion

		#region Abstract method definitions

		/// <summary>
		/// Determine if object type is transactable or not.
		/// Non-transactable objects must be placed outside of scripting code that
		/// runs inside of an explicit or implicit transaction.
		/// </summary>
		/// <returns>
		/// 	<c>true</c> if transactable; otherwise, <c>false</c>.
		/// </returns>
		public abstract bool IsTransactable(DatabaseServerVersion serverVersion);


		/// <summary>
		/// Returns object's NonTransactable position for script generation.
		/// Single run scripts will require these to be placed before and after people's
		/// transaction code - which may be split up in blocks.
		/// Regular full object scripts will enclose all objects in transaction code 
		/// - so no need for before or after objects.
		/// </summary>
		/// <returns></returns>
		public virtual NonTransactableItemPosition NonTransactablePosition(ScriptGenerationType generationType)
		{
			// Non-transactable drops are placed after the transactional block. All other
			// generation types place them before it.
			if (generationType == ScriptGenerationType.Drop ||
				generationType == ScriptGenerationType.DropPostCreate)
			{
				return NonTransactableItemPosition.After;
			}
			else
			{
				return NonTransactableItemPosition.Before;
			}
		}


		/// <summary>
		/// Returns a description for why a change cannot be made in a Transaction
		/// e.g. "XmlSchemaCollections can not be created within a transaction block."
		/// Not used when transactions are disabled.
		/// </summary>
		/// <returns></returns>
		[XmlIgnore]
		public virtual string NonTransactableDescription
		{
			get
			{
				return string.Format(CultureInfo.CurrentCulture, Properties.Strings.SysEntry__0__objects_cannot_be_modified_within_a_transaction_,
				                              RepresentativeNoun);
			}
		}



		/// <summary>
		/// Returns the referenced objects (Table, Column, View, etc.).
		/// </summary>
		/// <returns></returns>
		[XmlIgnore]
		internal abstract List<SysEntry> ReferencedObjectsInternal { get; }




		/// <summary>
		/// Gets the parent object.
		/// </summary>
		/// <returns></returns>
		[XmlIgnore]
		internal abstract SysEntry ParentObjectInternal { get; }


		/// <summary>
		/// Gets the compatibility level of the object.
		/// </summary>
		/// <value>The compatibility level.</value>
		[XmlIgnore]
		public abstract DatabaseServerVersion CompatibilityLevel { get; }


		/// <summary>
		/// Compares this object with another entry and gets the list of difference fields - for reporting.
		/// </summary>
		/// <returns></returns>
		public abstract bool IsEqualTo(SysEntry entry,
									   ComparisonOptions options,
									   IList<SchemaDifference> additionalDifferences,
									   out IList<SchemaDifferenceField> differenceFields);


		/// <summary>
		/// The minimum SQL Server version required for object
		/// </summary>
		/// <value>The minimum compatibility level.</value>
		[XmlIgnore]
		public abstract DatabaseServerVersion MinimumCompatibilityLevel { get; }


		/// <summary>
		/// Returns an object_id
		/// </summary>
		[XmlIgnore]
		public abstract int ObjectMajorId { get; }


		/// <summary>
		/// Returns a column_id or sub indicator
		/// </summary>
		[XmlIgnore]
		public abstract int ObjectMinorId { get; }


		/// <summary>
		/// Returns the name of object.
		/// </summary>
		[XmlIgnore]
		public abstract string ObjectName { get; }


		/// <summary>
		/// 0 if no parent, otherwise a key object value
		/// </summary>
		[XmlIgnore]
		public abstract int ParentObjectMajorId { get; }


		/// <summary>
		/// Returns the schema id that defines the object.
		/// </summary>
		[XmlIgnore]
		public abstract int ObjectSchemaId { get; }


		/// <summary>
		/// Returns the principal id, if present, of the object's 
		/// owner. 
		/// </summary>
		[XmlIgnore]
		public abstract int ObjectPrincipalId { get; }


		/// <summary>
		/// Generates the script for the SQL object for the specified server version
		/// </summary>
		public abstract ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion);

		/// <summary>
		/// Returns the type of SQL object.
		/// </summary>
		/// <value>The type of SQL object.</value>
		[XmlIgnore]
		public abstract DatabaseObjectClass ObjectClass { get; }


		/// <summary>
		/// Returns the subclass the current SysEntry object
		/// </summary>
		/// <value>The subclass of SQL object.</value>
		[XmlIgnore]
		public abstract DatabaseObjectSubClass ObjectSubClass { get; }


		/// <summary>
		/// Determine whether object requires dependency checking.
		/// </summary>
		[XmlIgnore]
		public abstract bool RequiresDependencyChecking { get; }


		/// <summary>
		/// Shorthand description of type of object this is
		/// The correct representative of a noun to use (using correct English grammar) 
		/// - e.g. "a table" or "an assembly" - for given object.
		/// </summary>
		[XmlIgnore]
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "void*")]
		public abstract string RepresentativeNoun { get; }


		/// <summary>
		/// Get plural representative for the object
		/// </summary>
		/// <value>The representative plural.</value>
		[XmlIgnore]
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1720:IdentifiersShouldNotContainTypeNames", MessageId = "void*")]
		public abstract string RepresentativePlural { get; }


		/// <summary>
		/// An icon representing the SQL object.
		/// </summary>
		/// <value>The icon.</value>
		[XmlIgnore]
		public abstract Image Icon { get; }


		/// <summary>
		/// Populate from the data reader.
		/// </summary>
		/// <param name="dataReader">The data reader.</param>
		/// <returns></returns>
		public abstract bool FromDataReader(IDataReader dataReader);


		/// <summary>
		/// Gets a value indicating whether this instance is comparable to another child object.
		/// </summary>
		/// <value>
		/// 	<c>true</c> if this instance is comparable; otherwise, <c>false</c>.
		/// </value>
		[XmlIgnore]
		public abstract bool IsComparable { get; }


		/// <summary>
		/// Generates SQL used for checking whether the object exists in the database.
		/// </summary>
		/// <returns></returns>
		public abstract string GetPresenceCheckSql(DatabaseServerVersion serverVersion);


		/// <summary>
		/// Gets a value indicating whether this instance is schema scoped.
		/// </summary>
		/// <value>
		/// 	<c>true</c> if this instance is schema scoped; otherwise, <c>false</c>.
		/// </value>
		[XmlIgnore]
		public abstract bool IsSchemaScoped { get; }


		/// <summary>
		/// Gets a value indicating whether this instance has owner.
		/// </summary>
		/// <value>
		/// 	<c>true</c> if this instance has owner; otherwise, <c>false</c>.
		/// </value>
		[XmlIgnore]
		public abstract bool HasOwner { get; }

		#endregion

		#region Virtual method definitions

		/// <summary>
		/// Gets a list of executable objects referenced by this object.
		/// </summary>
		/// <value>The executable referenced objects.</value>
		[XmlIgnore]
		public IEnumerable<SysEntry> ReferencedExecutableObjects
		{
			get
			{
				// The result is fetched from the container on first use and then cached. Later
				// changes in the container are not seen by this entry.
				return _executableReferencedObjects ?? (_executableReferencedObjects = new List<SysEntry>(Container.GetReferencedExecutableObjects(this)));
			}
		}


		/// <summary>
		/// This is just an empty virtual function that can be overridden to return Index
		/// </summary>
		/// <value>The referenced full text indexes.</value>
		public virtual IList<SysEntry> ReferencedFullTextIndexes
		{
			get
			{
				// By default there are no full-text indexes. A new list is returned each time, so
				// the cached ReferencedObjects list is not affected.
				return new List<SysEntry>(0);
			}
		}



		/// <summary>
		/// Gets a list of XML schema collections referenced by this object.
		/// </summary>
		/// <value>The referenced XML schema collections.</value>
		[XmlIgnore]
		public IList<SysEntry> ReferencedXmlSchemaCollections
		{
			get
			{
				// Cached on first access in the same way as the executable references.
				return _referencedXmlSchemaCollections ?? (_referencedXmlSchemaCollections = new List<SysEntry>(Container.GetReferencedXmlSchemaCollections(this)));
			}
		}



		/// <summary>
		/// Gets a list of executable objects which reference this object.
		/// </summary>
		/// <value>The executable referencing objects.</value>
		[XmlIgnore]
		public IList<SysEntry> ReferencingExecutableObjects
		{
			get
			{
				// Cached on first access. This is a snapshot of the container at that time.
				return _executableReferencingObjects ?? (_executableReferencingObjects = new List<SysEntry>(Container.GetReferencingExecutableObjects(this)));
			}
		}


		/// <summary>
		/// Gets a value indicating whether this instance depends upon the specified entry.
		/// </summary>
		/// <param name="dse">The dse.</param>
		/// <returns>
		/// 	<c>true</c> if [is dependent of] [the specified dse]; otherwise, <c>false</c>.
		/// </returns>
		public bool DependsUpon(SysEntry dse)
		{
			// This uses the cached ReferencedObjects list, which includes the full-text indexes.
			return ReferencedObjects.Contains(dse);
		}


		/// <summary>
		/// Gets a list of objects which the current object references on execution.
		/// </summary>
		/// <value>The dependent party list.</value>
		[XmlIgnore]
		public IList<SysEntry> ReferencedObjects
		{
			get
			{
				if (_referencedObjects == null)
				{
					// The list is built once and cached, so the full-text indexes are appended
					// exactly once. Later calls return the same instance, including anything
					// callers have added to it.
					_referencedObjects = ReferencedObjectsInternal;
					_referencedObjects.AddRange(ReferencedFullTextIndexes);
				}

				return _referencedObjects;
			}
		}

		private readonly List<SysEntry> _referencingObjectsAtAllLevels = new List<SysEntry>();



		/// <summary>
		/// Builds the dependnecy tree at all levels.
		/// </summary>
		internal void BuildDependencyTreeAtAllLevels()
		{
			// The build happens only once per entry. A second call does nothing, even if
			// references changed afterwards, and it never adds duplicates to other entries'
			// referencing lists.
			if (_referencedObjectsAtAllLevels == null)
			{
				var visitedDictionary = new Dictionary<string, SysEntry>();
				ReferencedTreeBuilder(this, visitedDictionary);

				// make into a simpler list for general iteration/lookup
				_referencedObjectsAtAllLevels = new List<SysEntry>(visitedDictionary.Values);
			}
		}



		/// <summary>
		/// Gets list of all referencing objects from this object to all levels.
		/// Note: must call BuildDependencyTreeAtAllLevels on keys to generate this
		/// or collection with have count of 0 and match nothing.
		/// </summary>
		/// <value>The referencing tree of objects at all levels.</value>
		[XmlIgnore]
		public IList<SysEntry> ReferencingObjectsAtAllLevels
		{
			get
			{
				// This list is filled only as a side effect of BuildDependencyTreeAtAllLevels
				// being run on other entries. It reflects only the roots that have been built so
				// far.
				return _referencingObjectsAtAllLevels;
			}
		}

		/// <summary>
		/// Gets list of all referenced objects from this object to all levels.
		/// Note: must call BuildDependencyTreeAtAllLevels to generate this.
		/// </summary>
		/// <value>The referenced tree and objects at all levels.</value>
		[XmlIgnore]
		public IList<SysEntry> ReferencedObjectsAtAllLevels
		{
			get
			{
				// This stays null until BuildDependencyTreeAtAllLevels has run on this entry.
				return _referencedObjectsAtAllLevels;
			}
		}



		/// <summary>
		/// Build the tree for all referenced objects.
		/// </summary>
		/// <param name="entry">The entry.</param>
		/// <param name="visitedDictionary">The visited dictionary.</param>
		private void ReferencedTreeBuilder(SysEntry entry, IDictionary<string, SysEntry> visitedDictionary)
		{
			// Entries are identified by Key, not by reference. Two instances with the same class
			// and ids count as one node, and a dependency cycle ends when an entry is met again.
			string key = entry.Key;

			// If we've seen it before, quit
			if (visitedDictionary.ContainsKey(key))
			{
				return;
			}

			// The root itself is recorded here, so ReferencedObjectsAtAllLevels always contains
			// this entry as well as everything it reaches.
			visitedDictionary.Add(key, entry);

			// don't add self to referencing dependencies
			if (entry != this)
			{
				// This builds the reverse index. Every entry reached from this root records the
				// root as a referencing object. It runs once per entry per root because the
				// visited check comes first and the build is guarded by the null check.
				entry._referencingObjectsAtAllLevels.Add(this);
			}

			// Both the declared references and the executable references are followed. Removing
			// either loop would drop that kind of dependency from both the referenced and
			// referencing trees.
			foreach (SysEntry referenced in entry.ReferencedObjects)
			{
				ReferencedTreeBuilder(referenced, visitedDictionary);
			}

			foreach (SysEntry executableReferenced in entry.ReferencedExecutableObjects)
			{
				ReferencedTreeBuilder(executableReferenced, visitedDictionary);
			}
		}


		/// <summary>
		/// Gets the parent object.
		/// </summary>
		/// <value>The containing object.</value>
		[XmlIgnore]
		public SysEntry ParentObject
		{
			// Only a non-null parent is cached. An entry without a parent asks
			// ParentObjectInternal on each call.
			get { return _parentObject ?? (_parentObject = ParentObjectInternal); }
		}


		/// <summary>
		/// Gets a value indicating whether this instance is parent of the specified entry.
		/// </summary>
		/// <param name="dse">The dse.</param>
		/// <returns>
		/// 	<c>true</c> if [is parent of] [the specified dse]; otherwise, <c>false</c>.
		/// </returns>
		public bool IsParentOf(SysEntry dse)
		{
			// Parenthood is defined as the other entry depending on this one, so any referenced
			// object counts as a parent here.
			return dse.DependsUpon(this);
		}

		private SysEntry _parentObject;

		/// <summary>
		/// Gets a value indicating whether this instance is supported when backing up, restoring, or attaching database running on Azure.
		/// </summary>
		/// <value>
		/// <c>true</c> if this instance is supported on Azure; otherwise, <c>false</c>.
		/// </value>
		[XmlIgnore]
		public virtual bool IsSupportedOnAzure
		{
			get
			{
				return true;
			}
		}



		/// <summary>
		/// Gets a value indicating whether [equivalent object is matched].
		/// </summary>
		/// <value>
		/// 	<c>true</c> if [equivalent object is matched]; otherwise, <c>false</c>.
		/// </value>
		[XmlIgnore]
		internal bool EquivalentObjectIsMatched { get; set; }


		/// <summary>
		/// Gets or sets a value indicating whether this instance is selected.
		/// </summary>
		/// <value>
		/// 	<c>true</c> if this instance is selected; otherwise, <c>false</c>.
		/// </value>
		internal bool IsSelected { get; set; }



		/// <summary>
		/// Returns the schema name (if available) of the object.
		/// </summary>
		/// <value>The name of the schema.</value>
		[XmlIgnore]
		public string ObjectSchemaName
		{
			get
			{
				if (_container == null)
				{
					// Without a container the schema name is empty, so qualified names become
					// unprefixed.
					return string.Empty;
				}

				return _container.GetClassedObjectName(DatabaseObjectClass.Schema, ObjectSchemaId);
			}
		}



		/// <summary>
		/// Return the name of the owner--database user or role
		/// </summary>
		/// <value>The name of the owner.</value>
		[XmlIgnore]
		public string ObjectOwnerName
		{
			get
			{
				if (_container != null)
				{
					// explicitly assigned
					int principalId = 0;

					// Table child objects have no owner of their own and report the owner of their
					// parent. If there is no parent, the lookup falls through to the schema.
					if (this is SysTableChildObject)
					{
						SysEntry p = ParentObject;

						if (p != null)
						{
							principalId = p.ObjectPrincipalId;
						}
					}
					else
					{
						principalId = ObjectPrincipalId;
					}

					// A principal id of 0 or less means no explicit owner, so ownership falls back
					// to the principal that owns the object's schema.
					if (principalId > 0)
					{
						return _container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, principalId);
					}

					// might be explicitly assigned to a schema
					var se = _container.GetClassedObject(DatabaseObjectClass.Schema, ObjectSchemaId);

					if (se is SysSchema)
					{
						var schema = se as SysSchema;

						return _container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, schema.PrincipalID);
					}
				}

				// Without a container, or when neither an owner nor a schema is found, the name is
				// empty rather than null.
				return string.Empty;
			}
		}



		/// <summary>
		/// Gets the plain object qualified name. Both indexes and other objects can be
		/// plain objects.
		/// </summary>
		/// <value>The plain object qualified name.</value>
		[XmlIgnore]
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1307:SpecifyStringComparison", MessageId = "System.String.Concat(System.String,System.String)")]
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1307:SpecifyStringComparison", MessageId = "System.String.Replace(System.String,System.String)")]
		[System.ComponentModel.Localizable(false)]
		public string PlainObjectQualifiedName
		{
			get
			{
				// An index is qualified by its parent's full name. For example, index IX on table
				// T in schema dbo gives [dbo].[T].[IX]. With no parent, the result starts with
				// ".".
				if (this is SysIndex)
				{
					return ParentObject?.PlainObjectQualifiedName + "." + ObjectName.DelimitSqlIdentifier(true);
				}

				string schemaPrefix = string.Empty;

				// Table children that are not schema scoped take their schema from the parent.
				// Objects that are neither schema scoped nor table children get no prefix.
				if ((this is SysTableChildObject) && IsSchemaScoped == false)
				{
					schemaPrefix = ParentObject != null ? ParentObject.ObjectSchemaName : null;
				}
				else if (IsSchemaScoped)
				{
					schemaPrefix = ObjectSchemaName;
				}

				// A null or empty prefix yields the bare delimited object name.
				if (!string.IsNullOrEmpty(schemaPrefix))
				{
					return schemaPrefix.DelimitSqlIdentifier(true) + "." + ObjectName.DelimitSqlIdentifier(true);
				}
				else
				{
					return ObjectName.DelimitSqlIdentifier(true);
				}
			}
		}


		/// <summary>
		/// Gets the SQL qualified name of the object.
		/// </summary>
		/// <value>The name of the SQL qualified.</value>
		[XmlIgnore]
		[System.ComponentModel.Localizable(false)]
		public virtual string ObjectQualifiedName
		{
			get
			{
				string schemaPrefix = string.Empty;

				// The schema rules match PlainObjectQualifiedName, but here DelimitSqlIdentifier
				// is called without an argument and indexes get no special case.
				if ((this is SysTableChildObject) && IsSchemaScoped == false)
				{
					SysEntry p = ParentObject;
					if (p != null)
					{
						schemaPrefix = p.ObjectSchemaName;
					}
				}
				else if (IsSchemaScoped)
				{
					schemaPrefix = ObjectSchemaName;
				}

				if (!string.IsNullOrEmpty(schemaPrefix))
				{
					return schemaPrefix.DelimitSqlIdentifier() + "." + ObjectName.DelimitSqlIdentifier();
				}
				else
				{
					return ObjectName.DelimitSqlIdentifier();
				}
			}
		}

		/// <summary>
		/// Gets or sets parent the container.
		/// </summary>
		/// <value>The container.</value>
		[XmlIgnore]
		public SchemaContainer Container
		{
			get { return _container; }
			set { _container = value; }
		}

		#endregion

		#region Public Methods

		/// <summary>
		/// Generates the deployment script of the current object.
		/// </summary>
		/// <returns></returns>
		public ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options)
		{
			// This uses the container's server version, so Container must be set before scripting.
			return Script(generationType, options, Container.ServerVersion);
		}

		#endregion

		#region Internal Methods

		/// <summary>
		/// Hook for validating objects found by the name matching.
		/// </summary>
		/// <param name="entry">The entry.</param>
		/// <param name="options">The options.</param>
		/// <returns></returns>
		protected virtual bool ValidateEquivalentObject(SysEntry entry, ComparisonOptions options)
		{
			// By default every candidate is accepted, including null.
			return true;
		}



		/// <summary>
		/// Returns equivalent object for this object based on name and schema.
		/// </summary>
		/// <param name="container">The container.</param>
		/// <param name="options">The options.</param>
		/// <returns></returns>
		internal virtual SysEntry GetObjectByEquivalentInternal(SchemaContainer container, ComparisonOptions options)
		{
			// Cross-schema matching is used only for schema-scoped objects when the option is set.
			// An exact match in the same schema, with the same subclass, is tried first.
			if (IsSchemaScoped && options.FindObjectsInAnySchema)
			{
				// exact match by schema and name
				SysEntry sameSchemaEntry = container.GetEntryByClassSchemaAndName(ObjectClass, ObjectSchemaName, ObjectName, options);

				if ((sameSchemaEntry != null) && sameSchemaEntry.ObjectSubClass == ObjectSubClass)
				{
					if (!ValidateEquivalentObject(sameSchemaEntry, options))
					{
						return null;
					}

					return sameSchemaEntry;
				}

				// otherwise match by name in any schema
				foreach (SysEntry entry in container.GetEntryListByClassAndName(ObjectClass, ObjectName, options))
				{
					// only match on name if the schema doesn't contain an object of that name,
					// and the match must be of same type, not just class
					SysEntry schemaMatch = Container.GetEntryByClassSchemaAndName(entry.ObjectClass, entry.ObjectSchemaName, ObjectName, options);
					if (schemaMatch == null && entry.GetType() == GetType())
					{
						bool validate = ValidateEquivalentObject(entry, options);

						// The first candidate that qualifies decides the result. If validation
						// fails, null is returned and later candidates are not tried.
						return validate ? entry : null;
					}
				}

				return null;
			}
			else
			{
				// match within the object's own schema
				if (ObjectSchemaId > 0)
				{
					// The match may be null. ValidateEquivalentObject is called with it
					// regardless, so overrides must accept a null entry.
					SysEntry match = container.GetEntryByClassSchemaAndName(ObjectClass, ObjectSchemaName, ObjectName, options);

					if (!ValidateEquivalentObject(match, options))
					{
						return null;
					}

					return match;
				}
				else
				{
					// objects without a schema
					SysEntry match = container.GetEntryByClassSchemaAndName(ObjectClass, 0, ObjectName, options);
					if (!ValidateEquivalentObject(match, options))
					{
						return null;
					}

					return match;
				}
			}
		}



		/// <summary>
		/// Gets the object that is an equivalent partner to the specified object
		/// in the specified database container.
		/// </summary>
		/// <param name="container">The container.</param>
		/// <returns></returns>
		public SysEntry GetObjectByEquivalent(SchemaContainer container, ComparisonOptions options)
		{
			// Only a non-null result is cached. A failed lookup is retried on the next call and
			// may see a different container state.
			if (EquivalentObject == null)
			{
				// can return null
				EquivalentObject = this.GetObjectByEquivalentInternal(container, options);

				// mark other end as equivalent too
				if (EquivalentObject != null)
				{
					// The link is made in both directions, so the partner does not search again
					// and maps back to this entry.
					EquivalentObject.EquivalentObject = this;
				}
			}

			return EquivalentObject;
		}



		internal void SetEquivalentObject(SysEntry equivalent)
		{
			EquivalentObject = equivalent;
		}



		/// <summary>
		/// Gets the object desriptive name -- for display only.
		/// </summary>
		/// <value>The object description.</value>
		[XmlIgnore]
		public virtual string ObjectDesriptiveName
		{
			get
			{
				// A schema id of 0 means no schema, so only the name is shown. Otherwise the
				// result is schema.name without delimiting, for display only.
				if (ObjectSchemaId == 0)
				{
					return ObjectName;
				}
				else
				{
					return ObjectSchemaName + "." + ObjectName;
				}
			}
		}

		/// <summary>
		/// Gets the support - if any - for generating ALTER statements
		/// </summary>
		/// <value>The alter generation supported.</value>
		[XmlIgnore]
		public virtual AlterGenerationSupport SupportsAlter
		{
			get
			{
				return AlterGenerationSupport.NotSupported;
			}
		}

		/// <summary>
		/// Determines whether the schema object references the specified schema entry.
		/// </summary>
		/// <param name="entry">The entry.</param>
		/// <returns>
		/// 	<c>true</c> if [is referenced by] [the specified entry]; otherwise, <c>false</c>.
		/// </returns>
		public bool References(SysEntry entry)
		{
			// This gives the same result as DependsUpon. Both check the cached direct references
			// only, not the all-levels tree.
			return ReferencedObjects.Contains(entry);
		}


		/// <summary>
		/// Gets the object which is equivalent (i.e. the same object) between two different 
		/// containers.
		/// </summary>
		/// <value>The equivalent object.</value>
		[XmlIgnore]
		public SysEntry EquivalentObject { get; private set; }


		/// <summary>
		/// Returns a shallow copy of the current object.
		/// </summary>
		/// <value>The clone.</value>
		[XmlIgnore]
		public SysEntry Clone
		{
			get
			{
				// This is a shallow copy. The clone shares the container, the cached dependency
				// lists, the equivalent object and the tag with the original.
				return (SysEntry) base.MemberwiseClone();
			}
		}



		/// <summary>
		/// Determine whether changes to this object can be made via 
		/// ALTER rather than just DROP and CREATE TABLE statements.
		/// </summary>
		/// <param name="differenceFields">The difference fields.</param>
		/// <param name="direction">The synchronization direction.</param>
		/// <param name="alternateScriptGenerationType">Type of the alternate script generation.</param>
		/// <returns></returns>
		public virtual bool CanAlter(IList<SchemaDifferenceField> differenceFields, SynchronizationDirection direction, out ScriptGenerationType alternateScriptGenerationType)
		{
			// By default ALTER is never offered, and the alternate generation type is None.
			alternateScriptGenerationType = ScriptGenerationType.None;
			return false;
		}


		/// <summary>
		/// Gets or sets a tag - here for recording data that is separate 
		/// from the schema element, but which is useful to associate.
		/// </summary>
		/// <value>The tag.</value>
		[XmlIgnore]
		public object Tag { get; set; }



		/// <summary>
		/// A dot-delimited key to make the object unique
		/// </summary>
		/// <value>The key.</value>
		[XmlIgnore]
		[System.ComponentModel.Localizable(false)]
		public virtual string Key
		{
			get
			{
				// This is the class enum value, major id and minor id joined with dots, written in
				// the invariant culture so the key does not vary by locale. For example, class
				// value 8, major id 100 and minor id 2 give "8.100.2". Entries of different
				// classes with the same ids stay distinct.
				return ((int) ObjectClass).ToString(CultureInfo.InvariantCulture) + "." + ObjectMajorId.ToString(CultureInfo.InvariantCulture) + "." + ObjectMinorId.ToString(CultureInfo.InvariantCulture);
			}
		}


		/// <summary>
		/// Gets extended properties for an object
		/// </summary>
		[XmlIgnore]
		public List<SysExtendedProperty> ExtendedProperties
		{
			get
			{
				// A new list is built on each call. It is empty when the container loaded no
				// extended properties.
				var extprops = new List<SysExtendedProperty>();

				if (Container.Contains(DatabaseObjectSubClass.ExtendedProperty))
				{
					extprops.AddRange(Container.GetPropertiesForObject(this).OfType<SysExtendedProperty>());
				}

				return extprops;
			}
		}


		/// <summary>
		/// Gets a list of permissions for an object
		/// </summary>
		[XmlIgnore]
		public virtual IEnumerable<SysPermission> Permissions
		{
			get
			{
				// A new list is built on each call. It is empty when the container loaded no
				// permissions.
				var permissions = new List<SysPermission>();

				if (Container.Contains(DatabaseObjectSubClass.Permission))
				{
					permissions.AddRange(Container.GetPropertiesForObject(this).OfType<SysPermission>());
				}

				return permissions;
			}
		}


		/// <summary>
		/// For debugging.
		/// </summary>
		/// <returns></returns>
		[System.ComponentModel.Localizable(false)]
		public override string ToString()
		{
			int minor = ObjectMinorId;

			// The minor id is shown only when it is positive, so top-level objects print just
			// their major id.
			if (minor > 0)
			{
				return GetType().Name + ": " + ObjectName + " (" + ObjectMajorId.ToString(CultureInfo.InvariantCulture) + ", " + minor.ToString(CultureInfo.InvariantCulture) + ")";
			}
			else
			{
				return GetType().Name + ": " + ObjectName + " (" + ObjectMajorId.ToString(CultureInfo.InvariantCulture) + ")";
			}
		}

		#endregion

		#region IComparable Members

		/// <summary>
		/// Compares the current object with another <see cref="SysEntry"/> by object name.
		/// </summary>
		/// <param name="obj">The object to compare with the current object.</param>
		/// <returns>
		/// The ordinal comparison result of the object names.
		/// </returns>
		/// <exception cref="T:System.ArgumentException">The <paramref name="obj"></paramref> parameter is not a SysEntry.</exception>
		int IComparable.CompareTo(object obj)
		{
			if (obj is SysEntry)
			{
				var dse = obj as SysEntry;
				// The comparison is ordinal and case-sensitive on the object name alone, so
				// same-named objects in different schemas compare as equal.
				return string.CompareOrdinal(ObjectName, dse.ObjectName);
			}

			// Comparing with null or with a non-SysEntry throws instead of ordering it.
			throw new ArgumentException("SysEntry is only IComparable with other SysEntry objects.", "obj");
		}

		#endregion
	}
}
