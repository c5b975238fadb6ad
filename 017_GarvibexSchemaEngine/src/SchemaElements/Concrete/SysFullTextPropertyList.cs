#pragma warning disable 1591
namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    using System;
    using System.Data.Common;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Text;
    using System.Data;
    using GarbeNix.Common.Sql;
    using System.Drawing;
    using System.Xml.Serialization;
    using Garvibex.SchemaEngine.Generation;
    using Garvibex.SchemaEngine.Configuration;
    using Garvibex.SchemaEngine.Comparison;
    using System.Globalization;
    using Garvibex.SchemaEngine.Enumerations;

    [GeneratedCode("SchemaEngineCodeGenerator", "1")]
    public sealed class SysFullTextPropertyList : SysEntry
    {


        string _name = String.Empty;
        int _propertyListID;
        int _principalID;


        List<SysFullTextPropertyListEntry> _fullTextPropertyListEntrys = new List<SysFullTextPropertyListEntry>();

        /// <summary>
        /// Gets or sets the Database property list identifier that uniquely defines the property list inside the database.
        /// </summary>
        /// <value>A <see cref="System.Int32"/> that contains the general designator of a specific Database objects.<br></br><br>The default value of this property is <i>0</i>.</br><br>This property can be set in the <b>SysFullTextPropertyList</b> instance for comparison and confirmation operations.</br><br>This property may be set in the Database for some operations.</br></value>
        public int PropertyListID
        {
            get
            {
                return _propertyListID;
            }
            set
            {

                _propertyListID = value;
            }
        }

		/// <summary>
        /// Gets or sets the general designator of a specific Database objects
        /// </summary>
        /// <value><para>A <see cref="String"/> that contains the general designator of a specified object.</para><para>The default value of this property is <i>String.Empty</i>.</para><para>This property can be set in the <b>SysFullTextPropertyList</b> instance for various Database operations.</para><para>This property may be set in the Database for some operations.</para></value>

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
        /// The ID of the principal (database user or role).
        /// </summary>
        /// <value>A <see cref="System.Int32"/> that contains the general designator of a specific Database objects.<br></br><br>The default value of this property is <i>0</i>.</br><br>This property can be set in the <b>SysFullTextPropertyList</b> instance for comparison and confirmation operations.</br><br>This property may be set in the Database for some operations.</br></value>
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
        /// Collection of FullTextPropertyListEntrys (defaults to empty).
        /// </summary>
        /// <value>A <see cref="List<T>(T is <see cref="SysFullTextPropertyListEntry"/>)"/> that contains the general designator of a specific Database objects.<br></br><br>The default value of this property is <i>empty</i>.</br><br>This property can be set in the <b>SysFullTextPropertyList</b> instance for comparison and confirmation operations.</br><br>This property may be set in the Database for some operations.</br></value>
        public List<SysFullTextPropertyListEntry> FullTextPropertyListEntrys
        {
            get
            {
                return _fullTextPropertyListEntrys;
            }
            set
            {

                _fullTextPropertyListEntrys = value;
            }
        }

        public SysFullTextPropertyList()
        {
        }

        public SysFullTextPropertyList(SysFullTextPropertyList SourceObject)
        {
            Container = SourceObject.Container;
            _propertyListID = SourceObject.PropertyListID;
            _name = SourceObject.Name;
            _principalID = SourceObject.PrincipalID;
            for (int i = 0; i < SourceObject.FullTextPropertyListEntrys.Count; i++)
            {
                _fullTextPropertyListEntrys.Add(new SysFullTextPropertyListEntry(SourceObject.FullTextPropertyListEntrys[i]));
            }

        }

        SysFullTextPropertyList(IDataReader DataReader)
        {
            FromDataReader(DataReader);
        }

        public override bool FromDataReader(IDataReader dataReader)
        {

            if (!dataReader.IsDBNull(0))
            {
                _propertyListID = dataReader.GetInt32(0);
            }

            if (!dataReader.IsDBNull(1))
            {
                _name = dataReader.GetString(1);
            }

            if (!dataReader.IsDBNull(2))
            {
                _principalID = dataReader.GetInt32(2);
            }


            SysFullTextPropertyListEntry _fullTextPropertyListEntry = new SysFullTextPropertyListEntry();
            _fullTextPropertyListEntry.FromDataReader(dataReader);
            if (_fullTextPropertyListEntry.IsValid)
            {
                _fullTextPropertyListEntrys.Add(_fullTextPropertyListEntry);
            }
            int CurrentID = dataReader.GetInt32(0);
            while (dataReader.Read())
            {
                if (dataReader.GetInt32(0) == CurrentID)
                {
                    _fullTextPropertyListEntry = new SysFullTextPropertyListEntry();
                    _fullTextPropertyListEntry.FromDataReader(dataReader);
                    if (_fullTextPropertyListEntry.IsValid)
                    {
                        _fullTextPropertyListEntrys.Add(_fullTextPropertyListEntry);
                    }
                }
                else
                    return false;
            }
            return true;
        }

        public override bool IsEqualTo(SysEntry entry, ComparisonOptions options, IList<SchemaDifference> additionalDifferences, out IList<SchemaDifferenceField> differenceFields)
        {
            if (!(entry is SysFullTextPropertyList))
            {
                differenceFields = null;
                return false;
            }

            SysFullTextPropertyList SchemaEntry = entry as SysFullTextPropertyList;
            List<SchemaDifferenceField> _differences = null;
            bool _equal = true;



            if (!options.IgnoreObjectPrincipals && _principalID != SchemaEntry._principalID)
            {
                if (_differences == null)
                    _differences = new List<SchemaDifferenceField>();
                _differences.Add(new SchemaDifferenceField("PrincipalID", "principal_id", _principalID.ToString(), SchemaEntry._principalID.ToString(), FieldDifferenceType.MainEntry));
                _equal = false;

            }

            if (_fullTextPropertyListEntrys.Count != SchemaEntry._fullTextPropertyListEntrys.Count)
            {
                if (_differences == null)
                    _differences = new List<SchemaDifferenceField>();
                _differences.Add(new SchemaDifferenceField("Entry Count", "Entry Count", _fullTextPropertyListEntrys.Count.ToString(), SchemaEntry._fullTextPropertyListEntrys.Count.ToString(), FieldDifferenceType.SubEntryCount));
                _equal = false;
            }
            else
            {
                _fullTextPropertyListEntrys.Sort();
                SchemaEntry._fullTextPropertyListEntrys.Sort();

                for (int i = 0; i < _fullTextPropertyListEntrys.Count; i++)
                {
                    SysFullTextPropertyListEntry _baseEntry = _fullTextPropertyListEntrys[i];
                    SysFullTextPropertyListEntry _compareEntry = SchemaEntry._fullTextPropertyListEntrys[i];

                    if (_baseEntry.PropertySetGuid != _compareEntry.PropertySetGuid)
                    {
                        if (_differences == null)
                            _differences = new List<SchemaDifferenceField>();
                        _differences.Add(new SchemaDifferenceField("PropertySetGuid (SubObject " + i.ToString() + ")", "property_set_guid (SubObject " + i.ToString() + ")", _baseEntry.PropertySetGuid.ToString(), _compareEntry.PropertySetGuid.ToString(), FieldDifferenceType.SubEntry));
                        _equal = false;
                    }

                    if (_baseEntry.PropertyIntID != _compareEntry.PropertyIntID)
                    {
                        if (_differences == null)
                            _differences = new List<SchemaDifferenceField>();
                        _differences.Add(new SchemaDifferenceField("PropertyIntID (SubObject " + i.ToString() + ")", "property_int_id (SubObject " + i.ToString() + ")", _baseEntry.PropertyIntID.ToString(), _compareEntry.PropertyIntID.ToString(), FieldDifferenceType.SubEntry));
                        _equal = false;
                    }

                    if (!ComparisonHelper.CompareString(_baseEntry.PropertyDescription, _compareEntry.PropertyDescription, options.UseCaseSensitiveMatching))
                    {
                        if (_differences == null)
                            _differences = new List<SchemaDifferenceField>();
                        _differences.Add(new SchemaDifferenceField("PropertyDescription (SubObject " + i.ToString() + ")", "property_description (SubObject " + i.ToString() + ")", _baseEntry.PropertyDescription, _compareEntry.PropertyDescription, FieldDifferenceType.SubEntry));
                        _equal = false;
                    }

                    if (!ComparisonHelper.CompareString(_baseEntry.PropertyName, _compareEntry.PropertyName, options.UseCaseSensitiveMatching))
                    {
                        if (_differences == null)
                            _differences = new List<SchemaDifferenceField>();
                        _differences.Add(new SchemaDifferenceField("PropertyName (SubObject " + i.ToString() + ")", "property_name (SubObject " + i.ToString() + ")", _baseEntry.PropertyName, _compareEntry.PropertyName, FieldDifferenceType.SubEntry));
                        _equal = false;
                    }
                }
            }

            differenceFields = _differences;

            return _equal;


        }

        [XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                List<SysEntry> _referencedObjects = new List<SysEntry>();


                SysEntry originalEntry = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
                if (originalEntry != null) _referencedObjects.Add(originalEntry);


                return _referencedObjects;
            }
        }

        [XmlIgnore]
        internal override SysEntry ParentObjectInternal
        {
            get
            {

                return Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);;

            }
        }

        [XmlIgnore]
        public override int ObjectMajorId
        {
            get
            {
                return _propertyListID;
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
                return _name;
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
                return _principalID;
            }
        }



        [XmlIgnore]
        public override DatabaseObjectClass ObjectClass
        {
            get
            {
                return DatabaseObjectClass.FullTextPropertyList;
            }
        }

        [XmlIgnore]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get
            {
                return DatabaseObjectSubClass.FullTextPropertyList;
            }
        }

        /// <summary>
        /// The Database version in which this feature was introduced
        /// </summary>
        [XmlIgnore]
        public override DatabaseServerVersion MinimumCompatibilityLevel
        {
            get
            {
                return DatabaseServerVersion.SqlServer2012;
            }
        }

        /// <summary>
        /// Does this schema object stick around after a transaction has rolled back (e.g. like a Cursor)?
        /// </summary>
        /// <returns>True if the object is transactable, otherwise false.</returns>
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

        /// <summary>
        /// Returns a singular representation of the object type (e.g. "Atomic Schema Collection"
        /// )
        /// </summary>
        [XmlIgnore]
        public override string RepresentativeNoun
        {
            get
            {
                return "Full Text Property List";
            }
        }

        /// <summary>
        /// Returns a plural representation of the object type (e.g. "Atomic Schema Collections"
        /// )
        /// </summary>
        [XmlIgnore]
        public override string RepresentativePlural
        {
            get
            {
                return "Full Text Property Lists";
            }
        }

        /// <summary>
        /// Returns the object type image representing the object type.
        /// </summary>
        [XmlIgnore]
        public override Image Icon
        {
            get
            {
                return global::Garvibex.SchemaEngine.Properties.Resources.SysFullTextPropertyList;
            }
        }

        /// <summary>
        /// True if the object is comparable (most of them are, SysColumn and some others are not)
        /// </summary>
        [XmlIgnore]
        public override bool IsComparable
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// True if the object has an owner. Default is false.
        /// </summary>
        [XmlIgnore]
        public override bool HasOwner
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Returns a boolean indicating whether or not the entry is scoped at the database
        /// schema level.
        /// </summary>
        [XmlIgnore]
        public override bool IsSchemaScoped
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Scripts Storage object for the desired Database entity
        /// </summary>
        /// <param name="generationType">Type of scripting operation</param>
        /// <param name="options">Options for generation</param>
        /// <param name="serverVersion">The lowest Database version to support</param>
        /// <returns>Array of TSQL statements to perform the scripting operation</returns>
        public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
        {
            if (options == null)
            {
                throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
            }
            StringBuilder _builder = new StringBuilder(256);
            List<string> _script = new List<string>();
            List<ScriptGenerationWarning> _warnings = new List<ScriptGenerationWarning>(0);

            switch (generationType)
            {
                case ScriptGenerationType.Drop:
                    {
                        _builder.Append("DROP SEARCH PROPERTY LIST ");
                        _builder.Append(_name.DelimitSqlIdentifier());
                        _builder.AppendLine(";");
                        _script.Add(_builder.ToString());
                        break;
                    }
                case ScriptGenerationType.Create:
                    {
                        _builder.Append("CREATE SEARCH PROPERTY LIST ");
                        _builder.Append(_name.DelimitSqlIdentifier());
                        _builder.AppendLine(";");
                        _script.Add(_builder.ToString());

                        foreach (SysFullTextPropertyListEntry Entry in _fullTextPropertyListEntrys)
                        {
                            _builder.Length = 0;
                            _builder.Append("ALTER SEARCH PROPERTY LIST ");
                            _builder.AppendLine(_name.DelimitSqlIdentifier());
                            _builder.Append("ADD N'").Append(Entry.PropertyName.EscapeSqlQuotes()).AppendLine("'");
                            _builder.Append("WITH (PROPERTY_SET_GUID = N'").Append(Entry.PropertySetGuid.ToString()).Append("', PROPERTY_INT_ID = ").Append(Entry.PropertyIntID.ToString(CultureInfo.InvariantCulture)).Append(", PROPERTY_DESCRIPTION = N'").Append(Entry.PropertyDescription.EscapeSqlQuotes()).Append("');");
                            _script.Add(_builder.ToString());

                        }
                        break;
                    }
            }
            return new ScriptStorage(_script, _warnings, this, serverVersion, generationType);
        }

        /// <summary>
        /// Gets an SQL statement that will check the Database for the presence of this entry's
        /// underlying Database object.
        /// </summary>
        /// <param name="serverVersion">The lowest Database version to support</param>
        /// <returns>A TSQL query that will determine if the Database contains the underlying
        /// database object for this SchemaEngine entry (can be directly supplied to the
        /// GetSqlString() method).</returns>
        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        {
            StringBuilder _builder = new StringBuilder(128);
            _builder.Append("SELECT * FROM [sys].[registered_search_property_lists] ");
            _builder.Append("WHERE ");
            _builder.Append("[name] = '");
            _builder.Append(_name.EscapeSqlQuotes());
            _builder.Append("'");

            return _builder.ToString();
        }

        /// <summary>
        /// The Database version in which this feature was introduced
        /// </summary>
        [XmlIgnore]
        public override DatabaseServerVersion CompatibilityLevel
        {
            get
            {
                return DatabaseServerVersion.SqlServer2012;
            }
        }
    }
}
#pragma warning restore 1591
