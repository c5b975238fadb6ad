using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Text;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Enumerations.SchemaElements;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Properties;
using GarbeNix.Common.Sql;
using GarbeNix.Common.Sql.Helper;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	/// <summary>
	/// Represents a SQL Assembly.
	/// </summary>	
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute("SchemaEngineCodeGenerator", "1")]
	public sealed class SysAssembly : SysEntry
	{
		#region Private Properties

		private string _name = String.Empty; // Name of the assembly
		private bool _assemblyEntriesInitialised;
		private List<SysAggregateFunction> _aggregateFunctions;
		private List<SysAssemblyDdlTrigger> _ddlTriggers; 
		private List<SysAssemblyDmlTrigger> _dmlTriggers; 
		private List<SysAssemblyScalarFunction> _scalarFunctions; 
		private List<SysAssemblyStoredProcedure> _storedProcedures; 
		private List<SysAssemblyTableFunction> _tableFunctions;
		private List<SysAssemblyType> _types;

		#endregion

		#region Public Read-Only Properties

		/// <summary>
		/// Returns whether the <see cref="SysEntry"/> supports Alter Generation.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public override AlterGenerationSupport SupportsAlter
		{
			get { return AlterGenerationSupport.Supported; }
		}

		/// <summary>
		/// Returns an enumeration (<see cref="T:System.Collections.IEnumerable{SysAssemblyFile}"/>) of the files that belong to this assembly.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public IEnumerable<SysAssemblyFile> Files
		{
			get { return Container.GetFilesForAssembly(_assemblyID); }
		}

		/// <summary>
		/// Return the list of aggregate functions for the assembly.  Intialises the aggregate information if not already done.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public List<SysAggregateFunction> AggregateFunctions
		{
			get
			{
				// Lazy load: the first access to any of the seven entry lists fills all of them,
				// so each getter returns a list that is never null.
				if (!_assemblyEntriesInitialised)
				{
					IntialiseAssemblyEntries();
				}

				return _aggregateFunctions;
			}
		}

		/// <summary>
		/// Return the list of DDL triggers for the assembly.  Intialises the trigger information if not already done.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public List<SysAssemblyDdlTrigger> DdlTriggers
		{
			get
			{
				if (!_assemblyEntriesInitialised)
				{
					IntialiseAssemblyEntries();
				}

				return _ddlTriggers;
			}
		}

		/// <summary>
		/// Return the list of DML triggers for the assembly.  Intialises the trigger information if not already done.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public List<SysAssemblyDmlTrigger> DmlTriggers
		{
			get
			{
				if (!_assemblyEntriesInitialised)
				{
					IntialiseAssemblyEntries();
				}

				return _dmlTriggers;
			}
		}

		/// <summary>
		/// Return the list of scalar functions for the assembly.  Intialises the function information if not already done.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public List<SysAssemblyScalarFunction> ScalarFunctions
		{
			get
			{
				if (!_assemblyEntriesInitialised)
				{
					IntialiseAssemblyEntries();
				}

				return _scalarFunctions;
			}
		}

		/// <summary>
		/// Return the list of stored procedures for the assembly.  Intialises the procedure information if not already done.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public List<SysAssemblyStoredProcedure> StoredProcedures
		{
			get
			{
				if (!_assemblyEntriesInitialised)
				{
					IntialiseAssemblyEntries();
				}

				return _storedProcedures;
			}
		}

		/// <summary>
		/// Return the list of table functions for the assembly.  Intialises the function information if not already done.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public List<SysAssemblyTableFunction> TableFunctions
		{
			get
			{
				if (!_assemblyEntriesInitialised)
				{
					IntialiseAssemblyEntries();
				}

				return _tableFunctions;
			}
		}

		/// <summary>
		/// Return the list of types for the assembly.  Intialises the types information if not already done.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public List<SysAssemblyType> Types
		{
			get
			{
				if (!_assemblyEntriesInitialised)
				{
					IntialiseAssemblyEntries();
				}

				return _types;
			}
		}

		/// <summary>
		/// Fills every per-kind list in one pass over the entries the container reports as owned by
		/// this assembly ID, so the first getter that needs any list pays for all of them. Entries
		/// of any other kind are dropped. The lists are cached and only refilled by a new instance,
		/// so entries added to the container later are not seen.
		/// </summary>
		private void IntialiseAssemblyEntries()
		{
			_aggregateFunctions = new List<SysAggregateFunction>();
			_ddlTriggers = new List<SysAssemblyDdlTrigger>();
			_dmlTriggers = new List<SysAssemblyDmlTrigger>();
			_scalarFunctions = new List<SysAssemblyScalarFunction>();
			_storedProcedures = new List<SysAssemblyStoredProcedure>();
			_tableFunctions = new List<SysAssemblyTableFunction>();
			_types = new List<SysAssemblyType>();

			foreach (SysEntry se in Container.GetAssemblyOwnedEntries(_assemblyID))
			{
				if (se is SysAggregateFunction)
				{
					_aggregateFunctions.Add(se as SysAggregateFunction);
					continue;
				}

				if (se is SysAssemblyDdlTrigger)
				{
					_ddlTriggers.Add(se as SysAssemblyDdlTrigger);
					continue;
				}

				if (se is SysAssemblyDmlTrigger)
				{
					_dmlTriggers.Add(se as SysAssemblyDmlTrigger);
					continue;
				}

				if (se is SysAssemblyScalarFunction)
				{
					_scalarFunctions.Add(se as SysAssemblyScalarFunction);
					continue;
				}

				if (se is SysAssemblyStoredProcedure)
				{
					_storedProcedures.Add(se as SysAssemblyStoredProcedure);
					continue;
				}

				if (se is SysAssemblyTableFunction)
				{
					_tableFunctions.Add(se as SysAssemblyTableFunction);
					continue;
				}

				if (se is SysAssemblyType)
				{
					_types.Add(se as SysAssemblyType);
					continue;
				}
			}

			// The flag is set only after every list exists; if the container call throws, the flag
			// stays false and the next getter starts over with fresh lists.
			_assemblyEntriesInitialised = true;
		}

		/// <summary>
		/// Returns a list of types initialised from this <see cref="SysAssembly"/>.
		/// Reflection is performed on needed is not already done.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public List<SysAssemblyClass> Classes
		{
			get
			{
				// Check if we have reflected the assembly
				if (_classes == null)
				{
					// Not done - do it
					Reflect();
				}

				// Reflect() leaves _classes null when the container has no assembly for this ID;
				// an empty list is cached then, so that lookup is not repeated on later reads.
				return _classes ?? (_classes = new List<SysAssemblyClass>());
			}
		}

		/// <summary>
		/// Perform reflection on the assembly and populate the <see cref="Classes"/> list.
		/// </summary>
		public void Reflect()
		{
			// Looks the assembly up in the container by ID rather than using this instance's
			// Content, so a copy reflects the bytes the container holds.
			var sourceAssembly = Container.GetClassedObject(
				DatabaseObjectClass.Assembly, _assemblyID) as SysAssembly;

			// Check to see if we have an assembly
			if (sourceAssembly != null)
			{
				// Write assembly to temp file
				var tempFile = System.IO.Path.GetTempFileName();

				using (var tempFileStream = new System.IO.FileStream(tempFile, System.IO.FileMode.Create))
				{
					using (System.IO.BinaryWriter bwWriter = new System.IO.BinaryWriter(tempFileStream))
					{
						bwWriter.Write(sourceAssembly.Content);
					}
				}

				// The bytes are read back from the temp file and loaded from memory, so each call
				// gets its own assembly even when one with the same identity is already loaded. The
				// loaded assembly stays in the current application domain for the life of the
				// process.
				var reflected = Assembly.Load(System.IO.File.ReadAllBytes(tempFile));

				// And tidy up
				try
				{
					// Remove the file
					System.IO.File.Delete(tempFile);
				}
				catch
				{
				}

				// Reflect the assembly
				Reflect(reflected);
			}
		}

		/// <summary>
		/// Perform reflection on the supplied assembly and store the resulting classes in <see cref="Classes"/>.
		/// </summary>
		/// <param name="typeAssembly">The assembly to reflect.</param>
		public void Reflect(Assembly typeAssembly)
		{
			// Replaces any earlier result. GetTypes throws ReflectionTypeLoadException when a type
			// cannot load, and _classes is then left holding only the types added before the
			// failure.
			_classes = new List<SysAssemblyClass>();

			// Iterate over the types
			foreach (Type assemblyType in typeAssembly.GetTypes())
			{
				// Add it
				_classes.Add(new SysAssemblyClass(assemblyType, this));
			}
		}

		#endregion

		#region Private Properties

		private string _clrName = String.Empty;
		private int _principalID;
		private int _assemblyID;
		private AssemblyPermissionSet _permissionSet;
		private bool _isVisible;
		private byte[] _content;
		private bool _isUserDefined;
		private List<SysAssemblyReference> _assemblyReferences = new List<SysAssemblyReference>();
		private List<SysAssemblyClass> _classes;

		#endregion

		#region Public Properties

		public string Name
		{
			get { return _name; }
			set { _name = value; }
		}

		public int PrincipalID
		{
			get { return _principalID; }
			set { _principalID = value; }
		}

		public int AssemblyID
		{
			get { return _assemblyID; }
			set { _assemblyID = value; }
		}

		public string ClrName
		{
			get { return _clrName; }
			set { _clrName = value; }
		}

		public AssemblyPermissionSet PermissionSet
		{
			get { return _permissionSet; }
			set { _permissionSet = value; }
		}

		public bool IsVisible
		{
			get { return _isVisible; }
			set { _isVisible = value; }
		}

		public byte[] Content
		{
			get { return _content; }
			set { _content = value; }
		}

		public bool IsUserDefined
		{
			get { return _isUserDefined; }
			set { _isUserDefined = value; }
		}

		public List<SysAssemblyReference> AssemblyReferences
		{
			get { return _assemblyReferences; }
			set { _assemblyReferences = value; }
		}

		#endregion

		#region Public Access Methods

		/// <summary>
		/// Constructs a <see cref="SysAssembly"/> object.
		/// </summary>
		public SysAssembly()
		{ }

		/// <summary>
		/// Constructs a <see cref="SysAssembly"/> object and intializes the properties with the inputted <see cref="SysAssembly"/>.
		/// </summary>
		/// <param name="SourceObject">The <see cref="SysAssembly"/> to copy the properties from.</param>
		public SysAssembly(SysAssembly SourceObject)
		{
			Container = SourceObject.Container;
			_name = SourceObject.Name;
			_principalID = SourceObject.PrincipalID;
			_assemblyID = SourceObject.AssemblyID;
			_clrName = SourceObject.ClrName;
			_permissionSet = SourceObject.PermissionSet;
			_isVisible = SourceObject.IsVisible;
			_content = SourceObject.Content;
			_isUserDefined = SourceObject.IsUserDefined;

			for (int i = 0; i < SourceObject.AssemblyReferences.Count; i++)
			{
				_assemblyReferences.Add(new SysAssemblyReference(SourceObject.AssemblyReferences[i]));
			}
		}

		/// <summary>
		/// Constructs a <see cref="SysAssembly"/> object and initializes the properties with the current row in the inputted <see cref="IDataReader"/>.
		/// </summary>
		/// <param name="DataReader">The <see cref="IDataReader"/> to populate from.</param>
		private SysAssembly(IDataReader DataReader)
		{
			FromDataReader(DataReader);
		}

		/// <summary>
		/// Expects the reader on the first row of an assembly, with one row per reference and all
		/// rows of an assembly next to each other. Consumes the rows for this AssemblyID; it
		/// returns false when it stops on the first row of the next assembly, which the caller must
		/// read next without calling Read, and true once the reader is exhausted.
		/// </summary>
		public override bool FromDataReader(IDataReader dataReader)
		{
			// Get the name of the assembly
			if (!dataReader.IsDBNull((int)DataSource_SysAssemblies.eFieldOrdinals.Name))
			{
				_name = dataReader.GetString((int)DataSource_SysAssemblies.eFieldOrdinals.Name);
			}

			if (!dataReader.IsDBNull((int)DataSource_SysAssemblies.eFieldOrdinals.PrincipalID))
			{
				_principalID = dataReader.GetInt32((int)DataSource_SysAssemblies.eFieldOrdinals.PrincipalID);
			}

			if (!dataReader.IsDBNull((int)DataSource_SysAssemblies.eFieldOrdinals.AssemblyID))
			{
				_assemblyID = dataReader.GetInt32((int)DataSource_SysAssemblies.eFieldOrdinals.AssemblyID);
			}

			if (!dataReader.IsDBNull((int)DataSource_SysAssemblies.eFieldOrdinals.ClrName))
			{
				_clrName = dataReader.GetString((int)DataSource_SysAssemblies.eFieldOrdinals.ClrName);
			}

			if (!dataReader.IsDBNull((int)DataSource_SysAssemblies.eFieldOrdinals.PermissionSet))
			{
				_permissionSet = (AssemblyPermissionSet)dataReader.GetByte((int)DataSource_SysAssemblies.eFieldOrdinals.PermissionSet);
			}

			if (!dataReader.IsDBNull((int)DataSource_SysAssemblies.eFieldOrdinals.IsVisible))
			{
				_isVisible = dataReader.GetBoolean((int)DataSource_SysAssemblies.eFieldOrdinals.IsVisible);
			}

			if (!dataReader.IsDBNull((int)DataSource_SysAssemblies.eFieldOrdinals.Content))
			{
				// Get the length of the content size.
				long iLength = dataReader.GetBytes(
					(int)DataSource_SysAssemblies.eFieldOrdinals.Content, 0, null, 0, 0);
				_content = new byte[iLength];
				// Now get the data.
				iLength = dataReader.GetBytes(
					(int)DataSource_SysAssemblies.eFieldOrdinals.Content, 0, _content, 0, (Int32)iLength);
			}

			if (!dataReader.IsDBNull((int)DataSource_SysAssemblies.eFieldOrdinals.IsUserDefined))
			{
				_isUserDefined = dataReader.GetBoolean((int)DataSource_SysAssemblies.eFieldOrdinals.IsUserDefined);
			}

			// Get the reference on the current record before looping
			SysAssemblyReference oRef = new SysAssemblyReference();
			oRef.FromDataReader(dataReader);
			if (oRef.IsValid)
			{
				_assemblyReferences.Add(oRef);
			}

			// AssemblyID is read without a null check, so a null ID on the current row throws
			// here.
			Int32 iTestId = dataReader.GetInt32((Int32)DataSource_SysAssemblies.eFieldOrdinals.AssemblyID);
			// Get the remaining references
			while (dataReader.Read())
			{
				if (dataReader.GetInt32((Int32)DataSource_SysAssemblies.eFieldOrdinals.AssemblyID) != iTestId)
				{
					return false;
				}

				oRef = new SysAssemblyReference();
				oRef.FromDataReader(dataReader);
				if (oRef.IsValid)
				{
					_assemblyReferences.Add(oRef);
				}
			}

			return true;
		}

		/// <summary>
		/// Returns whether this <see cref="SysAssembly"/> and a corresponding <see cref="SysEntry"/> are equal.
		/// </summary>
		/// <param name="entry">The <see cref="SysEntry"/> to compare against.</param>
		/// <param name ="options">The options to use during the comparison.</param>
		/// <param name="additionalDifferences">Any externally generated differences to append to the result.</param>
		/// <param name="differenceFields">The fields that are different if the comparison fails.</param>
		/// <returns>True if the objects are equal, False otherwise.</returns>
		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			// Any other entry type counts as different and gives no field list.
			if (!(entry is SysAssembly))
			{
				differenceFields = null;
				return false;
			}
			SysAssembly oAssembly = entry as SysAssembly;

			List<SchemaDifferenceField> results = null;
			bool boolIdentical = true;

			if (!options.IgnoreObjectPrincipals)
			{
				// Principals are compared by name, not ID, because the two databases can give the
				// same owner different IDs.
				string thisPrincipal = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
				string thatPrincipal = oAssembly.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, oAssembly._principalID);

				if (!ComparisonHelper.CompareString(thisPrincipal, thatPrincipal, options.UseCaseSensitiveMatching))
				{
					if (results == null)
					{
						results = new List<SchemaDifferenceField>();
					}

					results.Add(new SchemaDifferenceField("PrincipalID", "principal_id", thisPrincipal, thatPrincipal, FieldDifferenceType.MainEntry));
					boolIdentical = false;
				}
			}

			if (!options.IgnorePermissionSets)
			{
				if (_permissionSet != oAssembly._permissionSet)
				{
					if (results == null)
					{
						results = new List<SchemaDifferenceField>();
					}

					results.Add(new SchemaDifferenceField("PermissionSet", "permission_set", _permissionSet.ToString(), oAssembly._permissionSet.ToString(), FieldDifferenceType.MainEntry));
					boolIdentical = false;
				}
			}

			if (_isVisible != oAssembly._isVisible)
			{
				if (results == null)
				{
					results = new List<SchemaDifferenceField>();
				}

				results.Add(new SchemaDifferenceField("IsVisible", "is_visible", _isVisible.ToString(), oAssembly._isVisible.ToString(), FieldDifferenceType.MainEntry));
				boolIdentical = false;
			}

			if (!ComparisonHelper.CompareBytes(_content, oAssembly._content))
			{
				if (results == null)
				{
					results = new List<SchemaDifferenceField>();
				}

				// Both strings read "System.Byte[]"; this field only flags that the content
				// differs and holds no values to show.
				results.Add(new SchemaDifferenceField("Content", "content", (_content ?? new byte[0]).ToString(), (oAssembly._content ?? new byte[0]).ToString(), FieldDifferenceType.MainEntry));
				boolIdentical = false;
			}

			// Null when every field matched; only filled when something differs.
			differenceFields = results;
			return boolIdentical;
		}

		#endregion

		#region Internal Properties

		[System.Xml.Serialization.XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				List<SysEntry> result = new List<SysEntry>();
				// The owning principal is the only dependency reported; referenced assemblies are
				// not listed.
				SysEntry principal = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);

				if (principal != null)
				{
					result.Add(principal);
				}

				return result;
			}
		}

		[System.Xml.Serialization.XmlIgnore]
		internal override SysEntry ParentObjectInternal
		{
			get { return Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID); }
		}

		#endregion

		#region Public Read-Only Properties

		/// <summary>
		/// Returns the major Id of the object.
		/// </summary>
		/// <value>The major id of the object.</value>
		[System.Xml.Serialization.XmlIgnore]
		public override Int32 ObjectMajorId
		{
			get { return _assemblyID; }
		}

		/// <summary>
		/// Returns the minor Id of the object. This is specific to the object type.
		/// </summary>
		/// <value>The minor id of the object.</value>
		[System.Xml.Serialization.XmlIgnore]
		public override Int32 ObjectMinorId
		{
			get { return 0; }
		}

		/// <summary>
		/// Returns the name of the object. For a schema qualified object this would only be the name.
		/// </summary>
		/// <value>The name of the object.</value>
		[System.Xml.Serialization.XmlIgnore]
		public override string ObjectName
		{
			get { return _name; }
		}

		/// <summary>
		/// Returns the major id of the parent object, if any.
		/// </summary>
		/// <value>The parent major id.</value>
		[System.Xml.Serialization.XmlIgnore]
		public override Int32 ParentObjectMajorId
		{
			get { return 0; }
		}

		/// <summary>
		/// Returns the schema id of the object, if any. This is used by schema scoped objects.
		/// </summary>
		/// <value>The schema id.</value>
		[System.Xml.Serialization.XmlIgnore]
		public override Int32 ObjectSchemaId
		{
			get { return 0; }
		}

		/// <summary>
		/// Returns the principal id of the object, if any.
		/// </summary>
		/// <value>The principal id of the object.</value>
		[System.Xml.Serialization.XmlIgnore]
		public override Int32 ObjectPrincipalId
		{
			get { return _principalID; }
		}

		[System.Xml.Serialization.XmlIgnore]
		public override DatabaseObjectClass ObjectClass
		{
			get { return DatabaseObjectClass.Assembly; }
		}
		
		[System.Xml.Serialization.XmlIgnore]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get { return DatabaseObjectSubClass.Assembly; }
		}

		/// <summary>
		/// Returns the minimum server version that this object type is valid for.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public override DatabaseServerVersion MinimumCompatibilityLevel
		{
			get { return DatabaseServerVersion.SqlServer2005; }
		}

		/// <summary>
		/// Returns whether the object is transactable, i.e. can be created or dropped in a transaction.
		/// </summary>
		/// <param name="serverVersion">The SQL Server version to check against.</param>
		/// <returns>True if the object is transactable, False otherwise.</returns>
		public override bool IsTransactable(DatabaseServerVersion serverVersion)
		{
			return true;
		}

		/// <summary>
		/// Returns whether the ordering of the objects supplied with this object's class are important during comparison.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public override bool RequiresDependencyChecking
		{
			get { return false; }
		}

		/// <summary>
		/// Returns the representative noun for the object.
		/// </summary>		
		[System.Xml.Serialization.XmlIgnore]
		public override string RepresentativeNoun
		{
			get { return "Assembly"; }
		}

		/// <summary>
		/// Returns the representative plural for the object.
		/// </summary>		
		[System.Xml.Serialization.XmlIgnore]
		public override string RepresentativePlural
		{
			get { return "Assemblies"; }
		}

		/// <summary>
		/// Returns the icon for this object.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public override System.Drawing.Image Icon
		{
			get { return Resources.SysAssembly; }
		}

		/// <summary>
		/// Gets whether the entry is able to be compared as a single entity.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public override bool IsComparable
		{
			// System assemblies and the built-in Microsoft.SqlServer.Types assembly, matched
			// without regard to case, are kept out of comparison.
			get { return _isUserDefined && !_name.Equals("Microsoft.SqlServer.Types", StringComparison.OrdinalIgnoreCase); }
		}

		/// <summary>
		/// Gets whether the entry has an owning entry.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public override bool HasOwner
		{
			get { return true; }
		}

		/// <summary>
		/// Gets whether the entry will have it's generated script qualified by its parent's schema (if applicable).
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public override bool IsSchemaScoped
		{
			get { return false; }
		}

		#endregion

		#region Public Methods

		/// <summary>
		/// Returns a collection of strings that contains the Transact-SQL script to construct this object, or a variation thereof.
		/// </summary>
		/// <param name="generationType">The type of script generation to occur.</param>
		/// <param name="options">The generation options governing the creation of the script, must not be null.</param>
		/// <param name="serverVersion">The SQL Server version to create the script for.</param>
		/// <returns>A script collection for constructing the object.</returns>
		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			if (options == null)
			{
				throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
			}

			var sb = new StringBuilder(256);
			var warnings = new List<ScriptGenerationWarning>(0);
			var batches = new List<string>();

			switch (generationType)
			{
				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:
					{
						// Create the base 
						sb.Append("CREATE ASSEMBLY ");
						sb.AppendLine(_name.DelimitSqlIdentifier());
						// Add authorization if specified
						string strPrincipalName = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
						if (!String.IsNullOrEmpty(strPrincipalName))
						{
							sb.Append("AUTHORIZATION ");
							sb.AppendLine(strPrincipalName.DelimitSqlIdentifier());
						}

						// Add visibility to end of create				
						sb.AppendLine("FROM");
						// Writes the content as a SQL binary literal; the assembly is created from
						// its bytes, not from a file on the server.
						sb.AppendLine(SqlObjectFormatter.GetFormattedSql(_content, String.Empty));
						sb.Append("WITH PERMISSION_SET = ");
						sb.Append(_permissionSet.GetSql());

						// Create honours the option to suppress the UNSAFE warning, while Alter
						// below always warns.
						if (_permissionSet == AssemblyPermissionSet.Unsafe && !options.DoNotWarnAboutUnsafeAssemblies)
						{
							warnings.Add(
								new ScriptGenerationWarning(
									ScriptGenerationWarningLevel.Medium,
									string.Format(
										System.Globalization.CultureInfo.CurrentCulture,
										Strings.SysAssembly_Assembly__0__is_specified_with_UNSAFE_access_,
										_name),
									this));
						}

						batches.Add(sb.ToString());

						// Revert to original state if the assembly was not originally visible.
						sb.Length = 0;
						sb.Append("ALTER ASSEMBLY ");
						sb.AppendLine(_name.DelimitSqlIdentifier());
						sb.AppendLine(_isVisible ? "WITH VISIBILITY = ON" : "WITH VISIBILITY = OFF");
						
						batches.Add(sb.ToString());
						break;
					}
				case ScriptGenerationType.Drop:
				case ScriptGenerationType.DropPostCreate:
					// Drop uses Append, not AppendLine, so the batch has no trailing newline.
					sb.Append("DROP ASSEMBLY ");
					sb.Append(_name.DelimitSqlIdentifier());
					batches.Add(sb.ToString());
					break;
				case ScriptGenerationType.Alter:
					sb.Append("ALTER ASSEMBLY ");
					sb.AppendLine(_name.DelimitSqlIdentifier());
					sb.AppendLine("FROM");
					// Alter sends the whole content again along with the permission set and
					// visibility, so a single ALTER brings all compared fields in line.
					sb.AppendLine(SqlObjectFormatter.GetFormattedSql(_content, String.Empty));
					sb.Append("WITH PERMISSION_SET = ");
					sb.Append(_permissionSet.GetSql());
					sb.Append(", VISIBILITY = ");
					sb.Append(_isVisible ? "ON" : "OFF");

					if (_permissionSet == AssemblyPermissionSet.Unsafe)
					{
						warnings.Add(
							new ScriptGenerationWarning(
								ScriptGenerationWarningLevel.Medium,
								string.Format(
									System.Globalization.CultureInfo.CurrentCulture,
									Strings.SysAssembly_Assembly__0__is_specified_with_UNSAFE_access_,
									_name),
								this));
					}

					batches.Add(sb.ToString());
					break;
			}

			return new ScriptStorage(batches, warnings, this, serverVersion, generationType);
		}

		/// <summary>
		/// Returns an Sql statement that may be executed to test the existence of the entry in the database.
		/// </summary>
		/// <remarks>
		/// Should the entry be of a form that does not require testing for existence, an empty string will be returned.
		/// </remarks>
		/// <param name="serverVersion">The type of the server to generate the presence check Sql for.</param>
		/// <returns>A presence check Sql statement.</returns>
		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			var sb = new StringBuilder(128);

			// The name goes into a quoted literal, so embedded single quotes are escaped first.
			sb.Append("SELECT * FROM [sys].[assemblies] ");
			sb.Append("WHERE ");
			sb.Append("[name] = '");
			sb.Append(_name.EscapeSqlQuotes());
			sb.Append("'");

			return sb.ToString();
		}

		#endregion

		#region Public Read-only Properties

		/// <summary>
		/// Returns The database compatibility level the object was added at.
		/// </summary>
		[System.Xml.Serialization.XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get { return DatabaseServerVersion.SqlServer2005; }
		}
		
		/// <summary>
		/// Returns whether the entry is supported on Azure Sql.
		/// </summary>
		public override bool IsSupportedOnAzure
		{
			get { return false; }
		}

		#endregion	
	}
}
