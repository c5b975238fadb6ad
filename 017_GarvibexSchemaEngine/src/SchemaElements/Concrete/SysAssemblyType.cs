using System;
using System.Data;
using System.Text;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Properties;
using GarbeNix.Common.Sql;
using System.Collections.Generic;
using System.Linq;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using System.Reflection;
using Garvibex.SchemaEngine.Interfaces;
using System.IO;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    [System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public sealed class SysAssemblyType : SysEntry, IAssemblyMethodContainer, IAssemblyPropertyContainer
    {
        #region Private Fields

        private List<SysAssemblyTypeMethod> _methods;
        private List<SysAssemblyTypeProperty> _properties;
        private string _name = String.Empty;
        private Byte _systemTypeID;
        private int _userTypeID;
        private int _schemaID;
        private int _principalID;
        private Int16 _maxLength;
        private Byte _precision;
        private Byte _scale;
        private string _collationName = String.Empty;
        private Boolean _isNullable;
        private Boolean _isUserDefined;
        private Boolean _isAssemblyType;
        private int _defaultObjectID;
        private int _ruleObjectID;
        private int _assemblyID;
        private string _assemblyClass = String.Empty;
        private Boolean _isBinaryOrdered;
        private Boolean _isFixedLength;
        private string _progID = String.Empty;
        private string _assemblyQualifiedName = String.Empty;

        #endregion

        #region Public Properties

        /// <summary>
        /// Collection of methods defined on the type
        /// </summary>
        [XmlIgnore]
        public List<SysAssemblyTypeMethod> Methods
        {
            get
            {
                // If the methods object is NULL, attempt to reflect the type to populate it
                if (_methods == null)
                    Reflect();

                return _methods ?? (_methods = new List<SysAssemblyTypeMethod>());
            }
        }

        /// <summary>
        /// Collection of properties defined on the type
        /// </summary>
        [XmlIgnore]
        public List<SysAssemblyTypeProperty> Properties
        {
            get
            {
                // If the properties object is NULL, attempt to reflect the type to populate it
                if (_properties == null)
                    Reflect();

                return _properties ?? (_properties = new List<SysAssemblyTypeProperty>());
            }
        }

        /// <summary>
        /// Attempts to reflect out methods information for the type
        /// </summary>
        public void Reflect()
        {
            SysAssembly desiredAssembly = Container.GetClassedObject(DatabaseObjectClass.Assembly, _assemblyID) as SysAssembly;

            if (desiredAssembly != null)
            {
                // Make a temporary file to hold the assembly
                string tempFilePath = Path.GetTempFileName();

                using(FileStream tempFile = new FileStream(tempFilePath, FileMode.Create))
                using(BinaryWriter rawContent = new BinaryWriter(tempFile))
                {
                    rawContent.Write(desiredAssembly.Content);
                }

                try
                {
                    // Load that into an assembly
                    Assembly assembly = Assembly.Load(File.ReadAllBytes(tempFilePath));

                    // Reflect on that assembly
                    Reflect(assembly);
                }
                finally
                {
                    // Dispose of the temporary file now that we have the assembly loaded into memory
                    try
                    {
                        File.Delete(tempFilePath);
                    }
                    catch
                    {
                        // Swallow any exceptions (access denied, etc...) here because they really don't matter
                    }
                }
            }

        }

        /// <summary>
        /// Read the methods and properties for this Type from the specified assembly
        /// </summary>
        /// <param name="typeAssembly"></param>
        public void Reflect(Assembly typeAssembly)
        {
            _methods = new List<SysAssemblyTypeMethod>();
            _properties = new List<SysAssemblyTypeProperty>();

            // List the valid types from our assembly
            foreach (Type foundType in typeAssembly.GetTypes().Where(type =>
                                                                      String.Equals(_assemblyClass, type.FullName,
                                                                                    StringComparison.OrdinalIgnoreCase) ||
                                                                      String.Equals(_assemblyClass, type.Name,
                                                                                    StringComparison.OrdinalIgnoreCase)))
            {
                // Handle the methods
                foreach (
                    MethodInfo typeMethodInfo in
                    from mi in foundType.GetMethods()
                    where !mi.IsSpecialName // Not a getter/setter
                    where mi.IsPublic // Must be public
                    select mi)
                {
                    _methods.Add(new SysAssemblyTypeMethod(typeMethodInfo, this));
                }
                foreach (PropertyInfo typePropertyInfo in foundType.GetProperties())
                {
                    MethodInfo getterInfo = typePropertyInfo.GetGetMethod(false);
                    MethodInfo setterInfo = typePropertyInfo.GetSetMethod(false);

                    // Only add the property if the property supports at least a public getter or setter
                    if (getterInfo != null || setterInfo != null)
                    {
                        _properties.Add(new SysAssemblyTypeProperty(typePropertyInfo, getterInfo, setterInfo, this));
                    }
                }
            }
        }

        /// <summary>
        /// Type is not static only 
        /// </summary>
        bool IAssemblyMethodContainer.StaticOnly
        {
            get { return false; }
        }

        /// <summary>
        /// All methods as IAssemblyMethods
        /// </summary>
        IEnumerable<IAssemblyMethod> IAssemblyMethodContainer.Methods
        {
            get { return new List<IAssemblyMethod>(Methods);}
        }

        /// <summary>
        /// All properties as IAssemblyProperties
        /// </summary>
        IEnumerable<IAssemblyProperty> IAssemblyPropertyContainer.Properties
        {
            get { return new List<IAssemblyProperty>(Properties); }
        }

        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        public byte SystemTypeID
        {
            get { return _systemTypeID; }
            set { _systemTypeID = value; }
        }

        public int UserTypeID
        {
            get { return _userTypeID; }
            set { _userTypeID = value; }
        }

        public int SchemaID
        {
            get { return _schemaID; }
            set { _schemaID = value; }
        }

        public int PrincipalID
        {
            get { return _principalID; }
            set { _principalID = value; }
        }

        public short MaxLength
        {
            get { return _maxLength; }
            set { _maxLength = value; }
        }

        public byte Precision
        {
            get { return _precision; }
            set { _precision = value; }
        }

        public byte Scale
        {
            get { return _scale; }
            set { _scale = value; }
        }

        public string CollationName
        {
            get { return _collationName; }
            set { _collationName = value; }
        }

        public bool IsNullable
        {
            get { return _isNullable; }
            set { _isNullable = value; }
        }

        public bool IsUserDefined
        {
            get { return _isUserDefined; }
            set { _isUserDefined = value; }
        }

        public bool IsAssemblyType
        {
            get { return _isAssemblyType; }
            set { _isAssemblyType = value; }
        }

        public int DefaultObjectID
        {
            get { return _defaultObjectID; }
            set { _defaultObjectID = value; }
        }

        public int RuleObjectID
        {
            get { return _ruleObjectID; }
            set { _ruleObjectID = value; }
        }

        public int AssemblyId
        {
            get { return _assemblyID; }
            set { _assemblyID = value; }
        }

        public string AssemblyClass
        {
            get { return _assemblyClass; }
            set { _assemblyClass = value; }
        }

        public bool IsBinaryOrdered
        {
            get { return _isBinaryOrdered; }
            set { _isBinaryOrdered = value; }
        }

        public Boolean IsFixedLength
        {
            get { return _isFixedLength; }
            set { _isFixedLength = value; }
        }

        public string ProgID
        {
            get { return _progID; }
            set { _progID = value; }
        }

        public string AssemblyQualifiedName
        {
            get { return _assemblyQualifiedName; }
            set { _assemblyQualifiedName = value; }
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Default constructor
        /// </summary>
        public SysAssemblyType()
        {
        }

        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="SourceObject">Source SysAssemblyType object</param>
        public SysAssemblyType(SysAssemblyType SourceObject)
        {
            Container = SourceObject.Container;

            _name = SourceObject.Name;
            _systemTypeID = SourceObject.SystemTypeID;
            _userTypeID = SourceObject.UserTypeID;
            _schemaID = SourceObject.SchemaID;
            _principalID = SourceObject.PrincipalID;
            _maxLength = SourceObject.MaxLength;
            _precision = SourceObject.Precision;
            _scale = SourceObject.Scale;
            _collationName = SourceObject.CollationName;
            _isNullable = SourceObject.IsNullable;
            _isUserDefined = SourceObject.IsUserDefined;
            _isAssemblyType = SourceObject.IsAssemblyType;
            _defaultObjectID = SourceObject.DefaultObjectID;
            _ruleObjectID = SourceObject.RuleObjectID;
            _assemblyID = SourceObject.AssemblyId;
            _assemblyClass = SourceObject.AssemblyClass;
            _isBinaryOrdered = SourceObject.IsBinaryOrdered;
            _isFixedLength = SourceObject.IsFixedLength;
            _progID = SourceObject.ProgID;
            _assemblyQualifiedName = SourceObject.AssemblyQualifiedName;
        }

        /// <summary>
        /// Construction from a data reader object
        /// </summary>
        /// <param name="DataReader">DataReader structure containing information to use as this object.</param>
        private SysAssemblyType(IDataReader DataReader)
        {
            FromDataReader(DataReader);
        }

        #endregion

        #region Comparison

        public override bool FromDataReader(IDataReader dataReader)
        {
            if (!dataReader.IsDBNull(0)) _name = dataReader.GetString(0);

            if (!dataReader.IsDBNull(1)) _systemTypeID = dataReader.GetByte(1);

            if (!dataReader.IsDBNull(2)) _userTypeID = dataReader.GetInt32(2);

            if (!dataReader.IsDBNull(3)) _schemaID = dataReader.GetInt32(3);

            if (!dataReader.IsDBNull(4)) _principalID = dataReader.GetInt32(4);

            if (!dataReader.IsDBNull(5)) _maxLength = dataReader.GetInt16(5);

            if (!dataReader.IsDBNull(6)) _precision = dataReader.GetByte(6);

            if (!dataReader.IsDBNull(7)) _scale = dataReader.GetByte(7);

            if (!dataReader.IsDBNull(8)) _collationName = dataReader.GetString(8);

            if (!dataReader.IsDBNull(9)) _isNullable = dataReader.GetBoolean(9);

            if (!dataReader.IsDBNull(10)) _isUserDefined = dataReader.GetBoolean(10);

            if (!dataReader.IsDBNull(11)) _isAssemblyType = dataReader.GetBoolean(11);

            if (!dataReader.IsDBNull(12)) _defaultObjectID = dataReader.GetInt32(12);

            if (!dataReader.IsDBNull(13)) _ruleObjectID = dataReader.GetInt32(13);

            if (!dataReader.IsDBNull(14)) _assemblyID = dataReader.GetInt32(14);

            if (!dataReader.IsDBNull(15)) _assemblyClass = dataReader.GetString(15);

            if (!dataReader.IsDBNull(16)) _isBinaryOrdered = dataReader.GetBoolean(16);

            if (!dataReader.IsDBNull(17)) _isFixedLength = dataReader.GetBoolean(17);

            if (!dataReader.IsDBNull(18)) _progID = dataReader.GetString(18);

            if (!dataReader.IsDBNull(19)) _assemblyQualifiedName = dataReader.GetString(19);

            return !dataReader.Read();
        }

        /// <summary>
        /// Compare the current SysAssemblyType object to another SysEntry object and return TRUE/FALSE indicating equality
        /// </summary>
        /// <param name="entry">SysEntry object</param>
        /// <param name="options">Comparison options to drive the comparison</param>
        /// <param name="additionalDifferences"></param>
        /// <param name="differenceFields"></param>
        /// <returns></returns>
        public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
        {
            if (!(entry is SysAssemblyType))
            {
                differenceFields = null;
                return false;
            }

            SysAssemblyType foreignAssemblyType = entry as SysAssemblyType;

            List<SchemaDifferenceField> differences = null;
            Boolean objectsAreIdentical = true;

            string thisSchemaName = Container.GetClassedObjectName(DatabaseObjectClass.Schema, _schemaID);
            string foreignSchemaName = foreignAssemblyType.Container.GetClassedObjectName(DatabaseObjectClass.Schema, foreignAssemblyType._schemaID);

            if (!ComparisonHelper.CompareString(thisSchemaName, foreignSchemaName, options.UseCaseSensitiveMatching))
            {
                if (differences == null)
                    differences = new List<SchemaDifferenceField>();

                differences.Add(new SchemaDifferenceField("SchemaID", "schema_id", thisSchemaName, foreignSchemaName, FieldDifferenceType.MainEntry));
                objectsAreIdentical = false;
            }

            // Compare ownership, if they didn't tell us to ignore it
            if (!options.IgnoreObjectPrincipals)
            {
                string thisPrincipalName = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal,
                                                                          _principalID);
                string foreignPrincipalName = foreignAssemblyType.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, foreignAssemblyType._principalID);

                if (!ComparisonHelper.CompareString(thisPrincipalName, foreignPrincipalName,
                                                    options.UseCaseSensitiveMatching))
                {
                    if (differences == null)
                        differences = new List<SchemaDifferenceField>();

                    differences.Add(new SchemaDifferenceField("PrincipalID", "principal_id", thisPrincipalName,
                                                              foreignPrincipalName, FieldDifferenceType.MainEntry));
                    objectsAreIdentical = false;
                }
            }

            // Compare MaxLength unless they said to ignore it
            if (!options.IgnoreMaxLength && _maxLength != foreignAssemblyType._maxLength)
            {
                if (differences == null)
                    differences = new List<SchemaDifferenceField>();

                differences.Add(new SchemaDifferenceField("MaxLength", "max_length", _maxLength.ToString(), foreignAssemblyType._maxLength.ToString(), FieldDifferenceType.MainEntry));
                objectsAreIdentical = false;
            }

            // Compare Precision unless they said to ignore it
            if (!options.IgnorePrecisionAndScale && _precision != foreignAssemblyType._precision)
            {
                if (differences == null)
                    differences = new List<SchemaDifferenceField>();

                differences.Add(new SchemaDifferenceField("Precision", "precision", _precision.ToString(), foreignAssemblyType._precision.ToString(), FieldDifferenceType.MainEntry));
                objectsAreIdentical = false;
            }

            // Compare Scale unless they said to ignore it
            if (!options.IgnorePrecisionAndScale && _scale != foreignAssemblyType._scale)
            {
                if (differences == null)
                    differences = new List<SchemaDifferenceField>();

                differences.Add(new SchemaDifferenceField("Scale", "scale", _scale.ToString(), foreignAssemblyType._scale.ToString(), FieldDifferenceType.MainEntry));
                objectsAreIdentical = false;
            }

            // Compare Collations unless they said to ignore it 
            if (!options.IgnoreCollations && !ComparisonHelper.CompareString(_collationName, foreignAssemblyType._collationName, options.UseCaseSensitiveMatching))
            {
                // Don't record a difference if the collation names differ, but both of the collation names is the default collation for the database that it's referenced from
                if (!(_collationName.Equals(Container.DefaultCollation, StringComparison.OrdinalIgnoreCase) && foreignAssemblyType._collationName.Equals(foreignAssemblyType.Container.DefaultCollation, StringComparison.OrdinalIgnoreCase)))
                {
                    if (differences == null)
                        differences = new List<SchemaDifferenceField>();

                    differences.Add(new SchemaDifferenceField("CollationName", "collation_name", _collationName, foreignAssemblyType._collationName, FieldDifferenceType.MainEntry));
                    objectsAreIdentical = false;
                }
            }

            // Compare Nullability unless it was told to be ignored
            if (!options.IgnoreNullability && _isNullable != foreignAssemblyType._isNullable)
            {
                if (differences == null)
                    differences = new List<SchemaDifferenceField>();

                differences.Add(new SchemaDifferenceField("IsNullable", "is_nullable", _isNullable.ToString(), foreignAssemblyType._isNullable.ToString(), FieldDifferenceType.MainEntry));
                objectsAreIdentical = false;
            }

            // Compare IsUserDefined 
            if (_isUserDefined != foreignAssemblyType._isUserDefined)
            {
                if (differences == null)
                    differences = new List<SchemaDifferenceField>();

                differences.Add(new SchemaDifferenceField("IsUserDefined", "is_user_defined", _isUserDefined.ToString(), foreignAssemblyType._isUserDefined.ToString(), FieldDifferenceType.MainEntry));
                objectsAreIdentical = false;
            }

            // Compare IsAssemblyType 
            if (_isAssemblyType != foreignAssemblyType._isAssemblyType)
            {
                if (differences == null)
                    differences = new List<SchemaDifferenceField>();

                differences.Add(new SchemaDifferenceField("IsAssemblyType", "is_assembly_type", _isAssemblyType.ToString(), foreignAssemblyType._isAssemblyType.ToString(), FieldDifferenceType.MainEntry));
                objectsAreIdentical = false;
            }

            // Lookup the AssemblyNames
            string thisAssemblyName = Container.GetClassedObjectName(DatabaseObjectClass.Assembly, _assemblyID);
            string foreignAssemblyName = foreignAssemblyType.Container.GetClassedObjectName(DatabaseObjectClass.Assembly, foreignAssemblyType._assemblyID);

            // Compare AssemblyID by Assembly Name
            if (!ComparisonHelper.CompareString(thisAssemblyName, foreignAssemblyName, options.UseCaseSensitiveMatching))
            {
                if (differences == null)
                    differences = new List<SchemaDifferenceField>();

                differences.Add(new SchemaDifferenceField("AssemblyID", "assembly_id", thisAssemblyName, foreignAssemblyName, FieldDifferenceType.MainEntry));
                objectsAreIdentical = false;
            }

            // Compare AssemblyClass
            if (!ComparisonHelper.CompareString(_assemblyClass, foreignAssemblyType._assemblyClass, options.UseCaseSensitiveMatching))
            {
                if (differences == null)
                    differences = new List<SchemaDifferenceField>();

                differences.Add(new SchemaDifferenceField("AssemblyClass", "assembly_class", _assemblyClass, foreignAssemblyType._assemblyClass, FieldDifferenceType.MainEntry));
                objectsAreIdentical = false;
            }

            // Compare IsBinaryOrdered 
            if (_isBinaryOrdered != foreignAssemblyType._isBinaryOrdered)
            {
                if (differences == null)
                    differences = new List<SchemaDifferenceField>();

                differences.Add(new SchemaDifferenceField("IsBinaryOrdered", "is_binary_ordered", _isBinaryOrdered.ToString(), foreignAssemblyType._isBinaryOrdered.ToString(), FieldDifferenceType.MainEntry));
                objectsAreIdentical = false;
            }

            // Compare IsFixedLength 
            if (_isFixedLength != foreignAssemblyType._isFixedLength)
            {
                if (differences == null)
                    differences = new List<SchemaDifferenceField>();

                differences.Add(new SchemaDifferenceField("IsFixedLength", "is_fixed_length", _isFixedLength.ToString(), foreignAssemblyType._isFixedLength.ToString(), FieldDifferenceType.MainEntry));
                objectsAreIdentical = false;
            }

            // Compare ProgID
            if (!ComparisonHelper.CompareString(_progID, foreignAssemblyType._progID, options.UseCaseSensitiveMatching))
            {
                if (differences == null)
                    differences = new List<SchemaDifferenceField>();

                differences.Add(new SchemaDifferenceField("ProgID", "prog_id", _progID, foreignAssemblyType._progID, FieldDifferenceType.MainEntry));
                objectsAreIdentical = false;
            }

            differenceFields = differences;
            return objectsAreIdentical;
        }

        #endregion

        #region SysEntry Properties

        [XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                // Initialize our return object
                List<SysEntry> ReturnList = new List<SysEntry>();

                SysEntry ParentSchema = Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID);
                if (ParentSchema != null)
                    ReturnList.Add(ParentSchema);

                SysEntry OwningPrincipal = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
                if (OwningPrincipal != null)
                    ReturnList.Add(OwningPrincipal);

                SysEntry DefiningAssembly = Container.GetClassedObject(DatabaseObjectClass.Assembly, _assemblyID);
                if (DefiningAssembly != null)
                    ReturnList.Add(DefiningAssembly);

                return ReturnList;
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

        [XmlIgnore]
        public override int ObjectMajorId
        {
            get { return _userTypeID; }
        }

        [XmlIgnore]
        public override int ObjectMinorId
        {
            get { return 0; }
        }

        [XmlIgnore]
        public override string ObjectName
        {
            get { return _name; }
        }

        [XmlIgnore]
        public override int ParentObjectMajorId
        {
            get { return 0; }
        }

        [XmlIgnore]
        public override int ObjectSchemaId
        {
            get { return _schemaID; }
        }

        [XmlIgnore]
        public override int ObjectPrincipalId
        {
            get { return _principalID; }
        }

        [XmlIgnore]
        public override DatabaseObjectClass ObjectClass
        {
            get { return DatabaseObjectClass.Type; }
        }

        [XmlIgnore]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get { return DatabaseObjectSubClass.AssemblyType; }
        }

        [XmlIgnore]
        public override DatabaseServerVersion MinimumCompatibilityLevel
        {
            get { return DatabaseServerVersion.SqlServer2005; }
        }

        public override Boolean IsTransactable(DatabaseServerVersion serverVersion)
        {
            return true;
        }

        [XmlIgnore]
        public override Boolean RequiresDependencyChecking
        {
            get { return false; }
        }

        [XmlIgnore]
        public override string RepresentativeNoun
        {
            get { return "Assembly User Defined Type"; }
        }

        [XmlIgnore]
        public override string RepresentativePlural
        {
            get { return "Assembly User Defined Types"; }
        }

        [XmlIgnore]
        public override System.Drawing.Image Icon
        {
            get { return Resources.SysAssemblyType; }
        }

        [XmlIgnore]
        public override Boolean IsComparable
        {
            get { return _isUserDefined; }
        }

        [XmlIgnore]
        public override Boolean HasOwner
        {
            get { return true; }
        }

        [XmlIgnore]
        public override Boolean IsSchemaScoped
        {
            get { return true; }
        }

        #endregion

        #region ISchemaElement Implementation

        public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
        {
            if (options == null)
                throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");

            // Initialize return value
            StringBuilder returnSQL = new StringBuilder(256);

            // Initialize a list of ScriptGenerationWarning objects - not in use
            List<ScriptGenerationWarning> processingWarnings = new List<ScriptGenerationWarning>(0);

            switch (generationType)
            {
                case ScriptGenerationType.Drop:
                case ScriptGenerationType.DropPostCreate:
                    returnSQL.Append("DROP TYPE ");
                    returnSQL.Append(ObjectSchemaName.DelimitSqlIdentifier());
                    returnSQL.Append(".");
                    returnSQL.Append(_name.DelimitSqlIdentifier());
                    break;
                case ScriptGenerationType.Create:
                case ScriptGenerationType.CreatePostRestore:
                    returnSQL.Append("CREATE TYPE ");
                    returnSQL.Append(ObjectSchemaName.DelimitSqlIdentifier());
                    returnSQL.Append(".");
                    returnSQL.AppendLine(_name.DelimitSqlIdentifier());

                    // Append the parent assembly object
                    SysEntry assemblyObject = Container.GetClassedObject(DatabaseObjectClass.Assembly, _assemblyID);

                    if (assemblyObject is SysAssembly)
                    {
                        SysAssembly assembly = assemblyObject as SysAssembly;

                        returnSQL.Append("EXTERNAL NAME ");
                        returnSQL.Append(assembly.Name.DelimitSqlIdentifier());
                        returnSQL.Append(".");
                        returnSQL.Append(_assemblyClass.DelimitSqlIdentifier());
                    }
                    break;
            }
            
            return new ScriptStorage(new[]{returnSQL.ToString()}, processingWarnings, this, serverVersion, generationType);
        }

        /// <summary>
        /// Gets a check to see if our assembly type is present
        /// </summary>
        /// <returns></returns>
        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        {
            StringBuilder returnSQL = new StringBuilder(128);

            returnSQL.Append("SELECT * FROM [sys].[assembly_types] ");
            returnSQL.Append("WHERE ");
            returnSQL.Append("[name] = '");
            returnSQL.Append(_name.EscapeSqlQuotes());
            returnSQL.Append("'");

            return returnSQL.ToString();
        }

        [XmlIgnore]
        public override DatabaseServerVersion CompatibilityLevel
        {
            get { return DatabaseServerVersion.SqlServer2005; }
        }
        #endregion

        #region Azure-related

        public override bool IsSupportedOnAzure
        {
            get { return false; }
        }

        #endregion
    }
}
