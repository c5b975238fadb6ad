#define TRACE
using System;
using System.Linq;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Data;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Enumerations.SchemaElements;
using Garvibex.SchemaEngine.Exceptions;
using System.Xml.Serialization;
using GarbeNix.Common.Sql;
using GarbeNix.Common.Sql.Helper;
using System.Text;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	[System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public sealed class SysPlanGuide : SysEntry
	{
        public override bool CanAlter(IList<SchemaDifferenceField> differenceFields, SynchronizationDirection direction, out ScriptGenerationType alternateScriptGenerationType)
        {
            alternateScriptGenerationType = ScriptGenerationType.Alter;
            return differenceFields.All(sdf => sdf.FieldName == "IsDisabled");
        }

		#region Entry Support Properties

        [XmlIgnore]
        public override AlterGenerationSupport SupportsAlter
        {
            get { return AlterGenerationSupport.Extended; }
        }

		#endregion Entry Support Properties

		#region Properties

		private int _planGuideID = default(int);

        public int PlanGuideID
        {
            get { return _planGuideID; }
            set { this._planGuideID = value; }
        }

		private string _name = string.Empty;

        public string Name
        {
            get { return _name; }
            set { this._name = value; }
        }

		private bool _isDisabled = default(bool);

        public bool IsDisabled
        {
            get { return _isDisabled; }
            set { this._isDisabled = value; }
        }

		private string _queryText = string.Empty;

        public string QueryText
        {
            get { return _queryText; }
            set { this._queryText = value; }
        }

		private PlanGuideScopeType _scopeType = default(PlanGuideScopeType);

        public PlanGuideScopeType ScopeType
        {
            get { return _scopeType; }
            set { this._scopeType = value; }
        }

		private int _scopeObjectID = default(int);

        public int ScopeObjectID
        {
            get { return _scopeObjectID; }
            set { this._scopeObjectID = value; }
        }

		private string _scopeBatch = string.Empty;

        public string ScopeBatch
        {
            get { return _scopeBatch; }
            set { this._scopeBatch = value; }
        }

		private string _parameters = string.Empty;

        public string Parameters
        {
            get { return _parameters; }
            set { this._parameters = value; }
        }

		private string _hints = string.Empty;

        public string Hints
        {
            get { return _hints; }
            set { this._hints = value; }
        }

		#endregion Properties

        #region Constructors

		public SysPlanGuide()
			: base()
		{
		}

		public SysPlanGuide(SysPlanGuide SourceObject)
			: base()
		{
			this.Container = SourceObject.Container;
            this._planGuideID = SourceObject.PlanGuideID;
            this._name = SourceObject.Name;
            this._isDisabled = SourceObject.IsDisabled;
            this._queryText = SourceObject.QueryText;
            this._scopeType = SourceObject.ScopeType;
            this._scopeObjectID = SourceObject.ScopeObjectID;
            this._scopeBatch = SourceObject.ScopeBatch;
            this._parameters = SourceObject.Parameters;
            this._hints = SourceObject.Hints;
		}

		private SysPlanGuide(
			IDataReader DataReader)
		{
			this.FromDataReader(DataReader);
		}
		#endregion Constructors

        #region ISchemaEntryPopulation Implementation
		/// <summary>
		/// Populates the entry from the current record of the data reader and advances the reader
		/// </summary>
		/// <param name="dataReader">
		/// The data reader containing a record set resulting from the requesting query.
		/// </param>
		public override bool FromDataReader(IDataReader dataReader)
		{
			if (dataReader.IsDBNull(0) == false)
				_planGuideID = dataReader.GetInt32(0);
			if (dataReader.IsDBNull(1) == false)
				_name = dataReader.GetString(1);
			if (dataReader.IsDBNull(2) == false)
				_isDisabled = dataReader.GetBoolean(2);
			if (dataReader.IsDBNull(3) == false)
				_queryText = dataReader.GetString(3);
			if (dataReader.IsDBNull(4) == false)
				_scopeType = (PlanGuideScopeType)dataReader.GetByte(4);
			if (dataReader.IsDBNull(5) == false)
				_scopeObjectID = dataReader.GetInt32(5);
			if (dataReader.IsDBNull(6) == false)
				_scopeBatch = dataReader.GetString(6);
			if (dataReader.IsDBNull(7) == false)
				_parameters = dataReader.GetString(7);
			if (dataReader.IsDBNull(8) == false)
				_hints = dataReader.GetString(8);
			return (dataReader.Read() == false);
		}
        #endregion ISchemaEntryPopulation Implementation

        #region ISchemaObject Implementation
		public override bool IsEqualTo(
			SysEntry entry,
			ComparisonOptions options,
			IList<SchemaDifference> additionalDifferences,
			out IList<SchemaDifferenceField> differenceFields)
		{
			if ((entry is SysPlanGuide) == false)
			{
				differenceFields = null;
				return false;
			}
			SysPlanGuide otherObject = (entry as SysPlanGuide);

			List<SchemaDifferenceField> differences = null;
			bool equals = true;
			if (options.IgnoreWithNoCheck == false && this._isDisabled != otherObject._isDisabled)
			{
				if (differences == null)
					differences = new List<SchemaDifferenceField>();
                differences.Add(new SchemaDifferenceField("IsDisabled", "is_disabled", _isDisabled.ToString(), otherObject._isDisabled.ToString(), FieldDifferenceType.MainEntry));
				equals = false;
			}
			if (ComparisonHelper.CompareString(this._queryText, otherObject._queryText, options.UseCaseSensitiveMatching) == false)
			{
				if (differences == null)
					differences = new List<SchemaDifferenceField>();
                differences.Add(new SchemaDifferenceField("QueryText", "query_text", _queryText, otherObject._queryText, FieldDifferenceType.MainEntry));
				equals = false;
			}
			if (this._scopeType != otherObject._scopeType)
			{
				if (differences == null)
					differences = new List<SchemaDifferenceField>();
                differences.Add(new SchemaDifferenceField("ScopeType", "scope_type", _scopeType.ToString(), otherObject._scopeType.ToString(), FieldDifferenceType.MainEntry));
				equals = false;
			}
			if (this._scopeObjectID != otherObject._scopeObjectID)
			{
				if (differences == null)
					differences = new List<SchemaDifferenceField>();
                differences.Add(new SchemaDifferenceField("ScopeObjectID", "scope_object_id", _scopeObjectID.ToString(), otherObject._scopeObjectID.ToString(), FieldDifferenceType.MainEntry));
				equals = false;
			}
			if (ComparisonHelper.CompareString(this._scopeBatch, otherObject._scopeBatch, options.UseCaseSensitiveMatching) == false)
			{
				if (differences == null)
					differences = new List<SchemaDifferenceField>();
                differences.Add(new SchemaDifferenceField("ScopeBatch", "scope_batch", _scopeBatch, otherObject._scopeBatch, FieldDifferenceType.MainEntry));
				equals = false;
			}
			if (ComparisonHelper.CompareString(this._parameters, otherObject._parameters, options.UseCaseSensitiveMatching) == false)
			{
				if (differences == null)
					differences = new List<SchemaDifferenceField>();
                differences.Add(new SchemaDifferenceField("Parameters", "parameters", _parameters, otherObject._parameters, FieldDifferenceType.MainEntry));
				equals = false;
			}
			if (ComparisonHelper.CompareString(this._hints, otherObject._hints, options.UseCaseSensitiveMatching) == false)
			{
				if (differences == null)
					differences = new List<SchemaDifferenceField>();
                differences.Add(new SchemaDifferenceField("Hints", "hints", _hints, otherObject._hints, FieldDifferenceType.MainEntry));
				equals = false;
			}
			differenceFields = differences; 
			return equals;
		}

        [XmlIgnore]
		internal override List<SysEntry> ReferencedObjectsInternal
		{
			get
			{
				List<SysEntry> referencedObjects = new List<SysEntry>();
                SysEntry targetEntry = this.Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, this._scopeObjectID);
                if (targetEntry != null)
                {
                    referencedObjects.Add(targetEntry);
                }
				return referencedObjects;
			}
		}

        [XmlIgnore]
		internal override SysEntry ParentObjectInternal
		{
			get
			{
				return null;
			}
		}

        [XmlIgnore]
        public override int ObjectMajorId
		{
			get
			{
				return this._planGuideID;
			}
		}

        [XmlIgnore]
        public override int ObjectMinorId
		{
			get
			{
				return 0;
			}
		}

        [XmlIgnore]
        public override string ObjectName
		{
			get
			{
				return this._name;
			}
		}

        [XmlIgnore]
        public override int ParentObjectMajorId
        {
            get
            {
                return 0;
            }
        }

        [XmlIgnore]
        public override int ObjectSchemaId
        {
            get
            {
                return 0;
            }
        }

        [XmlIgnore]
        public override int ObjectPrincipalId
		{
			get
			{
				return 0;
			}
		}

        [XmlIgnore]
        public override DatabaseObjectClass ObjectClass
		{
			get
			{
				return DatabaseObjectClass.PlanGuide;
			}
		}

        [XmlIgnore]
        public override DatabaseObjectSubClass ObjectSubClass
		{
			get
			{
				return DatabaseObjectSubClass.PlanGuide;
			}
		}

        [XmlIgnore]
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

        [XmlIgnore]
		public override bool RequiresDependencyChecking
		{
			get
			{
				return false;
			}
		}
        #endregion ISchemaObject Implementation

		#region ISchemaEntry Implementation
        [XmlIgnore]
		public override string RepresentativeNoun
		{
			get
			{
				return "Plan Guide";
			}
		}

        [XmlIgnore]
		public override string RepresentativePlural
		{
			get
			{
				return "Plan Guides";
			}
		}

        [XmlIgnore]
		public override System.Drawing.Image Icon
		{
			get
			{
                return global::Garvibex.SchemaEngine.Properties.Resources.SysPlanGuide;
			}
		}

        [XmlIgnore]
		public override bool IsComparable
		{
			get
			{
				return true;
			}
		}

        [XmlIgnore]
		public override bool HasOwner
		{
			get
			{
				return false;
			}
		}

		[XmlIgnore]
		public override bool IsSchemaScoped
		{
			get
			{
				return false;
			}
		}
        #endregion ISchemaEntry Implementation

        #region IScriptable Implementation
        /// <summary>
		/// Generates the script statements for the requested generation type.
		/// </summary>
		/// <returns>
		/// A ScriptStorage holding the generated statements and any warnings.
		/// </returns>
		public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
		{
			if (options == null)
				throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");

			StringBuilder sb = new StringBuilder(256);
			var warnings = new List<ScriptGenerationWarning>(0);
			var buildScript = new List<string>();
			switch (generationType)
			{
				case ScriptGenerationType.Drop:
                case ScriptGenerationType.DropPostCreate:
					sb.AppendLine("sp_control_plan_guide @operation = N'DROP',");
					sb.Append("                      @name      = N'");
					sb.Append(this._name.EscapeSqlQuotes());
					sb.Append("';");
					buildScript.Add(sb.ToString());
					break;
                case ScriptGenerationType.Create:
                case ScriptGenerationType.CreatePostRestore:
                    sb.Append("sp_create_plan_guide @name            = N'");
                    sb.Append(this._name.EscapeSqlQuotes());
                    sb.AppendLine("',");
                    if (string.IsNullOrEmpty(this._queryText) == false)
                    {
                        sb.Append("                     @stmt            = N'");
                        sb.Append(this._queryText.EscapeSqlQuotes());
                        sb.AppendLine("',");
                    }
                    sb.Append("                     @type            = ");
                    sb.Append(this._scopeType.GetSql());
                    sb.AppendLine(",");
                    if (string.IsNullOrEmpty(this._scopeBatch) == false)
                    {
                        sb.Append("                     @module_or_batch = N'");
                        sb.Append(this._scopeBatch.EscapeSqlQuotes());
                        sb.AppendLine("',");
                    }
                    else if (this._scopeObjectID != 0)
                    {
                        SysEntry moduleEntry = this.Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, this._scopeObjectID);
                        if (moduleEntry != null)
                        {
                            sb.Append("                     @module_or_batch = N'");
                            sb.Append(moduleEntry.ObjectQualifiedName.EscapeSqlQuotes());
                            sb.AppendLine("',");
                        }
                    }
                    if (string.IsNullOrEmpty(this._parameters) == false)
                    {
                        sb.Append("                     @params          = N'");
                        sb.Append(this._parameters.EscapeSqlQuotes());
                        sb.AppendLine("',");
                    }
                    if (string.IsNullOrEmpty(this._hints) == false)
                    {
                        sb.Append("                     @hints           = N'");
                        sb.Append(this._hints.EscapeSqlQuotes());
                        sb.AppendLine("',");
                    }
                    sb.Length -= Environment.NewLine.Length;
                    sb.Length -= 1;
                    sb.Append(";");
                    buildScript.Add(sb.ToString());
                    //  Emit disable command if necessary.
                    if (this._isDisabled == true)
                    {
                        sb.Length = 0;
                        sb.AppendLine("sp_control_plan_guide @operation = N'DISABLE',");
                        sb.Append("                      @name      = N'");
                        sb.Append(this._name.EscapeSqlQuotes());
                        sb.Append("';");
                        buildScript.Add(sb.ToString());
                    }
                    break;
                case ScriptGenerationType.Alter:
                    if (this._isDisabled == true)
                    {
                        sb.AppendLine("sp_control_plan_guide @operation = N'DISABLE',");
                        sb.Append("                      @name      = N'");
                        sb.Append(this._name.EscapeSqlQuotes());
                        sb.Append("';");
                        buildScript.Add(sb.ToString());
                    }
                    else
                    {
                        sb.AppendLine("sp_control_plan_guide @operation = N'ENABLE',");
                        sb.Append("                      @name      = N'");
                        sb.Append(this._name.EscapeSqlQuotes());
                        sb.Append("';");
                        buildScript.Add(sb.ToString());
                    }
                    break;
			}
			return new ScriptStorage(buildScript, warnings, this, serverVersion, generationType);
		}
        #endregion IScriptable Implementation

		#region IChangeable Implementation
		public override string GetPresenceCheckSql(
			DatabaseServerVersion serverVersion)
		{
			StringBuilder sb = new StringBuilder(128);
            sb.Append("SELECT * FROM [sys].[plan_guides] ");
			sb.Append("WHERE ");
			sb.Append("[name] = '");
			sb.Append(this._name.EscapeSqlQuotes());
			sb.Append("'");
			return sb.ToString();
		}
        #endregion IChangeable Implementation

		#region MinimumCompatibilityLevel
		[XmlIgnore]
		public override DatabaseServerVersion CompatibilityLevel
		{
			get
			{
				return DatabaseServerVersion.SqlServer2005;
			}
		}
		#endregion MinimumCompatibilityLevel
	}
}
