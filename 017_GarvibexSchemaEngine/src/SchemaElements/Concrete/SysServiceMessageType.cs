using System;
using System.Collections.Generic;
using System.Text;
using System.Data;
using System.Drawing;
using System.Xml;
using System.Xml.Serialization;
using GarbeNix.Common.Sql;
using Garvibex.SchemaEngine;
using Garvibex.SchemaEngine.Enumerations;
using enc = Garvibex.SchemaEngine.Configuration;
using enm = Garvibex.SchemaEngine.Enumerations;
using step = Garvibex.SchemaEngine.Enumerations.SchemaElements;
using sem = Garvibex.SchemaEngine.Enumerations.SchemaElements;
using cfg = Garvibex.SchemaEngine.Configuration;
using cmn = GarbeNix.Common.Sql;
using com = Garvibex.SchemaEngine.Comparison;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    /// <summary>
    /// Represents a Service Broker message type
    /// </summary>
    /// <remarks>
    /// XML data is also associate with message types
    /// </remarks>
    [System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public sealed class SysServiceMessageType : SysEntry
    {
        /// <summary>
        /// The internal name backing for the Name property
        /// </summary>
        private string _name = string.Empty;

        /// <summary>
        /// Field to support MessageTypeID property
        /// </summary>
        private int _messageTypeID;

        /// <summary>
        /// Field to support PrincipalID property
        /// </summary>
        private int _principalID;

        /// <summary>
        /// Field to support Validation property
        /// </summary>
        private sem.ServiceMessageTypeValidation _validation;

        /// <summary>
        /// Field to support XmlCollectionID property
        /// </summary>
        private int _xmlCollectionID;

        /// <summary>
        /// Gets the capabilities this entry has for ALTER generation
        /// </summary>
        [XmlIgnore]
        public override enm.AlterGenerationSupport SupportsAlter
        {
            get { return enm.AlterGenerationSupport.Supported; }
        }

    /// <summary>
    /// Gets or sets a value representing the name of this object
    /// </summary>
    public string Name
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

    /// <summary>
    /// Gets or sets value representing MessageTypeID
    /// </summary>
    public int MessageTypeID
    {
        get
        {
            return _messageTypeID;
        }
        set
        {
            _messageTypeID = value;
        }
    }

    /// <summary>
    /// Gets or sets value representing PrincipalID
    /// </summary>
    public int PrincipalID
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

    /// <summary>
    /// Gets or sets value representing Validation
    /// </summary>
    public sem.ServiceMessageTypeValidation Validation
    {
        get
        {
            return _validation;
        }
        set
        {
            _validation = value;
        }
    }

    /// <summary>
    /// Gets or sets value representing XmlCollectionID
    /// </summary>
    public int XmlCollectionID
    {
        get
        {
            return _xmlCollectionID;
        }
        set
        {
            _xmlCollectionID = value;
        }
    }

    /// <summary>
    /// Initializes a new instance of the SysServiceMessageType class
    /// </summary>
    public SysServiceMessageType() : base ()
    {
    }

    /// <summary>
    /// Initializes a new instance of the SysServiceMessageType class using the specified source object
    /// </summary>
    public SysServiceMessageType(SysServiceMessageType SourceObject) : base ()
    {
        // Set the parent
        Container = SourceObject.Container;

        // Copy the file-level properties
        _name = SourceObject.Name;
        _messageTypeID = SourceObject.MessageTypeID;
        _principalID = SourceObject.PrincipalID;
        _validation = SourceObject.Validation;
        _xmlCollectionID = SourceObject.XmlCollectionID;
    }

    /// <summary>
    /// Initializes a new instance of the SysServiceMessageType class using the specified dataReader
    /// </summary>
    private SysServiceMessageType(IDataReader DataReader)
    {
        FromDataReader(DataReader);
    }

    /// <summary>
    /// Loads this object from a IDataReader object
    /// </summary>
    /// <param name="dataReader">The IDataReader object to read from</param>
    public override bool FromDataReader(IDataReader dataReader)
    {
        // Transfer each data item into the local state
        if (!dataReader.IsDBNull(0))
            _name = dataReader.GetString(0);
        if (!dataReader.IsDBNull(1))
            _messageTypeID = dataReader.GetInt32(1);
        if (!dataReader.IsDBNull(2))
            _principalID = dataReader.GetInt32(2);
        if (!dataReader.IsDBNull(3))
            _validation = (Garvibex.SchemaEngine.Enumerations.SchemaElements.ServiceMessageTypeValidation)dataReader.GetByte(3);
        if (!dataReader.IsDBNull(4))
            _xmlCollectionID = dataReader.GetInt32(4);

        // No more iterations provided by this object
        return !dataReader.Read();
    }

    /// <summary>
    /// Compares this object to another generating differences (if any), only comparing specified items and returns if this object and the specified object pass comparison
    /// </summary>
    /// <param name="entry">The entry to compare</param>
    /// <param name="options">Options to use during comparison</param>
    /// <param name="additionalDifferences">Additional differences which may have been previously collected</param>
    /// <param name="differenceFields">The difference fields determined by this comparison operation</param>
    /// <returns>A boolean indicating if the value passes comparison per the comparison options</returns>
    public override bool IsEqualTo(SysEntry entry, enc.ComparisonOptions options, IList<com.SchemaDifference> additionalDifferences, out IList<com.SchemaDifferenceField> differenceFields)
    {
        // If the other is not the correct type, then it is immediately not equal
        if (!(entry is SysServiceMessageType))
        {
            differenceFields = null;
            return false;
        }

        // Get the other
        var other = entry as SysServiceMessageType;
        List<com.SchemaDifferenceField> thisDifferenceFields = null;
        bool match = true;
            // compare PrincipalID
            if (!options.IgnoreObjectPrincipals)
            {
                string value1 = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
                string value2 = other.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, other._principalID);
                if (!Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareString(value1, value2, options.UseCaseSensitiveMatching))
                {
                    if (thisDifferenceFields == null)
                    {
                        thisDifferenceFields = new List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField> ();
                    }
                    thisDifferenceFields.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField ("PrincipalID", "principal_id", value1, value2, Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                    match = false;
                }
            }
            // compare Validation
            if (_validation != other._validation)
            {
                if (thisDifferenceFields == null)
                {
                    thisDifferenceFields = new List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField> ();
                }
                thisDifferenceFields.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField ("Validation", "validation", _validation.ToString(), other._validation.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                match = false;
            }
            if (!options.IgnoreXmlSchemaCollectionProperties)
            {
            // compare XmlCollectionID
                if ((_validation != Garvibex.SchemaEngine.Enumerations.SchemaElements.ServiceMessageTypeValidation.NoValidation && _validation != Garvibex.SchemaEngine.Enumerations.SchemaElements.ServiceMessageTypeValidation.None) || (other._validation != Garvibex.SchemaEngine.Enumerations.SchemaElements.ServiceMessageTypeValidation.NoValidation && other._validation != Garvibex.SchemaEngine.Enumerations.SchemaElements.ServiceMessageTypeValidation.None))
                {
                    string value1 = Container.GetClassedObjectName(DatabaseObjectClass.XmlSchemaCollection, _xmlCollectionID);
                    string value2 = other.Container.GetClassedObjectName(DatabaseObjectClass.XmlSchemaCollection, other._xmlCollectionID);
                    if (!Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareString(value1, value2, options.UseCaseSensitiveMatching))
                    {
                        if (thisDifferenceFields == null)
                        {
                            thisDifferenceFields = new List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField> ();
                        }
                        thisDifferenceFields.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField ("XmlCollectionID", "xml_collection_id", value1, value2, Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.MainEntry));
                        match = false;
                    }
                }
            }

        // Transfer the difference list to the output
        differenceFields = thisDifferenceFields;
        return match;
    }

        /// <summary>
        /// Gets a collection of references needed by this object for scripting operations
        /// </summary>
        [XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                List<SysEntry> objects = new List<SysEntry>();
                {
                    var otherObject = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
                    if (otherObject != null)
                        objects.Add(otherObject);
                }
                {
                    var otherObject = Container.GetClassedObject(DatabaseObjectClass.XmlSchemaCollection, _xmlCollectionID);
                    if (otherObject != null)
                        objects.Add(otherObject);
                }
                return objects;
            }
        }

        /// <summary>
        /// Gets a reference to the parent object of this object (if applicable).  Null will be returned if the parent is not in a Database
        /// </summary>
        [XmlIgnore]
        internal override SysEntry ParentObjectInternal
        {
            get
            {
                return Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
            }
        }


    
        /// <summary>
        /// Gets the major ID of this object (objectid for tables, schema_id for types, etc.)
        /// </summary>
        [XmlIgnore()]
        public override int ObjectMajorId
        {
            get
            {
                return this._messageTypeID;
            }
        }
        /// <summary>
        /// Gets the minor ID of this object (column_id for columns, 0 for tables, etc.)
        /// </summary>
        [XmlIgnore()]
        public override int ObjectMinorId
        {
            get
            {
                return 0;
            }
        }
        /// <summary>
        /// Gets the name of this object
        /// </summary>
        [XmlIgnore()]
        public override string ObjectName
        {
            get
            {
                return this._name;
            }
        }
        /// <summary>
        /// Gets the major ID of the parent object of this object (a column's parent could be a table or view)
        /// </summary>
        [XmlIgnore()]
        public override int ParentObjectMajorId
        {
            get
            {
                return 0;
            }
        }
        /// <summary>
        /// Gets the ID of the schema that that object is owned by (is applicable)
        /// </summary>
        [XmlIgnore()]
        public override int ObjectSchemaId
        {
            get
            {
                return 0;
            }
        }

        /// <summary>
        /// Gets the ID of the Principal that owns the object (is applicable)
        /// </summary>
        [XmlIgnore()]
        public override int ObjectPrincipalId
        {
            get
            {
                return this._principalID;
            }
        }

        /// <summary>
        /// Gets the object class of this object
        /// </summary>
        [XmlIgnore()]
        public override DatabaseObjectClass ObjectClass
        {
            get
            {
                return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.MessageType;
            }
        }
        /// <summary>
        /// Gets the object subclass of this object
        /// </summary>
        [XmlIgnore()]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get
            {
                return Garvibex.SchemaEngine.Enumerations.DatabaseObjectSubClass.ServiceMessageType;
            }
        }
        /// <summary>
        /// Gets the minimum compatibility level required for this object
        /// </summary>
        /// <remarks>
        /// The beginning of Service Broker support was enabled with SQL Server 2005
        /// </remarks>
        [XmlIgnore()]
        public override DatabaseServerVersion MinimumCompatibilityLevel
        {
            get
            {
                return enm.DatabaseServerVersion.SqlServer2005;
            }
        }
        /// <summary>
        /// Returns a boolean indicating whether or not this entry is transactable (can be included in a transaction)
        /// </summary>
        /// <remarks>
        /// This method is not reliable.  To determine whether the object should be wrapped in a transaction, the individual entry's SQL text should be checked
        /// </remarks>
        public override bool IsTransactable(enm.DatabaseServerVersion serverVersion)
        {
            return true;
        }


        /// <summary>
        /// Returns a boolean indicating if this object requires a dependency check
        /// </summary>
        [XmlIgnore()]
        public override bool RequiresDependencyChecking
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Gets the representative noun of this type
        /// </summary>
        [XmlIgnore()]
        public override string RepresentativeNoun
        {
            get
            {
                return "Service Message Type";
            }
        }
        /// <summary>
        /// Gets the plural version of the representative noun
        /// </summary>
        [XmlIgnore()]
        public override string RepresentativePlural
        {
            get
            {
                return "Service Message Types";
            }
        }

        /// <summary>
        /// Gets an icon representing this object
        /// </summary>
        [XmlIgnore()]
        public override System.Drawing.Image Icon
        {
            get
            {
                return (global::Garvibex.SchemaEngine.Properties.Resources.SysServiceMessageType);
            }
        }


        /// <summary>
        /// Gets a boolean indicating if this item is comparable
        /// </summary>
        [XmlIgnore()]
        public override bool IsComparable
        {
            get
            {
                // Only user entries are comparable
                return _messageTypeID > 65535;
            }
        }
        /// <summary>
        /// Gets a boolean indicating if this item has an owner.  Only entries with owners are comparable
        /// </summary>
        [XmlIgnore()]
        public override bool HasOwner
        {
            get
            {
                return true;
            }
        }
        /// <summary>
        /// Gets a boolean indicating if this item is schema scoped
        /// </summary>
        [XmlIgnore()]
        public override bool IsSchemaScoped
        {
            get
            {
                return false;
            }
        }


        /// <summary>
        /// Generates SQL to script the object described by the specified parameters
        /// </summary>
        /// <param name="generationType">Type of SQL generation required</param>
        /// <param name="options">Options to use during Script generation</param>
        /// <param name="serverVersion">The version of the server the script will be built for</param>
        /// <returns>Returns a collection of strings containing SQL script</returns>
        public override Garvibex.SchemaEngine.Generation.ScriptStorage Script(Garvibex.SchemaEngine.Enumerations.ScriptGenerationType generationType, enc.GenerationOptions options, enm.DatabaseServerVersion serverVersion)
        {
            if (options == null)
                throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");

            StringBuilder generatedSQL = new StringBuilder(256);
            List<Garvibex.SchemaEngine.Generation.ScriptGenerationWarning> warningsGenerated = new List<Garvibex.SchemaEngine.Generation.ScriptGenerationWarning>(0);

            switch (generationType)
            {
                case enm.ScriptGenerationType.Drop:
                case enm.ScriptGenerationType.DropPostCreate:
                    generatedSQL.Append("DROP MESSAGE TYPE ");
                    generatedSQL.Append(_name.DelimitSqlIdentifier());
                    break;

                case enm.ScriptGenerationType.Create:
                case enm.ScriptGenerationType.CreatePostRestore:
                    generatedSQL.Append("CREATE MESSAGE TYPE ");
                    generatedSQL.AppendLine(_name.DelimitSqlIdentifier());
                    {
                        string principalName = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
                        if (!string.IsNullOrEmpty(principalName))
                        {
                            generatedSQL.Append("AUTHORIZATION ");
                            generatedSQL.AppendLine(principalName.DelimitSqlIdentifier());
                        }
                    }
                    generatedSQL.Append("VALIDATION = ");
                    switch (_validation)
                    {
                        case step.ServiceMessageTypeValidation.NoValidation:
                        case step.ServiceMessageTypeValidation.None:
                            generatedSQL.Append("NONE");
                            break;
                        case step.ServiceMessageTypeValidation.Empty:
                            generatedSQL.Append("EMPTY");
                            break;
                        case step.ServiceMessageTypeValidation.Xml:
                            if (_xmlCollectionID > 0)
                            {
                                generatedSQL.Append("VALID_XML WITH SCHEMA COLLECTION ");
                                generatedSQL.Append(Container.GetClassedObjectName(DatabaseObjectClass.XmlSchemaCollection, _xmlCollectionID).DelimitSqlIdentifier());
                            }
                            else
                                generatedSQL.Append("WELL_FORMED_XML");
                            break;
                    }
                    break;

                case enm.ScriptGenerationType.Alter:
                    generatedSQL.Append("ALTER MESSAGE TYPE ");
                    generatedSQL.AppendLine(_name.DelimitSqlIdentifier());
                    generatedSQL.Append("VALIDATION = ");
                    switch (_validation)
                    {
                        case step.ServiceMessageTypeValidation.NoValidation:
                        case step.ServiceMessageTypeValidation.None:
                            generatedSQL.Append("NONE");
                            break;
                        case step.ServiceMessageTypeValidation.Empty:
                            generatedSQL.Append("EMPTY");
                            break;
                        case step.ServiceMessageTypeValidation.Xml:
                            if (_xmlCollectionID > 0)
                            {
                                generatedSQL.Append("VALID_XML WITH SCHEMA COLLECTION ");
                                generatedSQL.Append(Container.GetClassedObjectName(DatabaseObjectClass.XmlSchemaCollection, _xmlCollectionID).DelimitSqlIdentifier());
                            }
                            else
                                generatedSQL.Append("WELL_FORMED_XML");
                            break;
                    }
                    break;
            }


            // Return the generated output
            return new Garvibex.SchemaEngine.Generation.ScriptStorage(new string[] { generatedSQL.ToString() }, warningsGenerated, this, serverVersion, generationType);
        }
        /// <summary>
        /// Creates a presence checking SQL Statement for this object
        /// </summary>
        public override string GetPresenceCheckSql(enm.DatabaseServerVersion serverVersion)
        {
            StringBuilder sql = new StringBuilder(128);

            sql.Append("SELECT * FROM [sys].[service_message_types] ");
            sql.Append("WHERE ");
            sql.Append("[name] = '");
            sql.Append(_name.EscapeSqlQuotes());
            sql.Append("'");

            return sql.ToString();
        }
        /// <summary>
        /// Gets the minimum supported compatibility level
        /// </summary>
        [XmlIgnore()]
        public override DatabaseServerVersion CompatibilityLevel
        {
            get
            {
                return enm.DatabaseServerVersion.SqlServer2005;
            }
        }
        /// <summary>
        /// Gets a boolean indicating if this item is supported on SQL Azure
        /// </summary>
        public override bool IsSupportedOnAzure
        {
            get
            {
                return false;
            }
        }
    }
}
