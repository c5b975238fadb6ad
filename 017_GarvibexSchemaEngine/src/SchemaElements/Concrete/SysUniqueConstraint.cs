using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Text;

using GarbeNix.Common.Sql;

using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Interfaces;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    /// <summary>
    /// Represents a SQL Server unique constraint.
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("SchemaEngineCodeGenerator", "1")]
    public sealed class SysUniqueConstraint : SysConstraint, IIndexObject
    {
        #region Private Fields

        private string _name = string.Empty;
        private int _objectID;
        private int _principalID;
        private int _schemaID;
        private int _parentObjectID;
        private int _uniqueIndexID;
        private bool _isSystemNamed;
        private bool _isTableConstraint;
        private List<SysUniqueConstraintColumn> _uniqueConstraintColumns = new List<SysUniqueConstraintColumn>();

        #endregion
        #region Public Properties

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public IEnumerable<SysIndexColumn> IndexedColumns
        {
            get
            {
                return _uniqueConstraintColumns.Select(succ => new SysIndexColumn()
                {
                    ColumnID = succ.ColumnID,
                    IndexColumnID = succ.IndexColumnID,
                    IsDescendingKey = succ.IsDescendingKey,
                    IsIncludedColumn = succ.IsIncludedColumn,
                    KeyOrdinal = succ.KeyOrdinal,
                    PartitionOrdinal = succ.PartitionOrdinal
                });
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public IEnumerable<SysColumn> IndexedObjectColumns
        {
            get
            {
                return _uniqueConstraintColumns.Select(succ => Container.GetMinorIdObject(DatabaseObjectClass.ObjectOrColumn, _parentObjectID, succ.ColumnID)).OfType<SysColumn>();
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        internal override string ConstraintSignature
        {
            get
            {
                StringBuilder constraintSignature = new StringBuilder(1024);

                constraintSignature.Append("UQ");

                _uniqueConstraintColumns.Sort();

                foreach (SysUniqueConstraintColumn succ in _uniqueConstraintColumns)
                {
                    constraintSignature.Append(Container.GetColumnName(_parentObjectID, succ.ColumnID).DelimitSqlIdentifier());
                    constraintSignature.Append(succ.IsDescendingKey ? "D" : "A");
                    constraintSignature.Append(succ.PartitionOrdinal > 0 ? "P" : "S");
                }

                SysIndexObject idx = Container.GetIndex(_parentObjectID, _uniqueIndexID);

                if (idx is SysIndex)
                {
                    SysIndex sysIdx = idx as SysIndex;

                    constraintSignature.Append(sysIdx.IsClustered ? "C" : "N");
                }
                else
                {
                    constraintSignature.Append("N");
                }

                return constraintSignature.ToString();
            }
        }


        /// <summary>
        /// Gets or Sets the Unique Constraint Name
        /// </summary>
        [SuppressMessage(Categories.Reliability, Rules.AssignmentToReadonlyDeserializedProperties, Justification = Rules.AssignmentToReadonlyDeserializedPropertiesJustification)]
        public override string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        /// <summary>
        /// Gets or Sets the Unique Constraint ObjectId
        /// </summary>
        [SuppressMessage(Categories.Reliability, Rules.AssignmentToReadonlyDeserializedProperties, Justification = Rules.AssignmentToReadonlyDeserializedPropertiesJustification)]
        public override int ObjectId
        {
            get { return _objectID; }
            set { _objectID = value; }
        }

        /// <summary>
        /// Gets or Sets the Unique Constraint PrincipalId
        /// </summary>
        [SuppressMessage(Categories.Reliability, Rules.AssignmentToReadonlyDeserializedProperties, Justification = Rules.AssignmentToReadonlyDeserializedPropertiesJustification)]
        public override int PrincipalId
        {
            get { return _principalID; }
            set { _principalID = value; }
        }


        /// <summary>
        /// Gets or Sets the Unique ConstraintSchemaId
        /// </summary>
        [SuppressMessage(Categories.Reliability, Rules.AssignmentToReadonlyDeserializedProperties, Justification = Rules.AssignmentToReadonlyDeserializedPropertiesJustification)]
        public override int SchemaId
        {
            get { return _schemaID; }
            set { _schemaID = value; }
        }

        /// <summary>
        /// Gets or Sets the Unique Contraint Parent object Id
        /// </summary>
        [SuppressMessage(Categories.Reliability, Rules.AssignmentToReadonlyDeserializedProperties, Justification = Rules.AssignmentToReadonlyDeserializedPropertiesJustification)]
        public int ParentObjectID
        {
            get { return _parentObjectID; }
            set { _parentObjectID = value; }
        }

        /// <summary>
        /// Gets or Sets the Unique Constraint Index Id
        /// </summary>
        [SuppressMessage(Categories.Reliability, Rules.AssignmentToReadonlyDeserializedProperties, Justification = Rules.AssignmentToReadonlyDeserializedPropertiesJustification)]
        public int UniqueIndexID
        {
            get { return _uniqueIndexID; }
            set { _uniqueIndexID = value; }
        }

        /// <summary>
        /// Gets or Sets if the Unique Constraint is a SystemNamed
        /// </summary>
        [SuppressMessage(Categories.Reliability, Rules.AssignmentToReadonlyDeserializedProperties, Justification = Rules.AssignmentToReadonlyDeserializedPropertiesJustification)]
        public bool IsSystemNamed
        {
            get { return _isSystemNamed; }
            set { _isSystemNamed = value; }
        }

        /// <summary>
        /// Gets or Sets if the Unique Constraint is a Table Constraint
        /// </summary>
        [SuppressMessage(Categories.Reliability, Rules.AssignmentToReadonlyDeserializedProperties, Justification = Rules.AssignmentToReadonlyDeserializedPropertiesJustification)]
        public bool IsTableConstraint
        {
            get { return _isTableConstraint; }
            set { _isTableConstraint = value; }
        }

        /// <summary>
        /// Gets or Sets the Unique Constraints columns
        /// </summary>
        [SuppressMessage(Categories.Reliability, Rules.AssignmentToReadonlyDeserializedProperties, Justification = Rules.AssignmentToReadonlyDeserializedPropertiesJustification)]
        public List<SysUniqueConstraintColumn> UniqueConstraintColumns
        {
            get { return _uniqueConstraintColumns; }
            set { _uniqueConstraintColumns = value; }
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Creates a new instance of the <see cref="SysUniqueConstraint"/> class.
        /// </summary>
        public SysUniqueConstraint()
        {

        }

        /// <summary>
        /// Creates a new instance of the <see cref="SysUniqueConstraint"/> class as a deep copy of the specified instance.
        /// </summary>
        /// <param name="SourceObject">An instance of <see cref="SysUniqueConstraint"/> that is being duplicated.</param>
        public SysUniqueConstraint(SysUniqueConstraint SourceObject)
        {
            this.Container = SourceObject.Container;
            _name = SourceObject.Name;
            _objectID = SourceObject.ObjectId;
            _principalID = SourceObject.PrincipalId;
            _schemaID = SourceObject.SchemaId;
            _parentObjectID = SourceObject.ParentObjectID;
            _uniqueIndexID = SourceObject.UniqueIndexID;
            _isSystemNamed = SourceObject.IsSystemNamed;
            _isTableConstraint = SourceObject.IsTableConstraint;

            for (int uniqueConstraintColumnIndex = 0; uniqueConstraintColumnIndex < SourceObject.UniqueConstraintColumns.Count; uniqueConstraintColumnIndex++)
            {
                _uniqueConstraintColumns.Add(new SysUniqueConstraintColumn(SourceObject.UniqueConstraintColumns[uniqueConstraintColumnIndex]));
            }
        }

        /// <summary>
        /// Creates a new instance of the <see cref="SysUniqueConstraint"/> class from the specified <see cref="IDataReader"/>.
        /// </summary>
        /// <param name="DataReader">A <see cref="IDataReader"/> that represents the database row to load the Unique Constraint from.</param>
        private SysUniqueConstraint(IDataReader DataReader)
        {
            this.FromDataReader(DataReader);
        }

        #endregion

        #region Methods

        /// <summary>
        /// Loads a <see cref="SysUniqueConstraint "/> from the specified <see cref="IDataReader"/> that contains SQL Server result rows.
        /// </summary>
        /// <param name="dataReader">A <see cref="IDataReader"/> that contains a result set representing the values of an object class of Unique Constraint."/>.</param>
        /// <returns>Boolean indicating if the next call to Read/NextResult is needed.</returns>
        public override bool FromDataReader(IDataReader dataReader)
        {
            if (!dataReader.IsDBNull(0)) { _name = dataReader.GetString(0); }
            if (!dataReader.IsDBNull(1)) { _objectID = dataReader.GetInt32(1); }
            if (!dataReader.IsDBNull(2)) { _principalID = dataReader.GetInt32(2); }
            if (!dataReader.IsDBNull(3)) { _schemaID = dataReader.GetInt32(3); }
            if (!dataReader.IsDBNull(4)) { _parentObjectID = dataReader.GetInt32(4); }
            if (!dataReader.IsDBNull(5)) { _uniqueIndexID = dataReader.GetInt32(5); }
            if (!dataReader.IsDBNull(6)) { _isSystemNamed = dataReader.GetBoolean(6); }
            if (!dataReader.IsDBNull(13)) { _isTableConstraint = dataReader.GetBoolean(13); }

            SysUniqueConstraintColumn succ = new SysUniqueConstraintColumn();
            succ.FromDataReader(dataReader);
            if (succ.IsValid)
            {
                _uniqueConstraintColumns.Add(succ);
            }

            int objid = dataReader.GetInt32(1);

            while (dataReader.Read())
            {
                if (dataReader.GetInt32(1) != objid)
                {
                    // The reader is already positioned on the next object's row
                    return false;
                }
                else
                {
                    succ = new SysUniqueConstraintColumn();
                    succ.FromDataReader(dataReader);
                    if (succ.IsValid)
                    {
                        _uniqueConstraintColumns.Add(succ);
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Compares the current entry instance to the one specified
        /// </summary>
        /// <param name="entry">The entry to compare to the current entry object</param>
        /// <param name="options">The options to use during the comparison.</param>
        /// <param name="additionalDifferences">Any differences that were detected during the comparison, but not in the entry's IsEqualTo method.</param>
        /// <param name="differenceFields">An output that gets a collection of SchemaDifferenceField (property names and sql-type column names)
        /// for each property that was different</param>
        /// <returns>True if the entries are the same, false it they are not</returns>
        public override bool IsEqualTo(SysEntry entry,
            ComparisonOptions options, IList<SchemaDifference> additionalDifferences,
            out IList<SchemaDifferenceField> differenceFields)
        {
            if (!(entry is SysUniqueConstraint))
            {
                differenceFields = null;
                return false;
            }

            SysUniqueConstraint OtherObject = entry as SysUniqueConstraint;

            List<SchemaDifferenceField> differences = null;
            bool isEqual = true;

            if (!options.IgnoreObjectPrincipals)
            {
                string myPrincipal = Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, _principalID);
                string otherPrincipal = OtherObject.Container.GetClassedObjectName(DatabaseObjectClass.DatabasePrincipal, OtherObject._principalID);

                if (!ComparisonHelper.CompareString(myPrincipal, otherPrincipal, options.UseCaseSensitiveMatching))
                {
                    if (differences == null) { differences = new List<SchemaDifferenceField>(); }
                    differences.Add(new SchemaDifferenceField("PrincipalID", "principal_id", myPrincipal, otherPrincipal, FieldDifferenceType.MainEntry));
                    isEqual = false;
                }
            }

            string mySchema = Container.GetClassedObjectName(DatabaseObjectClass.Schema, _schemaID);
            string otherSchema = OtherObject.Container.GetClassedObjectName(DatabaseObjectClass.Schema, OtherObject._schemaID);

            if (!ComparisonHelper.CompareString(mySchema, otherSchema, options.UseCaseSensitiveMatching))
            {
                if (differences == null) { differences = new List<SchemaDifferenceField>(); }
                differences.Add(new SchemaDifferenceField("SchemaID", "schema_id", mySchema, otherSchema, FieldDifferenceType.MainEntry));
                isEqual = false;
            }

            string myParentObject = this.Container.GetQualifiedObjectName(_parentObjectID);
            string otherParentObject = OtherObject.Container.GetQualifiedObjectName(OtherObject._parentObjectID);

            if (!ComparisonHelper.CompareString(myParentObject, otherParentObject, options.UseCaseSensitiveMatching))
            {
                if (differences == null) { differences = new List<SchemaDifferenceField>(); }
                differences.Add(new SchemaDifferenceField("ParentObjectID", "parent_object_id", myParentObject, otherParentObject, FieldDifferenceType.MainEntry));
                isEqual = false;
            }

            if (!options.IgnoreKeyIndexProperties && (_uniqueIndexID > 0 && OtherObject._uniqueIndexID > 0))
            {
                SysIndexObject thisIndex = this.Container.GetIndex(_parentObjectID, _uniqueIndexID);
                SysIndexObject otherIndex = OtherObject.Container.GetIndex(OtherObject._parentObjectID, OtherObject._uniqueIndexID);

                if (thisIndex != null && otherIndex != null)
                {
                    IList<SchemaDifferenceField> indexDiffs;

                    if (!thisIndex.IsEqualTo(otherIndex, options, additionalDifferences, out indexDiffs))
                    {
                        if (differences == null) { differences = new List<SchemaDifferenceField>(); }
                        differences.AddRange(indexDiffs);
                        isEqual = false;
                    }
                }
                else
                {
                    if (differences == null) { differences = new List<SchemaDifferenceField>(); }
                    differences.Add(new SchemaDifferenceField("UniqueIndexID", "unique_index_id",
                        thisIndex != null ? thisIndex.Name : "Not Found",
                        otherIndex != null ? otherIndex.Name : "Not Found",
                        FieldDifferenceType.MainEntry));

                    isEqual = false;
                }
            }

            if (_uniqueConstraintColumns.Count != OtherObject._uniqueConstraintColumns.Count)
            {
                if (differences == null) { differences = new List<SchemaDifferenceField>(); }
                differences.Add(new SchemaDifferenceField("Column Count", "Column Count",
                    _uniqueConstraintColumns.Count.ToString(), OtherObject._uniqueConstraintColumns.Count.ToString(),
                    FieldDifferenceType.SubEntryCount));
                isEqual = false;
            }
            else
            {
                _uniqueConstraintColumns.Sort();
                OtherObject._uniqueConstraintColumns.Sort();

                for (int columnIndex = 0; columnIndex < _uniqueConstraintColumns.Count; columnIndex++)
                {
                    SysUniqueConstraintColumn myColumn = _uniqueConstraintColumns[columnIndex];
                    SysUniqueConstraintColumn theirColumn = OtherObject._uniqueConstraintColumns[columnIndex];

                    string myColumnName = this.Container.GetColumnName(_parentObjectID, myColumn.ColumnID);
                    string theirColumnname = OtherObject.Container.GetColumnName(OtherObject._parentObjectID, theirColumn.ColumnID);

                    if (!ComparisonHelper.CompareString(myColumnName, theirColumnname, options.UseCaseSensitiveMatching))
                    {
                        if (differences == null) { differences = new List<SchemaDifferenceField>(); }
                        differences.Add(new SchemaDifferenceField("ColumnID (SubObject " + columnIndex + ")", "column_id (SubObject " + columnIndex + ")", myColumnName, theirColumnname, FieldDifferenceType.SubEntry));
                        isEqual = false;
                    }
                    if (myColumn.KeyOrdinal != theirColumn.KeyOrdinal)
                    {
                        if (differences == null) { differences = new List<SchemaDifferenceField>(); }
                        differences.Add(new SchemaDifferenceField("KeyOrdinal (SubObject " + columnIndex + ")", "key_ordinal (SubObject " + columnIndex + ")", myColumn.KeyOrdinal.ToString(), theirColumn.KeyOrdinal.ToString(), FieldDifferenceType.SubEntry));
                        isEqual = false;
                    }
                    if (!options.IgnoreKeyAscendency && (myColumn.IsDescendingKey != theirColumn.IsDescendingKey))
                    {
                        if (differences == null) { differences = new List<SchemaDifferenceField>(); }
                        differences.Add(new SchemaDifferenceField("IsDescendingKey (SubObject " + columnIndex + ")", "is_descending_key (SubObject " + columnIndex + ")", myColumn.IsDescendingKey.ToString(), theirColumn.IsDescendingKey.ToString(), FieldDifferenceType.SubEntry));
                        isEqual = false;
                    }
                    if (!options.IgnoreIndexColumnInclusion && (myColumn.IsIncludedColumn != theirColumn.IsIncludedColumn))
                    {
                        if (differences == null) { differences = new List<SchemaDifferenceField>(); }
                        differences.Add(new SchemaDifferenceField("IsIncludedColumn (SubObject " + columnIndex + ")", "is_included_column (SubObject " + columnIndex + ")", myColumn.IsIncludedColumn.ToString(), theirColumn.IsIncludedColumn.ToString(), FieldDifferenceType.SubEntry));
                        isEqual = false;
                    }
                    if (!options.IgnorePartitioning && (myColumn.PartitionOrdinal != theirColumn.PartitionOrdinal))
                    {
                        if (differences == null) { differences = new List<SchemaDifferenceField>(); }
                        differences.Add(new SchemaDifferenceField("PartitionOrdinal (SubObject " + columnIndex + ")", "partition_ordinal (SubObject " + columnIndex + ")", myColumn.PartitionOrdinal.ToString(), theirColumn.PartitionOrdinal.ToString(), FieldDifferenceType.SubEntry));
                        isEqual = false;
                    }
                }
            }

            differenceFields = differences;

            return isEqual;
        }

        #endregion

        #region SchemaEntry Impementation

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                List<SysEntry> referencedObjects = new List<SysEntry>();

                SysEntry principal = Container.GetClassedObject(DatabaseObjectClass.DatabasePrincipal, _principalID);
                if (principal != null)
                {
                    referencedObjects.Add(principal);
                }

                SysEntry schema = Container.GetClassedObject(DatabaseObjectClass.Schema, _schemaID);
                if (schema != null)
                {
                    referencedObjects.Add(schema);
                }

                SysEntry parentObject = Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _parentObjectID);
                if (parentObject != null)
                {
                    referencedObjects.Add(parentObject);
                    string parentKey = this.Key;

                    if (parentObject is SysTable)
                    {
                        foreach (SysIndexObject succ in ((SysTable)parentObject).Indexes)
                        {
                            if (succ.IndexId == 1 && succ.Key != parentKey)
                            {
                                referencedObjects.Add(succ);
                            }
                        }
                    }
                }

                SysIndexObject uniqueIndex = Container.GetIndex(_parentObjectID, _uniqueIndexID);
                if (uniqueIndex != null)
                {
                    referencedObjects.AddRange(uniqueIndex.ReferencedObjectsInternal);
                }

                return referencedObjects;
            }
        }

        /// <summary>
        /// Returns the SchemaEntry's parent object, or null if the object does not have one
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        internal override SysEntry ParentObjectInternal
        {
            get { return this.Container.GetClassedObject(DatabaseObjectClass.ObjectOrColumn, _parentObjectID); }
        }


        /// <summary>
        /// Gets the current entry's ObjectMajorId property. [Read-Only]
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public override int ObjectMajorId
        {
            get { return _objectID; }
        }

        /// <summary>
        /// Gets the current entry's ObjectMinorId property. [Read-Only]
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public override int ObjectMinorId
        {
            get { return 0; }
        }

        /// <summary>
        /// Gets the current entry's ObjectName property. [Read-Only]
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public override string ObjectName
        {
            get { return _name; }
        }

        /// <summary>
        /// Gets the current entry's ParentObjectMajorId property. [Read-Only]
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public override int ParentObjectMajorId
        {
            get { return _parentObjectID; }
        }

        /// <summary>
        /// Gets the current entry's ObjectSchemaId property. [Read-Only]
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public override int ObjectSchemaId
        {
            get { return _schemaID; }
        }

        /// <summary>
        /// Gets the current entry's ObjectPrincipalId property. [Read-Only]
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public override int ObjectPrincipalId
        {
            get { return _principalID; }
        }

        /// <summary>
        /// Returns the entry's database object class property according to the DatabaseObjectClass enumeration. [Read-Only]
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public override DatabaseObjectClass ObjectClass
        {
            get { return DatabaseObjectClass.ObjectOrColumn; }
        }

        /// <summary>
        /// Returns the entry's database object subclass according to the DatabaseObjectSubClass enumeration. [Read-Only]
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public override DatabaseObjectSubClass ObjectSubClass
        {
            get { return DatabaseObjectSubClass.UniqueConstraint; }
        }

        /// <summary>
        /// Returns the minimum version (according to DatabaseServerVersion) that can support this type of object. [Read-Only]
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public override DatabaseServerVersion MinimumCompatibilityLevel
        {
            get { return DatabaseServerVersion.SqlServer2000; }
        }

        /// <summary>
        /// Gets a value that determines if the object can be transacted.  Typically, Constraints, Indexes, 
        /// Notification Services can is optional as a part of a parent object, and therefore are not 
        /// transactable.  If this property is set to True, it is important that nothing in the set of 
        /// dependent objects does not support being encapsulated within a transaction.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", Justification = "IsTransactable is relative to the non-static SysEntry implementation.")]
        public override bool IsTransactable(DatabaseServerVersion serverVersion)
        {
            return true;
        }


        /// <summary>
        /// Gets a value that indicates if the specific object instance requires dependency checking before being dropped.  Represents a Destructive => Has Dependents Flag relationship.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public override bool RequiresDependencyChecking
        {
            get { return false; }
        }

        /// <summary>
        /// Returns the representive name for the object class, as a noun in the singular form.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public override string RepresentativeNoun
        {
            get { return "Unique Constraint"; }
        }

        /// <summary>
        /// Returns the representive name for the object class, in the plural form.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public override string RepresentativePlural
        {
            get { return "Unique Constraints"; }
        }

        /// <summary>
        /// Returns the associated icon as an <see cref="Image"/> for the entry that represents the type visually.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public override Image Icon
        {
            get { return Properties.Resources.SysUniqueConstraint; }
        }


        /// <summary>
        /// Returns status about whether or not the entry typically supports comparison.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public override bool IsComparable
        {
            get { return _isTableConstraint && ParentObject != null && ParentObject.IsComparable; }
        }

        /// <summary>
        /// Determines if this object supports having an owner attribute -2147483648 in the entry table 
        /// and was schema transferred that will break the entry dependency.  The entries that this includes are principal owned objects (Messages).
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public override bool HasOwner { get { return true; } }

        /// <summary>
        /// Determines if this object supports being schema transferred, based on whether or not it exists within a Schema container.  Tables, Views, Stored Procedures are Schema Entries, while Indexes and Check Constraints are not. [Read-Only].
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public override bool IsSchemaScoped { get { return true; } }

        /// <summary>
        /// Generates an iterable array of STRING objects that represent SQL expressions optionally with their own GO batch
        /// that, when executed, causes the instance to be written to the database server.
        /// </summary>
        /// <param name="generationType">A value indicating what manner of Transact-SQL script that should be generated.</param>
        /// <param name="options">The <see cref="GenerationOptions"/> instance to use when generating a script.</param>
        /// <returns>An iterable collection of STRING objects that represent SQL expressions with their own GO batch.</returns>
        public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
        {
            return Script(generationType, options, serverVersion, false);
        }

        /// <summary>
        /// Generates an iterable array of STRING objects that represent SQL expressions optionally with their own GO batch
        /// that, when executed, causes the instance to be written to the database server.
        /// </summary>
        /// <param name="generationType">A value indicating what manner of Transact-SQL script that should be generated.</param>
        /// <param name="options">The <see cref="GenerationOptions"/> instance to use when generating a script.</param>
        /// <param name="forInlineTableCreation">A value indicating if the script should be generated for inline table exection.</param>
        /// <returns>An iterable collection of STRING objects that represent SQL expressions with their own GO batch.</returns>
        [SuppressMessage("Microsoft.Globalization", "CA1303:DoNotPassLiteralsAsLocalizedParameters", MessageId = "System.ArgumentException", Justification = "Exception should be completely hidden from user.")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", Justification = "Script is not a static member, so validation of self is inherent.")]
        [SuppressMessage("Microsoft.Globalization", "CA1303:DoNotPassLiteralsAsLocalizedParameters", MessageId = "Garvibex.SchemaEngine.Generation.ScriptGenerationWarning", Justification = "Literal string is not localized")]
        [SuppressMessage("Microsoft.Globalization", "CA1303:DoNotPassLiteralsAsLocalizedParameters", MessageId = "System.InvalidOperationException", Justification = "Literal exception is not localized.")]
        [SuppressMessage("Microsoft.Globalization", "CA1303:DoNotPassLiteralsAsLocalizedParameters", MessageId = "System.ArgumentException", Justification = "Literal exception is not localized.")]
        [System.ComponentModel.Localizable(false)]
        public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion, bool forInlineTableCreation)
        {
            if (options == null)
            {
                throw new ArgumentException("Options must be a valid GenerationOptions structure", "options");
            }

            StringBuilder tSql = new StringBuilder(256);
            List<ScriptGenerationWarning> warnings = new List<ScriptGenerationWarning>(0);
            List<string> scriptCollection = new List<string>();

            switch (generationType)
            {
                case ScriptGenerationType.Drop:
                case ScriptGenerationType.DropPostCreate:
                    scriptCollection.Add(DropScript());
                    break;
                case ScriptGenerationType.Create:
                case ScriptGenerationType.CreatePostRestore:
                    {
                        SysEntry parentEntry = this.ParentObject;
                        SysIndexObject uniqueIndex = this.Container.GetIndex(_parentObjectID, _uniqueIndexID);

                        if (parentEntry != null && uniqueIndex is SysIndex)
                        {
                            SysIndex uniqueIdx = uniqueIndex as SysIndex;
                            SysTable parentTable = parentEntry as SysTable;

                            if (!forInlineTableCreation)
                            {
                                if (uniqueIdx.IsMemoryOptimized || (parentTable != null && parentTable.IsMemoryOptimized))
                                {
                                    scriptCollection.Add("-- Constraints for memory optimized objects are created in-line");
                                    break;
                                }
                            }

                            StringBuilder colString = new StringBuilder(1024);
                            StringBuilder includeString = new StringBuilder(1024);
                            bool hasIncludedColumns = false;
                            SysUniqueConstraintColumn partitionedColumn = null;

                            _uniqueConstraintColumns.Sort();

                            foreach (SysUniqueConstraintColumn succ in _uniqueConstraintColumns)
                            {
                                if (succ.IsIncludedColumn)
                                {
                                    hasIncludedColumns = true;
                                    if (includeString.Length == 0)
                                    {
                                        includeString.AppendLine("INCLUDE (");
                                        includeString.Append("  ");
                                    }
                                    else
                                    {
                                        includeString.Append(", ");
                                    }

                                    includeString.Append(this.Container.GetColumnName(_parentObjectID, succ.ColumnID).DelimitSqlIdentifier());
                                }
                                else
                                {
                                    colString.Append(colString.Length > 0 ? ", " : "  ");
                                    colString.Append(this.Container.GetColumnName(_parentObjectID, succ.ColumnID).DelimitSqlIdentifier());

                                    if (!uniqueIdx.IsMemoryOptimized)
                                    {
                                        colString.Append(succ.IsDescendingKey ? " DESC" : " ASC");
                                    }
                                }

                                if (succ.PartitionOrdinal > 0)
                                {
                                    partitionedColumn = succ;
                                }
                            }

                            if (includeString.Length > 0)
                            {
                                includeString.AppendLine(string.Empty);
                                includeString.Append(")");
                            }

                            if (!forInlineTableCreation)
                            {
                                tSql.Append("ALTER TABLE ");
                                tSql.AppendLine(parentEntry.ObjectQualifiedName);
                                tSql.Append("ADD ");
                            }

                            bool isConstraintNameSpecified = true;

                            if (!options.AllowSystemNamedConstraints || !_isSystemNamed)
                            {
                                tSql.Append("CONSTRAINT ");
                                tSql.AppendLine(this._name.DelimitSqlIdentifier());

                                isConstraintNameSpecified = false;
                            }
                            else
                            {
                                tSql.AppendLine();
                            }

                            tSql.Append("UNIQUE ");

                            if (uniqueIdx.IsMemoryOptimized)
                            {
                                tSql.AppendLine("NONCLUSTERED HASH");
                            }
                            else
                            {
                                tSql.AppendLine(!uniqueIdx.IsClustered ? "NONCLUSTERED" : "CLUSTERED");
                            }
                            tSql.AppendLine("(");
                            tSql.AppendLine(colString.ToString());
                            tSql.AppendLine(")");

                            if (hasIncludedColumns && !uniqueIdx.IsMemoryOptimized)
                            {
                                if (serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005))
                                {
                                    tSql.AppendLine(includeString.ToString());
                                }
                                else
                                {
                                    warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Medium, string.Format(CultureInfo.CurrentCulture, Properties.Strings.SysUniqueConstraint_INCLUDED_columns_cannot_be_specified_for_versions_of_SQL_Server_prior_to_2005__INCLUDE_clause_for_unique_constraint__0__will_not_be_generated_, ObjectDesriptiveName), this));
                                }
                            }

                            List<string> postExecutedStatements;
                            tSql.Append(uniqueIdx.DescribeIndexOptions(serverVersion, options, true, isConstraintNameSpecified, forInlineTableCreation, false, warnings, out postExecutedStatements));

                            if (!options.IsAzureTarget)
                            {
                                SysEntry idxDataSpace = this.Container.GetClassedObject(DatabaseObjectClass.DataSpace, uniqueIdx.DataSpaceId);

                                if (idxDataSpace is SysPartitionScheme)
                                {
                                    if (serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005))
                                    {
                                        if (partitionedColumn != null)
                                        {
                                            tSql.AppendLine().Append("ON ");
                                            tSql.Append(idxDataSpace.ObjectName.DelimitSqlIdentifier());
                                            tSql.Append(" (");
                                            tSql.Append(this.Container.GetColumnName(this._parentObjectID, partitionedColumn.ColumnID).DelimitSqlIdentifier());
                                            tSql.Append(")");
                                        }
                                    }
                                    else
                                    {
                                        if (idxDataSpace != null)
                                        {
                                            warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Medium, string.Format(CultureInfo.CurrentCulture, Properties.Strings.SysUniqueConstraint_Indexes___index_supported_constraints_cannot_be_placed_on_a_partition_scheme_in_SQL_Server_versions_prior_to_2005__Unique_constraint__0__will_be_created_on_the_default_filegroup_, ObjectDesriptiveName), this));
                                        }
                                    }
                                }
                                else if (idxDataSpace != null)
                                {
                                    tSql.AppendLine().Append("ON ");
                                    tSql.Append(idxDataSpace.ObjectName.DelimitSqlIdentifier());
                                }
                            }

                            if (!forInlineTableCreation)
                            {
                                tSql.Append(";");
                            }

                            scriptCollection.Add(tSql.ToString());

                            if (postExecutedStatements != null)
                            {
                                scriptCollection.AddRange(postExecutedStatements);
                            }

                            if (uniqueIdx.IsDisabled)
                            {
                                if (serverVersion.IsEqualToOrHigherThan(DatabaseServerVersion.SqlServer2005))
                                {
                                    tSql.Length = 0;
                                    tSql.Append("ALTER INDEX ");
                                    tSql.AppendLine(uniqueIndex.Name.DelimitSqlIdentifier());
                                    tSql.Append("ON ");
                                    tSql.Append(parentEntry.ObjectQualifiedName);
                                    tSql.Append(" DISABLE;");
                                    scriptCollection.Add(tSql.ToString());
                                }
                                else
                                {
                                    warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.High, string.Format(CultureInfo.CurrentCulture, Properties.Strings.SysUniqueConstraint_Indexes_cannot_be_disabled_on_SQL_Server_versions_prior_to_2005__Unique_constraint__0__will_be_created_in_an_enabled_state_, ObjectDesriptiveName), this));
                                }
                            }
                        }
                    }
                    break;
            }

            switch (generationType)
            {
                case ScriptGenerationType.Drop:
                case ScriptGenerationType.DropPostCreate:
                    return new ScriptStorage(scriptCollection, warnings, this, serverVersion, generationType);
                default:
                    SysEntry parentObject = this.ParentObject;
                    bool usesAnsiNulls = true;
                    bool usesQuotedIdentifier = true;
                    if (parentObject is SysTable)
                    {
                        usesAnsiNulls = (parentObject as SysTable).UsesAnsiNulls;
                    }
                    else if (parentObject is SysView)
                    {
                        SysView parentView = parentObject as SysView;
                        usesAnsiNulls = parentView.UsesAnsiNulls;
                        usesQuotedIdentifier = parentView.UsesQuotedIdentifier;
                    }

                    return new ScriptStorage(scriptCollection, warnings, this, serverVersion, generationType, usesQuotedIdentifier, usesAnsiNulls);
            }
        }

        /// <summary>
        /// Generates a string that can be used to determine if the current SchemaEntry instance is present on
        /// a database target.
        /// </summary>
        /// <param name="serverVersion">The server version to generate a request for.</param>
        /// <returns>A string containing Transact-SQL.</returns>
        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        {
            StringBuilder tSql = new StringBuilder(128);

            if (serverVersion == DatabaseServerVersion.SqlServer2000)
            {
                tSql.Append("SELECT * FROM [sysobjects] ");
                tSql.Append("WHERE ");
                tSql.Append("[id] = OBJECT_ID(N'");
                tSql.Append(this.ObjectQualifiedName.EscapeSqlQuotes());
                tSql.Append("')");
                tSql.Append(" AND OBJECTPROPERTY([id], 'IsUniqueCnst') = 1");
            }
            else
            {
                tSql.Append("SELECT * FROM [sys].[key_constraints] ");
                tSql.Append("WHERE ");
                tSql.Append("[object_id] = OBJECT_ID(N'");
                tSql.Append(this.ObjectQualifiedName.EscapeSqlQuotes());
                tSql.Append("')");
                tSql.Append(" AND OBJECTPROPERTY([object_id], 'IsUniqueCnst') = 1");
            }

            return tSql.ToString();
        }

        #endregion

        #region Obsolete Stuff

        /// <summary>
        /// Indicates the highest server version for which functionality needed by the object is compatible with.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public override DatabaseServerVersion CompatibilityLevel
        {
            get
            {
                return DatabaseServerVersion.SqlServer2000;
            }
        }
        #endregion
    }
}
