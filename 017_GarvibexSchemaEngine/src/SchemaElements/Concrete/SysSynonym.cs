using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Xml.Serialization;
using GarbeNix.Common.Sql;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Interfaces;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	[System.CodeDom.Compiler.GeneratedCodeAttribute("SchemaEngineCodeGenerator", "1")]	
	public sealed class SysSynonym : SysObject, IResolvableObject, IEntry
	{
		#region \ Members \
		private string _name = string.Empty;
		private IResolvedObject _resolvedObjectCache;
		private int _objectID;
		private int _principalID;
		private int _schemaID;
        private string _baseObjectName = string.Empty;
		#endregion			
		
		#region \ Properties \
		
		#region IResolvableObject Members
		
		/// <summary>
		/// A SysEntry stored in the _resolvedObjectCache.
		/// </summary>
		[XmlIgnore()] // Ignore
		public SysEntry ResolvedEntry
		{
			get
			{
				if (_resolvedObjectCache != null)
				{
					SysEntry entry = _resolvedObjectCache as SysEntry;
					if (entry != null)
					{
						return entry;
					}
				}
				return null;
			}
		}
		
		/// <summary>
		/// Resolves the name based on the desired schema file. This call will
		/// cache the found schema's another call to this method.
		/// </summary>
		public IResolvedObject Resolve(ComparisonOptions options)
		{
			// Quick check for resolved object.
			if (_resolvedObjectCache != null)
			{
				return _resolvedObjectCache;
			}
			// So, _baseObjectName needs to be a 3-tuple name. We know that the schema assumption is accurate
			// so from here we can compare the matching schema, and get the object name.
			string[] objectParts = _baseObjectName.SplitToSqlIdentifierParts();
			
			if (objectParts.Length > 2)
			{
				if (objectParts.Length == 3)
				{
					// Compare 1, if match we have a foreign database, match other two and exit.
					if (!Container.Matches(String.Empty, objectParts[0]))
					{
						return null;
					}
					// Now search for the container x 2
					return ResolveObject(Container, objectParts[1], objectParts[2], options);
				}
				else if (objectParts.Length == 4)
				{
					// Server out of scope, look for database container, schema and object.
					if (!Container.Matches(objectParts[0], objectParts[1]))
					{
						return null;
					}
					return ResolveObject(Container, objectParts[2], objectParts[3], options);
				}
				else
				{
					return null;
				}
			}
			else if (objectParts.Length == 1)
			{
				return ResolveObject(Container, string.Empty, objectParts[0], options);
			}
			else
			{
				return ResolveObject(Container, objectParts[0], objectParts[1], options);
			}
		}
		
		/// <summary>
		/// Using a specified resolver, finds the object that this synonym points to using the
		/// internal name as a basis for searching.
		/// </summary>
		public IResolvedObject Resolve(IContainerResolver resolver)
		{
			// Quick check for resolved object.
			if (_resolvedObjectCache != null)
			{
				return _resolvedObjectCache;
			}
			// So, _baseObjectName needs to be a 3-tuple name. We know that the schema assumption is accurate
			// so from here we can compare the matching schema, and get the object name.
			string[] objectParts = _baseObjectName.SplitToSqlIdentifierParts();
			
			if (objectParts.Length > 2)
			{
				// we have a foreign object?
				SchemaContainer sc;
				if (objectParts.Length == 3) // Server do not matter
				{
					// Search for the container first.
					sc = resolver.ResolveContainer(Container.ServerName, objectParts[0]);
					return ResolveObject(sc, objectParts[1], objectParts[2], resolver.ComparisonOptions); // schema, object
				}
				else if (objectParts.Length == 4)
				{
					sc = resolver.ResolveContainer(objectParts[0], objectParts[1]);
					return ResolveObject(sc, objectParts[2], objectParts[3], resolver.ComparisonOptions); // schema, object
				}
				else
				{
					return null; // Invalid length supplied.
				}
			}
			if (objectParts.Length == 1)
			{
				return ResolveObject(Container, string.Empty, objectParts[0], resolver.ComparisonOptions);
			}
			else // 2 = schema assumed.
			{
				return ResolveObject(Container, objectParts[0], objectParts[1], resolver.ComparisonOptions);
			}
		}

		private IResolvedObject ResolveObject(SchemaContainer sc, string schemaName, string objectName, ComparisonOptions options)
		{
			if (sc == null)
			{
				return null;
			}

			SysEntry entry;
			if (string.IsNullOrEmpty(schemaName)) // empty?
			{
				entry = sc.GetEntryByClassSchemaAndName(DatabaseObjectClass.ObjectOrColumn, schemaName, objectName, options);
				if (entry == null)
				{
					foreach (SysEntry e in sc.GetEntryListByClassAndName(DatabaseObjectClass.ObjectOrColumn, objectName, options).Where(se => se is IResolvableTarget))
					{
						entry = e;
						break;
					}
				}
			}
			else // no
			{
				entry = sc.GetEntryByClassSchemaAndName(DatabaseObjectClass.ObjectOrColumn, schemaName, objectName, options);
			}
			IResolvableTarget target = entry as IResolvableTarget;
			if (target != null)
			{
				_resolvedObjectCache = target.GetResolvedObject(this);
				return _resolvedObjectCache;
			}
			else
			{
				return null;
			}
		}
		#endregion
		
		public override string Name 
		{
			get { return _name; }
			set { _name = value; }
		}

		public override int ObjectId 
		{
			get { return _objectID; }
			set { _objectID = value; }
		}

		public override int PrincipalId 
		{
			get { return _principalID; }
			set { _principalID = value; }
		}

		public override int SchemaId 
		{
			get { return _schemaID; }
			set { _schemaID = value; }
		}

		public string BaseObjectName 
		{
			get { return _baseObjectName; }
			set { _baseObjectName = value; }
		}

		#endregion
		
		#region \ Constructors \
		
		/// <summary>
		/// Default constructor for a sqlsynonym
		/// </summary>
		public SysSynonym()
		{
		}

		/// <summary>
		/// Copy constructor for a sqlsynonym
		/// </summary>
		public SysSynonym(SysSynonym SourceObject)
		{
			// Container information.
			this.Container = SourceObject.Container;

			_name = SourceObject.Name;
			_objectID = SourceObject.ObjectId;
			_principalID = SourceObject.PrincipalId;
			_schemaID = SourceObject.SchemaId;
			_baseObjectName = SourceObject.BaseObjectName;
		}

		/// <summary>
		/// Creates a new sqlsynonym from a IDataReader Instance
		/// </summary>
		private SysSynonym(IDataReader DataReader)
		{
			FromDataReader(DataReader);
		}
		#endregion
		
		#region \ Methods \		 

		/// <summary>
		/// Reads the values from a record in an IDataReader into the entity
		/// </summary>
		public override bool FromDataReader(IDataReader dataReader)
		{
			// Name
			if (!(dataReader.IsDBNull(0))) _name = dataReader.GetString(0);

			// ObjectID
			if (!(dataReader.IsDBNull(1))) _objectID = dataReader.GetInt32(1);

			// PrincipalID
			if (!(dataReader.IsDBNull(2))) _principalID = dataReader.GetInt32(2);

			// SchemaID
			if (!(dataReader.IsDBNull(3))) _schemaID = dataReader.GetInt32(3);

			// base_object_name
			if (!(dataReader.IsDBNull(4))) _baseObjectName = dataReader.GetString(4);
			return !dataReader.Read();
		}

		/// <summary>
		/// Checks for equality between two SqlSynonym objects.
		/// </summary>
		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if (!(entry is SysSynonym))
			{
				// Not an object of the right type.

				differenceFields = null;
				return false;
			}

			SysSynonym comparisonEntry = entry as SysSynonym;

			List<SchemaDifferenceField> differences = null;			
			bool isEqual = true;	
					
			if (!options.IgnoreObjectPrincipals)
			{
				string principalName = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);		
				string comparisonPrincipalName = comparisonEntry.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, comparisonEntry._principalID);			
					
				// Both Null, or Value Equal
				if (!ComparisonHelper.CompareString(principalName, comparisonPrincipalName, options.UseCaseSensitiveMatching))
				{	
					// Values not equal		 
					if (differences == null)
					{
						differences = new List<SchemaDifferenceField>();
					}
					
					differences.Add(new SchemaDifferenceField("PrincipalID", "principal_id", principalName, comparisonPrincipalName, FieldDifferenceType.MainEntry));

					isEqual = false;
				}					
			}		

			string schemaName = Container.GetClassedObjectName(DatabaseObjectClass.Schema, _schemaID);		
			string comparisonSchemaName = comparisonEntry.Container.GetClassedObjectName(DatabaseObjectClass.Schema, comparisonEntry._schemaID);			
				
			// Both Null, or Value Equal
			if (!ComparisonHelper.CompareString(schemaName, comparisonSchemaName, options.UseCaseSensitiveMatching))
			{	
				// Values not equal		 
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}
				
				differences.Add(new SchemaDifferenceField("SchemaID", "schema_id", schemaName, comparisonSchemaName, FieldDifferenceType.MainEntry));

				isEqual = false;
			}					
						
			if (!ComparisonHelper.CompareString(_baseObjectName, comparisonEntry._baseObjectName, options.UseCaseSensitiveMatching))
			{	
				// Values not equal		 
				if (differences == null)
				{
					differences = new List<SchemaDifferenceField>();
				}
				
				differences.Add(new SchemaDifferenceField("BaseObjectName", "base_object_name", _baseObjectName, comparisonEntry._baseObjectName, FieldDifferenceType.MainEntry));

				isEqual = false;
			}					

			// Done.
			differenceFields = differences;
			return isEqual;
		}

        #endregion

		#region \ Dependency Checking \
		[XmlIgnore()] // Ignore
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{			
				List<SysEntry> objects = new List<SysEntry>();
					
				SysEntry referencedObject;
				
				referencedObject = this.Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
				if (referencedObject != null)
				{
					objects.Add(referencedObject);
				}
					
				referencedObject = this.Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID);
				if (referencedObject != null)
				{
					objects.Add(referencedObject);
				}
					
										
				return objects;
			}
		}
		#endregion
		
		#region \ Static Properties
		[XmlIgnore()] // Ignore
		internal override SysEntry ParentObjectInternal
		{
			get
			{
				return null;
			}
		}
					
		[XmlIgnore()]			
		public override int ObjectMajorId
		{
			get
			{				
				return _objectID;
			}
		}
						
		[XmlIgnore()]			
		public override int ObjectMinorId
		{
			get
			{				
				return 0;
			}
		}
						
		[XmlIgnore()]			
		public override string ObjectName
		{
			get
			{				
				return Name;
			}
		}
			
		[XmlIgnore()]			
		public override int ParentObjectMajorId
		{
			get
			{				
				return 0;
			}
		}
						
		[XmlIgnore()]			
		public override int ObjectSchemaId
		{
			get
			{				
				return _schemaID;
			}
		}
					
		[XmlIgnore()]			
		public override int ObjectPrincipalId
		{
			get
			{				
				return _principalID;
			}
		}
					
		[XmlIgnore()]			
		public override DatabaseObjectClass ObjectClass
		{
			get
			{				
				return DatabaseObjectClass.ObjectOrColumn;
			}
		}
			
		[XmlIgnore()]			
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get
			{				
				return DatabaseObjectSubClass.Synonym;
			}
		}
				
		[XmlIgnore()]			
		public override DatabaseServerVersion MinimumCompatibilityLevel
		{
			get
			{				
				return DatabaseServerVersion.SqlServer2005;
			}
		}
		
		public override bool IsTransactable(DatabaseServerVersion serverVersion)
		{
			return true;
		}
							
		[XmlIgnore()]			
		public override bool RequiresDependencyChecking
		{
			get
			{				
				return false;
			}
		}
					
		[XmlIgnore()]			
		public override string RepresentativeNoun
		{
			get
			{				
				return "Synonym";
			}
		}
					
		[XmlIgnore()]			
		public override string RepresentativePlural
		{
			get
			{				
				return "Synonyms";
			}
		}
					
		[XmlIgnore()]			
		public override System.Drawing.Image Icon
		{
			get
			{				
				return Garvibex.SchemaEngine.Properties.Resources.SysSynonym;
			}
		}
					
		[XmlIgnore()]			
		public override bool IsComparable
		{
			get
			{				
				return true;
			}
		}
					
		[XmlIgnore()]			
		public override bool HasOwner
		{
			get
			{				
				return true;
			}
		}
					
		[XmlIgnore()]			
		public override bool IsSchemaScoped
		{
			get
			{				
				return true;
			}
		}

		[XmlIgnore()]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get
			{
				return DatabaseServerVersion.SqlServer2005;
			}
		}
										
		#endregion
		
		#region \ Scripting \
		
		/// <summary>
		/// Generates a SQL script that corresponds to the current values stored in the SQLSynonym object.
		/// </summary>
		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			if (options == null)
			{
				throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
			}
			
			StringBuilder builder = new StringBuilder(256);
			List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);
			
			switch(generationType)
			{
				case ScriptGenerationType.Drop:
				case ScriptGenerationType.DropPostCreate:
					{
						// Drop
						builder.Append("DROP SYNONYM ");
						builder.Append(ObjectSchemaName.DelimitSqlIdentifier());
						builder.Append(".");
						builder.Append(_name.DelimitSqlIdentifier());
						break;
					}
				case ScriptGenerationType.Create:
				case ScriptGenerationType.CreatePostRestore:
					{
						// Create
						builder.Append("CREATE SYNONYM ");
						builder.Append(ObjectSchemaName.DelimitSqlIdentifier());
						builder.Append(".");
						builder.AppendLine(_name.DelimitSqlIdentifier());
						builder.Append("FOR ");
						builder.Append(_baseObjectName);
						break;
					}
			}
			return new ScriptStorage(new string[]{builder.ToString()}, warnings, this, serverVersion, generationType);
		}

		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			StringBuilder builder = new StringBuilder(128);
			
			builder.Append("SELECT * FROM [sys].[synonyms] ");			
			builder.Append("WHERE ");
			builder.Append("[name] = '");
			builder.Append(_name.EscapeSqlQuotes());
			builder.Append("'");			
			
			return builder.ToString();
		}
		#endregion
	}
}
