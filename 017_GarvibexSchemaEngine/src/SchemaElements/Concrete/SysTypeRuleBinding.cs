using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Text;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Exceptions;
using Garvibex.SchemaEngine.Properties;
using GarbeNix.Common.Sql;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    [System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public sealed class SysTypeRuleBinding : SysBinding
    {
        #region Fields  

        private int _userTypeID;
        private int _ruleObjectID; 
      
        #endregion
        #region Public Object properties

        [System.Xml.Serialization.XmlIgnore]
        public override string ObjectDesriptiveName
        {
            get
            {
                return string.Format(
                    System.Globalization.CultureInfo.CurrentCulture,
                    Strings.SysTypeRuleBinding_Standalone_rule__0__bound_to_data_type__1_,
                    Container.GetQualifiedObjectName(_ruleObjectID, false),
                    Container.GetClassedObjectName(DatabaseObjectClass.Type, _userTypeID)
                    );
            }
        }

        #endregion
        #region Internal overridden methods        

        internal override SysEntry GetObjectByEquivalentInternal(SchemaContainer container, ComparisonOptions options)
        {
            SysEntry seRule = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _ruleObjectID);
            SysEntry seType = Container.GetClassedObject(DatabaseObjectClass.Type, _userTypeID);
            if (seRule == null || seType == null) return null;

            SysEntry seRightRule = seRule.GetObjectByEquivalent(container, options);
            SysEntry seRightType = seType.GetObjectByEquivalent(container, options);
            if (seRightRule == null || seRightType == null) return null;

            return container.GetBindingsForObject(seRightType).OfType<SysTypeRuleBinding>().FirstOrDefault(strb => strb._ruleObjectID == seRightRule.ObjectMajorId);
        }

        #endregion
        #region Properties

        public int UserTypeID
        {
            get
            {
                return _userTypeID;
            }
            set
            {
                _userTypeID = value;
            }
        }
        public int RuleObjectID
        {
            get
            {
                return _ruleObjectID;
            }
            set
            {
                _ruleObjectID = value;
            }
        }

        #endregion
        #region Methods

        /// <summary>
        /// Constructor.
        /// </summary>
        public SysTypeRuleBinding() { }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        /// <param name="SourceObject">Item to copy.</param>
        public SysTypeRuleBinding(SysTypeRuleBinding SourceObject)
        {
            Container = SourceObject.Container;
            _userTypeID = SourceObject.UserTypeID;
            _ruleObjectID = SourceObject.RuleObjectID;
        }

        /// <summary>
        /// Constructor.  Reads schema data from a reader.
        /// </summary>
        /// <param name="DataReader">Reader to read from.</param>
        private SysTypeRuleBinding(IDataReader DataReader)
        {
            FromDataReader(DataReader);
        }

        #region Internal Methods

        public override bool FromDataReader(IDataReader dataReader)
        {
            if (!dataReader.IsDBNull(0)) _userTypeID = dataReader.GetInt32(0);
            if (!dataReader.IsDBNull(1)) _ruleObjectID = dataReader.GetInt32(1);

            return !dataReader.Read();
        }

        /// <summary>
        /// Compares two objects for equality.
        /// </summary>
        /// <param name="entry">Entry to compare against.</param>
        /// <param name="differenceFields">Reference where the indeterminate list of fields which are different between the two objects should be stored.</param>
        /// <returns>Returns true if the objects are equivalent</returns>
        public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
        {
            if (!(entry is SysTypeRuleBinding))
            {
                differenceFields = null;
                return false;
            }
            SysTypeRuleBinding rightSide = (entry as SysTypeRuleBinding);
            List<SchemaDifferenceField> fieldsChanged = null;
            bool returnValue = true;

            string LeftItemPathed = Container.GetQualifiedObjectName(_ruleObjectID);
            string RightItemPathed = rightSide.Container.GetQualifiedObjectName(rightSide._ruleObjectID);
            if (!ComparisonHelper.CompareString(LeftItemPathed, RightItemPathed, options.UseCaseSensitiveMatching))
            {
                if (fieldsChanged == null) fieldsChanged = new List<SchemaDifferenceField>();
                fieldsChanged.Add(new SchemaDifferenceField("RuleObjectID", "rule_object_id", LeftItemPathed, RightItemPathed, FieldDifferenceType.MainEntry));
                returnValue = false;
            }

            differenceFields = fieldsChanged;
            return returnValue;
        }

        #endregion
        #endregion
        #region Internal Object Methods

        /// <summary>
        /// Links to other objects through the references available in this object.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                List<SysEntry> referenced = new List<SysEntry>();

                SysEntry seType = Container.GetClassedObject(DatabaseObjectClass.Type, _userTypeID);
                if (seType != null) referenced.Add(seType);

                SysEntry seRule = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _ruleObjectID);
                if (seRule != null) referenced.Add(seRule);

                return referenced;
            }
        }

        #endregion
        #region Internal overridden properties

        [System.Xml.Serialization.XmlIgnore]
        internal override SysEntry ParentObjectInternal
        {
            get
            {
                return Container.GetClassedObject(DatabaseObjectClass.Type, _userTypeID);
            }
        }
        #endregion
        #region Public overridden properties

        [System.Xml.Serialization.XmlIgnore]
        public override int ObjectMajorId
        {
            get
            {
                return _userTypeID;
            }
        }
        [System.Xml.Serialization.XmlIgnore]
        public override int ObjectMinorId
        {
            get
            {
                return 0;
            }
        }
        [System.Xml.Serialization.XmlIgnore]
        public override string ObjectName
        {
            get
            {
                return string.Empty;
            }
        }
        [System.Xml.Serialization.XmlIgnore]
        public override int ParentObjectMajorId
        {
            get
            {
                return 0;
            }
        }
        [System.Xml.Serialization.XmlIgnore]
        public override int ObjectSchemaId
        {
            get
            {
                return 0;
            }
        }
        [System.Xml.Serialization.XmlIgnore]
        public override int ObjectPrincipalId
        {
            get
            {
                return 0;
            }
        }
        [System.Xml.Serialization.XmlIgnore]
        public override DatabaseObjectClass ObjectClass
        {
            get
            {
                return DatabaseObjectClass.TypeBinding;
            }
        }
        [System.Xml.Serialization.XmlIgnore]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get
            {
                return DatabaseObjectSubClass.TypeRuleBinding;
            }
        }
        [System.Xml.Serialization.XmlIgnore]
        public override DatabaseServerVersion MinimumCompatibilityLevel
        {
            get
            {
                return DatabaseServerVersion.SqlServer2000;
            }
        }
        public override bool IsTransactable(DatabaseServerVersion serverVersion)
        {
            return true;
        }
        [System.Xml.Serialization.XmlIgnore]
        public override bool RequiresDependencyChecking
        {
            get
            {
                return false;
            }
        }
        [System.Xml.Serialization.XmlIgnore]
        public override string RepresentativeNoun
        {
            get
            {
                return "User Defined Type Rule Binding";
            }
        }
        [System.Xml.Serialization.XmlIgnore]
        public override string RepresentativePlural
        {
            get
            {
                return "User Defined Type Rule Bindings";
            }
        }
        [System.Xml.Serialization.XmlIgnore]
        public override Image Icon
        {
            get
            {
                return Resources.SysTypeRuleBinding;
            }
        }
        [System.Xml.Serialization.XmlIgnore]
        public override bool IsComparable
        {
            get
            {
                return true;
            }
        }
        [System.Xml.Serialization.XmlIgnore]
        public override bool HasOwner
        {
            get
            {
                return false;
            }
        }
        [System.Xml.Serialization.XmlIgnore]
        public override bool IsSchemaScoped
        {
            get
            {
                return false;
            }
        }
        public override Generation.ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, Enumerations.DatabaseServerVersion serverVersion)
        {
            if (options == null) throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");

            StringBuilder sb = new StringBuilder(256);

            List<Generation.ScriptGenerationWarning> warnings = new List<Generation.ScriptGenerationWarning>(0);

            switch (generationType)
            {
                case ScriptGenerationType.Drop:
                case ScriptGenerationType.DropPostCreate:
                    {
                        SysEntry o1 = Container.GetClassedObject(DatabaseObjectClass.Type, _userTypeID);
                        if (o1 is SysType)
                        {
                            SysType userType = o1 as SysType;

                            if (userType.IsUserDefined)
                            {
                                sb.Append("sp_unbindrule '");
                                if (serverVersion.IsHigherThan(DatabaseServerVersion.SqlServer2000))
                                {
                                    sb.Append(userType.ObjectSchemaName.DelimitSqlIdentifier().EscapeSqlQuotes());
                                    sb.Append(".");
                                }
                                sb.Append(userType.Name.DelimitSqlIdentifier().EscapeSqlQuotes());
                                sb.Append("'");
                            }
                        }
                    }
                    break;
                case ScriptGenerationType.Create:
                case ScriptGenerationType.CreatePostRestore:
                    {
                        SysEntry o1 = Container.GetClassedObject(DatabaseObjectClass.Type, _userTypeID);
                        if (o1 is SysType)
                        {
                            SysType userType = o1 as SysType;

                            if (userType.IsUserDefined)
                            {
                                SysEntry o2 = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _ruleObjectID);
                                if (o2 is SysRule)
                                {
                                    SysRule thisRule = o2 as SysRule;

                                    sb.Append("sp_bindrule '");
                                    sb.Append(thisRule.ObjectSchemaName.DelimitSqlIdentifier().EscapeSqlQuotes());
                                    sb.Append(".");
                                    sb.Append(thisRule.Name.DelimitSqlIdentifier().EscapeSqlQuotes());
                                    sb.Append("', '");

                                    if (serverVersion.IsHigherThan(DatabaseServerVersion.SqlServer2000))
                                    {
                                        sb.Append(userType.ObjectSchemaName.DelimitSqlIdentifier().EscapeSqlQuotes());
                                        sb.Append(".");
                                    }
                                    sb.Append(userType.Name.DelimitSqlIdentifier().EscapeSqlQuotes());

                                    sb.Append("'");
                                }
                            }
                        }
                    }
                    break;
            }

            return new Generation.ScriptStorage(new string[] { sb.ToString() }, warnings, this, serverVersion, generationType);
        }
        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        {
            StringBuilder sb = new StringBuilder(128);

            if (serverVersion == DatabaseServerVersion.SqlServer2000)
            {
                sb.Append("SELECT * FROM [systypes] ");
                sb.Append("WHERE ");
                sb.Append("[name] = '");
                sb.Append(Container.GetClassedObjectName(DatabaseObjectClass.Type, _userTypeID).EscapeSqlQuotes());
                sb.Append("'");
                sb.Append(" AND ");
                sb.Append("[domain] = OBJECT_ID('");
                sb.Append(Container.GetQualifiedObjectName(_ruleObjectID).EscapeSqlQuotes());
                sb.Append("')");
            }
            else
            {
                sb.Append("SELECT * FROM [sys].[types] ");
                sb.Append("WHERE ");
                sb.Append("[name] = '");
                sb.Append(Container.GetClassedObjectName(DatabaseObjectClass.Type, _userTypeID).EscapeSqlQuotes());
                sb.Append("'");
                sb.Append(" AND ");
                sb.Append("[rule_object_ID] = OBJECT_ID('");
                sb.Append(Container.GetQualifiedObjectName(_ruleObjectID).EscapeSqlQuotes());
                sb.Append("')");                
            }

            return sb.ToString();
        }



        [System.Xml.Serialization.XmlIgnore]
        public override DatabaseServerVersion CompatibilityLevel
        {
            get { return DatabaseServerVersion.SqlServer2000; }
        }

        #endregion
    }
}
