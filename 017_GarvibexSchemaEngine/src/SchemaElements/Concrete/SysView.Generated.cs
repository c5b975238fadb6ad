using System;
using System.Collections.Generic;
using System.Data;
using GarbeNix.Common.Helper;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Enumerations.SchemaElements;
using Garvibex.SchemaEngine.Interfaces.Extenders;
using System.Text;
using GarbeNix.Common.Sql;
using Garvibex.SchemaEngine.Properties;
using System.ComponentModel;
using System.Drawing;
using System.Xml.Serialization;
namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	// ReSharper disable InconsistentNaming
    [System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")] 	public partial class SysView : SysDefinableObject, IDataStorageObject, ITabularObject, ISchemaScopedObject, IEntry, IResolvableTarget
	{
		private string _name = string.Empty;
		private int _objectID;
		private int _principalID;
		private int _schemaID;	
		private bool _hasOpaqueMetadata;
		private bool _withCheckOption;
		private CompressibleString _definition = string.Empty;
		private bool _usesAnsiNulls;
		private bool _usesQuotedIdentifier;
		private bool _isSchemaBound;
		private bool _isRecompiled;
		private bool _nullOnNullInput;
		private int _executeAsPrincipalID;
		private bool _isUserView;
		private bool _hasInsteadOfTrigger;
		private List<DmlTriggerEvent> _insteadOfEvents;
		
		/// <summary>
		/// Initializes a new instance of the <see cref="SysView"/> class.
		/// </summary>
		public SysView()
			: base()
		{
		}
		
		/// <summary>
		/// Initializes a new instance of the <see cref="SysView"/> class.
		/// </summary>
		/// <param name="SourceObject"><see cref="SysView"/> to copy from.</param>
		public SysView(SysView SourceObject) : base()
		{
			
			this.Container = SourceObject.Container;
			
			_name = SourceObject.Name;
            _objectID = SourceObject.ObjectId;
            _principalID = SourceObject.PrincipalId;
            _schemaID = SourceObject.SchemaId;
            _hasOpaqueMetadata = SourceObject.HasOpaqueMetadata;
            _withCheckOption = SourceObject.WithCheckOption;
            _definition = SourceObject.Definition;
            _usesAnsiNulls = SourceObject.UsesAnsiNulls;
            _usesQuotedIdentifier = SourceObject.UsesQuotedIdentifier;
            _isSchemaBound = SourceObject.IsSchemaBound;
            _isRecompiled = SourceObject.IsRecompiled;
            _nullOnNullInput = SourceObject.NullOnNullInput;
            _executeAsPrincipalID = SourceObject.ExecuteAsPrincipalID;
            _isUserView = SourceObject.IsUserView;
            _hasInsteadOfTrigger = SourceObject.HasInsteadOfTrigger;

			
		}		
				
				
		private SysView(IDataReader DataReader) : base()
		{
			FromDataReader(DataReader);
		}								

		
		public override string Name
		{
			get
			{
				return _name;
			}
			
			set
			{
				_name = value;
			}
		}
		
		public override int ObjectId
		{
			get
			{
				return _objectID;
			}
			
			set
			{
				_objectID = value;
			}
		}
		
		public override int PrincipalId
		{
			get
			{
				return _principalID;
			}
			
			set
			{
				_principalID = value;
			}
		}
		
		public override int SchemaId
		{
			get
			{
				return _schemaID;
			}
			
			set
			{
				_schemaID = value;
			}
		}		
				
		public bool HasOpaqueMetadata
		{
			get
			{
				return _hasOpaqueMetadata;
			}
			
			set
			{
				_hasOpaqueMetadata = value;
			}
		}
		
		public bool WithCheckOption
		{
			get
			{
				return _withCheckOption;
			}
			
			set
			{
				_withCheckOption = value;
			}
		}
		
		public override string Definition
		{
			get
			{
				return _definition;
			}
			
			set
			{
				_definition = value;
			}
		}
		
		public override bool UsesAnsiNulls
		{
			get
			{
				return _usesAnsiNulls;
			}
			
			set
			{
				_usesAnsiNulls = value;
			}
		}
		
		public override bool UsesQuotedIdentifier
		{
			get
			{
				return _usesQuotedIdentifier;
			}
			
			set
			{
				_usesQuotedIdentifier = value;
			}
		}
		
		public override bool IsSchemaBound
		{
			get
			{
				return _isSchemaBound;
			}
			
			set
			{
				_isSchemaBound = value;
			}
		}
		
		public bool IsRecompiled
		{
			get
			{
				return _isRecompiled;
			}
			
			set
			{
				_isRecompiled = value;
			}
		}
		
		public bool NullOnNullInput
		{
			get
			{
				return _nullOnNullInput;
			}
			
			set
			{
				_nullOnNullInput = value;
			}
		}
		
		public int ExecuteAsPrincipalID
		{
			get
			{
				return _executeAsPrincipalID;
			}
			
			set
			{
				_executeAsPrincipalID = value;
			}
		}
		
		public bool IsUserView
		{
			get
			{
				return _isUserView;
			}
			
			set
			{
				_isUserView = value;
			}
		}
		
		public bool HasInsteadOfTrigger
		{
			get
			{
				return _hasInsteadOfTrigger;
			}
			
			set
			{
				_hasInsteadOfTrigger = value;
			}
		}				
				
		/// <summary>
		/// Retrieves the Property values from the DataReader passed in.
		/// </summary>
		/// <returns>IsDone flag.</returns>
		public override bool FromDataReader(IDataReader dataReader)
		{
			if (!dataReader.IsDBNull(0))
			{
				_name = dataReader.GetString(0);
			}
			if (!dataReader.IsDBNull(1))
			{
				_objectID = dataReader.GetInt32(1);
			}
			if (!dataReader.IsDBNull(2))
			{
				_principalID = dataReader.GetInt32(2);
			}
			if (!dataReader.IsDBNull(3))
			{
				_schemaID = dataReader.GetInt32(3);
			}
			if (!dataReader.IsDBNull(4))
			{
				_hasOpaqueMetadata = dataReader.GetBoolean(4);
			}
			if (!dataReader.IsDBNull(5))
			{
				_withCheckOption = dataReader.GetBoolean(5);
			}
			if (!dataReader.IsDBNull(6))
			{
				_definition = dataReader.GetString(6);
			}
			if (!dataReader.IsDBNull(7))
			{
				_usesAnsiNulls = dataReader.GetBoolean(7);
			}
			if (!dataReader.IsDBNull(8))
			{
				_usesQuotedIdentifier = dataReader.GetBoolean(8);
			}
			if (!dataReader.IsDBNull(9))
			{
				_isSchemaBound = dataReader.GetBoolean(9);
			}
			if (!dataReader.IsDBNull(10))
			{
				_isRecompiled = dataReader.GetBoolean(10);
			}
			if (!dataReader.IsDBNull(11))
			{
				_nullOnNullInput = dataReader.GetBoolean(11);
			}
			if (!dataReader.IsDBNull(12))
			{
				_executeAsPrincipalID = dataReader.GetInt32(12);
			}
			if (!dataReader.IsDBNull(13))
			{
				_isUserView = dataReader.GetBoolean(13);
			}
			if (!dataReader.IsDBNull(14))
			{
				_hasInsteadOfTrigger = dataReader.GetBoolean(14);
			}
			return !dataReader.Read();
		}				
				
				
		/// <summary>
		/// Comparison entry point.  Compares the values of the current and supplied instances.
		/// </summary>
		public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
		{
			if (!(entry is SysView))
			{
				differenceFields = null;
				return false;
			}

			var sysView = entry as SysView;
			List<SchemaDifferenceField> foundDifferenceFields = null;
			var returnVal = true;
				
			if (!options.IgnoreObjectPrincipals)
			{
      var thisPrincipalName = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
      var otherPrincipalName = sysView.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, sysView._principalID);
				if (
					!ComparisonHelper.CompareString(thisPrincipalName, otherPrincipalName, options.UseCaseSensitiveMatching))
				{
                    if (foundDifferenceFields == null)
                    {
                        foundDifferenceFields = new List<SchemaDifferenceField>();
                    }
                    foundDifferenceFields.Add(new SchemaDifferenceField("PrincipalID", "principal_id", thisPrincipalName, otherPrincipalName, FieldDifferenceType.MainEntry));
					returnVal = false;
				}
			}
			
			var thisSchemaName = Container.GetClassedObjectName(DatabaseObjectClass.Schema, _schemaID);
			var otherSchemaName = sysView.Container.GetClassedObjectName(DatabaseObjectClass.Schema, sysView._schemaID);
			if (
				!ComparisonHelper.CompareString(thisSchemaName, otherSchemaName, options.UseCaseSensitiveMatching))
			{
                if (foundDifferenceFields == null)
                {
                    foundDifferenceFields = new List<SchemaDifferenceField>();
                }
                foundDifferenceFields.Add(new SchemaDifferenceField("SchemaID", "schema_id", thisSchemaName, otherSchemaName, FieldDifferenceType.MainEntry));
				returnVal = false;
			}				
				
			
			if (_hasOpaqueMetadata != sysView._hasOpaqueMetadata)
			{
                if (foundDifferenceFields == null)
                {
                    foundDifferenceFields = new List<SchemaDifferenceField>();
                }
				foundDifferenceFields.Add(new SchemaDifferenceField("HasOpaqueMetadata", "has_opaque_metadata", _hasOpaqueMetadata.ToString(), sysView._hasOpaqueMetadata.ToString(), FieldDifferenceType.MainEntry));
				returnVal = false;
			}
			
			if (!options.IgnoreWithCheckOption && _withCheckOption != sysView._withCheckOption)
			{
                if (foundDifferenceFields == null)
                {
                    foundDifferenceFields = new List<SchemaDifferenceField>();
                }
				foundDifferenceFields.Add(new SchemaDifferenceField("WithCheckOption", "with_check_option", _withCheckOption.ToString(), sysView._withCheckOption.ToString(), FieldDifferenceType.MainEntry));
				returnVal = false;
			}
			
			if (ComparisonHelper.CompareText(_definition, sysView._definition, options, false, this, sysView))
			{
                if (foundDifferenceFields == null)
                {
                    foundDifferenceFields = new List<SchemaDifferenceField>();
                }
				foundDifferenceFields.Add(new SchemaDifferenceField("Definition", "definition", _definition, sysView._definition, FieldDifferenceType.MainEntry));
				returnVal = false;
			}
			
			if (!options.IgnoreAnsiNulls && _usesAnsiNulls != sysView._usesAnsiNulls)
			{
                if (foundDifferenceFields == null)
                {
                    foundDifferenceFields = new List<SchemaDifferenceField>();
                }
				foundDifferenceFields.Add(new SchemaDifferenceField("UsesAnsiNulls", "uses_ansi_nulls", _usesAnsiNulls.ToString(), sysView._usesAnsiNulls.ToString(), FieldDifferenceType.MainEntry));
				returnVal = false;
			}
			
			if (!options.IgnoreQuotedIdentifier && _usesQuotedIdentifier != sysView._usesQuotedIdentifier)
			{
                if (foundDifferenceFields == null)
                {
                    foundDifferenceFields = new List<SchemaDifferenceField>();
                }
				foundDifferenceFields.Add(new SchemaDifferenceField("UsesQuotedIdentifier", "uses_quoted_identifier", _usesQuotedIdentifier.ToString(), sysView._usesQuotedIdentifier.ToString(), FieldDifferenceType.MainEntry));
				returnVal = false;
			}
			
			if (!options.IgnoreSchemaBinding && _isSchemaBound != sysView._isSchemaBound)
			{
                if (foundDifferenceFields == null)
                {
                    foundDifferenceFields = new List<SchemaDifferenceField>();
                }
				foundDifferenceFields.Add(new SchemaDifferenceField("IsSchemaBound", "is_schema_bound", _isSchemaBound.ToString(), sysView._isSchemaBound.ToString(), FieldDifferenceType.MainEntry));
				returnVal = false;
			}
			
			if (!options.IgnoreWithRecompile && _isRecompiled != sysView._isRecompiled)
			{
                if (foundDifferenceFields == null)
                {
                    foundDifferenceFields = new List<SchemaDifferenceField>();
                }
				foundDifferenceFields.Add(new SchemaDifferenceField("IsRecompiled", "is_recompiled", _isRecompiled.ToString(), sysView._isRecompiled.ToString(), FieldDifferenceType.MainEntry));
				returnVal = false;
			}
			
			if (!options.IgnoreNullOnNullInput && _nullOnNullInput != sysView._nullOnNullInput)
			{
                if (foundDifferenceFields == null)
                {
                    foundDifferenceFields = new List<SchemaDifferenceField>();
                }
				foundDifferenceFields.Add(new SchemaDifferenceField("NullOnNullInput", "null_on_null_input", _nullOnNullInput.ToString(), sysView._nullOnNullInput.ToString(), FieldDifferenceType.MainEntry));
				returnVal = false;
			}
				
			if (!options.IgnoreObjectExecuteAsPrincipals)
			{
    var thisExecuteAsPrincipalName = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
    var otherExecuteAsPrincipalName = sysView.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, sysView._executeAsPrincipalID);
				if (
					!ComparisonHelper.CompareString(thisExecuteAsPrincipalName, otherExecuteAsPrincipalName, options.UseCaseSensitiveMatching))
				{
                    if (foundDifferenceFields == null)
                    {
                        foundDifferenceFields = new List<SchemaDifferenceField>();
                    }
                    foundDifferenceFields.Add(new SchemaDifferenceField("ExecuteAsPrincipalID", "execute_as_principal_id", thisExecuteAsPrincipalName, otherExecuteAsPrincipalName, FieldDifferenceType.MainEntry));
					returnVal = false;
				}
			}

            differenceFields = foundDifferenceFields;
            return returnVal;
		}
						
		
		[XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				var objectList = new List<SysEntry>();
				var currentObject1 = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
				if (currentObject1 != null) objectList.Add(currentObject1);
				var currentObject2 = Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID);
				if (currentObject2 != null) objectList.Add(currentObject2);
				var currentObject3 = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _executeAsPrincipalID);
				if (currentObject3 != null) objectList.Add(currentObject3);
				objectList.AddRange(ReferencedExecutableObjects);
				objectList.AddRange(TabularObjectExtender.ReferencedObjects(this));
				return objectList;
			}
		}
		
		[XmlIgnore]
		internal override SysEntry ParentObjectInternal
		{
			get
			{
				return Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID);
			}
		}
		
		/// <summary>
		/// Gets an integer to be used as a database server-assigned object ID.
		/// </summary>
		[XmlIgnoreAttribute()]
		public override int ObjectMajorId
		{
			get
			{
				return _objectID;
			}
		}
		
		/// <summary>
		/// Gets an integer to be used as a database server-assigned object minor ID.
		/// </summary>
		[XmlIgnoreAttribute()]
		public override int ObjectMinorId
		{
			get
			{
				return 0;
			}
		}
		
		/// <summary>
		/// Gets the name of the object
		/// </summary>
		[XmlIgnoreAttribute()]
		public override string ObjectName
		{
			get
			{
				return _name;
			}
		}
		
		/// <summary>
		/// Gets the object major id of the parent object
		/// </summary>
		[XmlIgnoreAttribute()]
		public override int ParentObjectMajorId
		{
			get
			{
				return 0;
			}
		}
		
		/// <summary>
		/// Gets the schema of the object.
		/// </summary>
		[XmlIgnoreAttribute()]
		public override int ObjectSchemaId
		{
			get
			{
				return _schemaID;
			}
		}
		
		[XmlIgnoreAttribute()]
		public override int ObjectPrincipalId
		{
			get
			{
				return _principalID;
			}
		}
		
		/// <summary>
		/// Gets the <see cref="DatabaseObjectClass"/> of the object.
		/// </summary>
		[XmlIgnoreAttribute()]
		public override DatabaseObjectClass ObjectClass
		{
			get
			{
				return DatabaseObjectClass.ObjectOrColumn;
			}
		}
		
		/// <summary>
		/// Gets the <see cref="DatabaseObjectSubClass"/> of the object.
		/// </summary>
		[XmlIgnoreAttribute()]
		public override DatabaseObjectSubClass ObjectSubClass
		{
			get
			{
				return DatabaseObjectSubClass.View;
			}
		}
		
		/// <summary>
		/// Gets the minimum <see cref="DatabaseServerVersion"/> the object is compatible with.
		/// </summary>
		[XmlIgnoreAttribute()]
		public override DatabaseServerVersion MinimumCompatibilityLevel
		{
			get
			{
				return DatabaseServerVersion.SqlServer2000;
			}
		}			
		

		/// <summary>
		/// Returns a value indicating whether the object can be used in the context of a transaction.
		/// </summary>
		public override bool IsTransactable(DatabaseServerVersion serverVersion)
		{
			return !ContainsFullTextIndexReference;
		}
				
		/// <summary>
		/// Gets a value indicating whether the object requires dependency checking.
		/// </summary>
		[XmlIgnoreAttribute()]
		public override bool RequiresDependencyChecking
		{
			get
			{
				return true;
			}
		}
				
		/// <summary>
		/// Gets a singular description used to represent the object class.
		/// </summary>
		[XmlIgnoreAttribute()]
		public override string RepresentativeNoun
		{
			get
			{
				return "View";
			}
		}
		
		/// <summary>
		/// Gets a plural description used to represent the object class.
		/// </summary>
		[XmlIgnoreAttribute()]
		public override string RepresentativePlural
		{
			get
			{
				return "Views";
			}
		}
		
	
		/// <summary>
		/// Gets an icon used to represent the object.
		/// </summary>
		[XmlIgnoreAttribute()]
		public override Image Icon
		{
			get
			{
				return Resources.SysView;
			}
		}
		
		/// <summary>
		/// Gets a value indicating whether the object is comparable.
		/// </summary>
		[XmlIgnoreAttribute()]
		public override bool IsComparable
		{
			get
			{
				return _isUserView;
			}
		}
				
		/// <summary>
		/// Gets a value indicating whether the object has an owner assigned to it.
		/// </summary>
		[XmlIgnoreAttribute()]
		public override bool HasOwner
		{
			get
			{
				return true;
			}
		}
		
		/// <summary>
		/// Gets a value indicating whether the object must be created within the namespace of a specific database schema.
		/// </summary>
		[XmlIgnoreAttribute()]
		public override bool IsSchemaScoped
		{
			get
			{
				return true;
			}
		}
		
		/// <summary>
		/// Gets SQL query to determine if this object currently exists on the upstream datasource
		/// </summary>
		public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
		{
			var sb = new StringBuilder(128);
			
            if (serverVersion == DatabaseServerVersion.SqlServer2000)
            {
				sb.Append("SELECT * FROM [sysobjects] ");
				sb.Append("WHERE ");
				sb.Append("[id] = OBJECT_ID(N'");
				sb.Append(ObjectQualifiedName.EscapeSqlQuotes());
				sb.Append("')");
				sb.Append(" AND OBJECTPROPERTY([id], 'IsView') = 1");
			}
            else
            {
				sb.Append("SELECT * FROM [sys].[views] ");
				sb.Append("WHERE ");
				sb.Append("[object_id] = OBJECT_ID(N'");
				sb.Append(ObjectQualifiedName.EscapeSqlQuotes());
				sb.Append("')");
				sb.Append(" AND OBJECTPROPERTY([object_id], 'IsView') = 1");
			
			}
			
			return sb.ToString();
		}
		
		/// <summary>
		/// Gets the <see cref="DatabaseServerVersion"/> of the current object. 
		/// Returns the <see cref="DatabaseServerVersion"/> in which this object was introduced or was enhanced.
		/// </summary>
		[XmlIgnoreAttribute()]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get
			{
				return DatabaseServerVersion.SqlServer2000;
			}
		}				
	}
}
