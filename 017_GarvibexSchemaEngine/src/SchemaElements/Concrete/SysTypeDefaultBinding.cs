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
    public sealed class SysTypeDefaultBinding : SysBinding
    {
        #region Fields

        private int _userTypeID;
        private int _defaultObjectID;     

        #endregion
        #region Public Object properties

        [System.Xml.Serialization.XmlIgnore]
        public override string ObjectDesriptiveName
        {
            get
            {
                return string.Format(
                    System.Globalization.CultureInfo.CurrentCulture,
                    Strings.SysTypeDefaultBinding_Standalone_default__0__bound_to_data_type__1_,
                    Container.GetQualifiedObjectName(_defaultObjectID, false),
                    Container.GetClassedObjectName(DatabaseObjectClass.Type, _userTypeID)
                    );
            }
        }

        #endregion
        #region Internal overridden methods        

        /// <summary>
        /// Finds the entry in another schema that is equivalent to this one.
        /// </summary>
        /// <param name="container">Container which holds the schema entry to be compared against this one.</param>
        /// <param name="options">Comparison Options.</param>
        /// <returns>Returns the equivalent binding, or null if none is found.</returns>
        internal override SysEntry GetObjectByEquivalentInternal(SchemaContainer container, ComparisonOptions options)
        {
            SysEntry seDefault = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _defaultObjectID);
            SysEntry seType = Container.GetClassedObject(DatabaseObjectClass.Type, _userTypeID);
            if (seDefault == null || seType == null) return null;

            SysEntry seRightDefault = seDefault.GetObjectByEquivalent(container, options);
            SysEntry seRightType = seType.GetObjectByEquivalent(container, options);
            if (seRightDefault == null || seRightType == null) return null;

            return container.GetBindingsForObject(seRightType).OfType<SysTypeDefaultBinding>().FirstOrDefault(stdb => stdb._defaultObjectID == seRightDefault.ObjectMajorId);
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
        public int DefaultObjectID
        {
            get
            {
                return _defaultObjectID;
            }
            set
            {
                _defaultObjectID = value;
            }
        }

        #endregion
        #region Methods

        /// <summary>
        /// Constructor.
        /// </summary>
        public SysTypeDefaultBinding() { }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        /// <param name="SourceObject">Item to copy.</param>
        public SysTypeDefaultBinding(SysTypeDefaultBinding SourceObject)
        {
            Container = SourceObject.Container;
            _userTypeID = SourceObject.UserTypeID;
            _defaultObjectID = SourceObject.DefaultObjectID;
        }

        /// <summary>
        /// Constructor.  Reads schema data from a reader.
        /// </summary>
        /// <param name="DataReader">Reader to read from.</param>
        private SysTypeDefaultBinding(IDataReader DataReader)
        {
            FromDataReader(DataReader);
        }

        #region Internal Methods

        public override bool FromDataReader(IDataReader dataReader)
        {
            if (!dataReader.IsDBNull(0)) _userTypeID = dataReader.GetInt32(0);
            if (!dataReader.IsDBNull(1)) _defaultObjectID = dataReader.GetInt32(1);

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
            if (!(entry is SysTypeDefaultBinding))
            {
                differenceFields = null;
                return false;
            }
            SysTypeDefaultBinding rightSide = (entry as SysTypeDefaultBinding);
            List<SchemaDifferenceField> fieldsChanged = null;
            bool returnValue = true;

            string LeftItemPathed = Container.GetQualifiedObjectName(_defaultObjectID);
            string RightItemPathed = rightSide.Container.GetQualifiedObjectName(rightSide._defaultObjectID);
            if (!ComparisonHelper.CompareString(LeftItemPathed, RightItemPathed, options.UseCaseSensitiveMatching))
            {
                if (fieldsChanged == null) fieldsChanged = new List<SchemaDifferenceField>();
                fieldsChanged.Add(new SchemaDifferenceField("DefaultObjectID", "default_object_id", LeftItemPathed, RightItemPathed, FieldDifferenceType.MainEntry));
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

                SysEntry seDefault = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _defaultObjectID);
                if (seDefault != null) referenced.Add(seDefault);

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
                return DatabaseObjectSubClass.TypeDefaultBinding;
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
                return "User Defined Type Default Binding";
            }
        }
        [System.Xml.Serialization.XmlIgnore]
        public override string RepresentativePlural
        {
            get
            {
                return "User Defined Type Default Bindings";
            }
        }
        [System.Xml.Serialization.XmlIgnore]
        public override Image Icon
        {
            get
            {
                return Resources.SysTypeDefaultBinding;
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
                                sb.Append("sp_unbindefault '");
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
                                SysEntry o2 = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _defaultObjectID);
                                if (o2 is SysDefault)
                                {
                                    SysDefault thisDefault = o2 as SysDefault;

                                    sb.Append("sp_bindefault '");
                                    sb.Append(thisDefault.ObjectSchemaName.DelimitSqlIdentifier().EscapeSqlQuotes());
                                    sb.Append(".");
                                    sb.Append(thisDefault.Name.DelimitSqlIdentifier().EscapeSqlQuotes());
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
                sb.Append("[tdefault] = OBJECT_ID('");
                sb.Append(Container.GetQualifiedObjectName(_defaultObjectID).EscapeSqlQuotes());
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
                sb.Append("[default_object_ID] = OBJECT_ID('");
                sb.Append(Container.GetQualifiedObjectName(_defaultObjectID).EscapeSqlQuotes());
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
