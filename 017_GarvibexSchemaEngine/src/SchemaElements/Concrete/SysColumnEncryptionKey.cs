/*
 * Models a SQL Server column encryption key as a schema entry that is loaded from reader rows,
 * compared with another key, and scripted back to T-SQL. FromDataReader takes the key name and id
 * from the current row, then gathers one SysColumnEncryptionKeyValue per following row with the
 * same key id, so the rows must arrive grouped by key. Script and ReferencedObjectsInternal both
 * resolve each value's column master key id through Container, so Container must be set before
 * either runs. IsEqualTo sorts both value lists by master key id before pairing them, which
 * reorders those lists in place.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Xml.Serialization;
using GarbeNix.Common.Sql;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    /// <summary>
    /// The key is a database-level object: it has no parent, schema or owner, and its identity
    /// comes from ColumnEncryptionKeyId and Name.
    /// </summary>
    [Serializable, System.ComponentModel.Localizable(false)]
    public class SysColumnEncryptionKey : SysEntry
    {
        /// <summary>
        /// Builds a single script string for Drop or Create. Any other generation type falls
        /// through the switch and yields a script holding an empty string. The warning list is
        /// always empty.
        /// </summary>
        public override Garvibex.SchemaEngine.Generation.ScriptStorage Script(Garvibex.SchemaEngine.Enumerations.ScriptGenerationType generationType, Garvibex.SchemaEngine.Configuration.GenerationOptions options, Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion serverVersion)
        {
            if (options == null)
            {
                throw new ArgumentNullException("options");
            }
            StringBuilder q = new StringBuilder(0x100);
            List<Garvibex.SchemaEngine.Generation.ScriptGenerationWarning> list = new List<Garvibex.SchemaEngine.Generation.ScriptGenerationWarning>(0);
            switch (generationType)
            {
                case Garvibex.SchemaEngine.Enumerations.ScriptGenerationType.Drop:
                    // Drop needs only the qualified name; the key's values are not part of the
                    // statement.
                    q.Append("DROP COLUMN ENCRYPTION KEY ");
                    q.Append(this.ObjectQualifiedName);
                    break;

                case Garvibex.SchemaEngine.Enumerations.ScriptGenerationType.Create:
                    {
                        q.Append("CREATE COLUMN ENCRYPTION KEY ").AppendLine(this.ObjectQualifiedName);
                        q.AppendLine("WITH VALUES");
                        // Each value becomes one parenthesised block. For example, with two values
                        // the first block ends with "),", and the second ends with ")", so the
                        // VALUES list stays comma separated.
                        for (int i = 0; i < this.ColumnEncryptionKeyValues.Count; i++)
                        {
                            SysColumnEncryptionKeyValue keyValue = this.ColumnEncryptionKeyValues[i];
                            q.AppendLine("(");
                            // The master key is looked up by id in the container. If it is not
                            // found, the COLUMN_MASTER_KEY line is left out and the block starts
                            // with ALGORITHM.
                            SysEntry sysObject = this.Container.GetClassedObject(Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ColumnMasterKey, keyValue.ColumnMasterKeyId);
                            if (sysObject != null)
                            {
                                q.Append("    COLUMN_MASTER_KEY = ").Append(sysObject.ObjectQualifiedName).AppendLine(",");
                            }
                            q.Append("    ALGORITHM = '").Append(keyValue.EncryptionAlgorithmName);
                            // The ALGORITHM string literal is closed here. A trailing comma is
                            // added only when an ENCRYPTED_VALUE line follows.
                            if (keyValue.EncryptedValue != null)
                            {
                                q.AppendLine("',");
                                // The byte array is rendered as a SQL literal by
                                // SqlObjectFormatter.
                                q.Append("    ENCRYPTED_VALUE = ").AppendLine(SqlObjectFormatter.GetFormattedSql(keyValue.EncryptedValue, string.Empty, false));
                            }
                            else
                            {
                                q.AppendLine("'");
                            }
                            q.AppendLine((i < (this.ColumnEncryptionKeyValues.Count - 1)) ? ")," : ")");
                        }
                        break;
                    }
            }
            return new Garvibex.SchemaEngine.Generation.ScriptStorage(new string[] { q.ToString() }, list, this, serverVersion, generationType);
        }

        /// <summary>
        /// Returns a query that yields a row when a key with this name exists. Single quotes in
        /// Name are doubled, so a name such as O'Key becomes the literal 'O''Key'.
        /// </summary>
        public override string GetPresenceCheckSql(Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion serverVersion)
        {
            StringBuilder q = new StringBuilder(0x80);
            q.Append("SELECT * FROM [sys].[column_encryption_keys] ");
            q.Append("WHERE ");
            q.Append("[name] = '");
            q.Append(this.Name.Replace("'", "''"));
            q.Append("'");
            return q.ToString();
        }

        /// <summary>
        /// Column encryption keys first appear in SQL Server 2016, so both this property and
        /// MinimumCompatibilityLevel report that version.
        /// </summary>
        [XmlIgnore]
        public override Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion CompatibilityLevel
        {
            get
            {
                return Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.SqlServer2016;
            }
        }

        public string Name { get; set; }

        public int ColumnEncryptionKeyId { get; set; }

        /// <summary>
        /// Holds one entry per encrypted value. The default constructor sets it to an empty list,
        /// so a fresh instance never holds null here.
        /// </summary>
        public List<SysColumnEncryptionKeyValue> ColumnEncryptionKeyValues { get; set; }

        public SysColumnEncryptionKey()
        {
            this.ColumnEncryptionKeyValues = new List<SysColumnEncryptionKeyValue>();
        }

        /// <summary>
        /// Copies the container, name and id. It builds a new value object for each source value,
        /// so the two lists can be sorted or extended independently.
        /// </summary>
        public SysColumnEncryptionKey(SysColumnEncryptionKey sourceObject)
            : this()
        {
            this.Container = sourceObject.Container;

            this.Name = sourceObject.Name;
            this.ColumnEncryptionKeyId = sourceObject.ColumnEncryptionKeyId;

            for (int i = 0; i < sourceObject.ColumnEncryptionKeyValues.Count; i++)
            {
                this.ColumnEncryptionKeyValues.Add(new SysColumnEncryptionKeyValue(sourceObject.ColumnEncryptionKeyValues[i]));
            }
        }

        /// <summary>
        /// Builds a key from the reader's current row and from any following rows that share its
        /// key id.
        /// </summary>
        private SysColumnEncryptionKey(System.Data.IDataReader dataReader)
            : this()
        {
            this.FromDataReader(dataReader);
        }

        /// <summary>
        /// Expects the reader to be positioned on a row, with column 0 holding the name, column 1
        /// the key id and columns 2 to 4 the value fields. It consumes rows until Read returns
        /// false and then returns true. If a row with a different key id appears, it returns false
        /// and leaves the reader on that row.
        /// </summary>
        public override bool FromDataReader(System.Data.IDataReader dataReader)
        {
            if (!dataReader.IsDBNull(0))
            {
                this.Name = dataReader.GetString(0);
            }

            if (!dataReader.IsDBNull(1))
            {
                this.ColumnEncryptionKeyId = dataReader.GetInt32(1);
            }

            // A row adds a value only when at least one of its value columns is non-null, as
            // reported by IsValid.
            SysColumnEncryptionKeyValue keyValue = new SysColumnEncryptionKeyValue();
            keyValue.FromDataReader(dataReader);
            if (keyValue.IsValid)
            {
                this.ColumnEncryptionKeyValues.Add(keyValue);
            }

            // The current key id marks where this key's run of rows ends.
            int currentColumnEncryptionKeyId = dataReader.GetInt32(1);

            while (dataReader.Read())
            {
                if (dataReader.GetInt32(1) != currentColumnEncryptionKeyId)
                {
                    return false; // Unexpected condition encountered - not finishing...
                }

                keyValue = new SysColumnEncryptionKeyValue();
                keyValue.FromDataReader(dataReader);
                if (keyValue.IsValid)
                {
                    this.ColumnEncryptionKeyValues.Add(keyValue);
                }
            }

            return true;
        }

        /// <summary>
        /// Returns false, with differenceFields set to null, when entry is not a column encryption
        /// key. differenceFields also stays null when nothing differs; otherwise it holds one field
        /// per difference found.
        /// </summary>
        public override bool IsEqualTo(SysEntry entry, Garvibex.SchemaEngine.Configuration.ComparisonOptions options, IList<Garvibex.SchemaEngine.Comparison.SchemaDifference> additionalDifferences, out IList<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField> differenceFields)
        {
            if (!(entry is SysColumnEncryptionKey))
            {
                differenceFields = null;
                return false;
            }
            SysColumnEncryptionKey otherEntry = entry as SysColumnEncryptionKey;
            List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField> list = null;

            bool equal = true;

            // When the counts differ, only a count difference is recorded and the values
            // themselves are not compared.
            if (this.ColumnEncryptionKeyValues.Count != otherEntry.ColumnEncryptionKeyValues.Count)
            {
                if (list == null)
                {
                    list = new List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
                }
                list.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("Value Count", "Value Count", this.ColumnEncryptionKeyValues.Count.ToString(System.Globalization.CultureInfo.CurrentCulture), otherEntry.ColumnEncryptionKeyValues.Count.ToString(System.Globalization.CultureInfo.CurrentCulture), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.SubEntryCount));
                equal = false;
            }
            else
            {
                // Sort uses SysColumnEncryptionKeyValue.CompareTo, which orders by
                // ColumnMasterKeyId. For example, lists with master key ids [7,3] and [3,7] both
                // become [3,7], so values are paired by master key rather than by load order. This
                // changes the order of both entries' lists.
                this.ColumnEncryptionKeyValues.Sort();
                otherEntry.ColumnEncryptionKeyValues.Sort();

                for (int i = 0; i < this.ColumnEncryptionKeyValues.Count; i++)
                {
                    SysColumnEncryptionKeyValue thisValue = this.ColumnEncryptionKeyValues[i];
                    SysColumnEncryptionKeyValue otherValue = otherEntry.ColumnEncryptionKeyValues[i];

                    // The SubObject index in the field names is the position after sorting, not
                    // the position in the original list.
                    if (!Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareBytes(thisValue.EncryptedValue, otherValue.EncryptedValue))
                    {
                        if (list == null)
                        {
                            list = new List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
                        }
                        list.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("EncryptedValue (SubObject " + i.ToString(System.Globalization.CultureInfo.CurrentCulture) + ")", "encrypted_value (SubObject " + i.ToString(System.Globalization.CultureInfo.CurrentCulture) + ")", (thisValue.EncryptedValue == null) ? null : thisValue.EncryptedValue.ToString(), (otherValue.EncryptedValue == null) ? null : otherValue.EncryptedValue.ToString(), Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.SubEntry));
                        equal = false;
                    }

                    // Whether the comparison is case sensitive follows
                    // options.UseCaseSensitiveMatching.
                    if (!Garvibex.SchemaEngine.Comparison.ComparisonHelper.CompareString(thisValue.EncryptionAlgorithmName, otherValue.EncryptionAlgorithmName, options.UseCaseSensitiveMatching))
                    {
                        if (list == null)
                        {
                            list = new List<Garvibex.SchemaEngine.Comparison.SchemaDifferenceField>();
                        }
                        list.Add(new Garvibex.SchemaEngine.Comparison.SchemaDifferenceField("EncryptionAlgorithmName (SubObject " + i.ToString(System.Globalization.CultureInfo.CurrentCulture) + ")", "encryption_algorithm_name (SubObject " + i.ToString(System.Globalization.CultureInfo.CurrentCulture) + ")", thisValue.EncryptionAlgorithmName, otherValue.EncryptionAlgorithmName, Garvibex.SchemaEngine.Enumerations.FieldDifferenceType.SubEntry));
                        equal = false;
                    }
                }
            }
            differenceFields = list;
            return equal;
        }

        /// <summary>
        /// Resolves each distinct master key id once. For example, values with ids 5, 5 and 7 cause
        /// lookups for 5 and 7 only. Ids that Container cannot resolve are skipped.
        /// </summary>
        [XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            get
            {
                List<SysEntry> referencedObjects = new List<SysEntry>();

                HashSet<int> uniqueCMKIds = new HashSet<int>(this.ColumnEncryptionKeyValues.Select(x => x.ColumnMasterKeyId));
                foreach (int cmkId in uniqueCMKIds)
                {
                    SysEntry cmk = this.Container.GetClassedObject(Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ColumnMasterKey, cmkId);
                    if (cmk != null)
                    {
                        referencedObjects.Add(cmk);
                    }
                }

                return referencedObjects;
            }
        }

        /// <summary>
        /// A key has no parent object. Among the id properties below, only ObjectMajorId is
        /// non-zero.
        /// </summary>
        [XmlIgnore]
        internal override SysEntry ParentObjectInternal
        {
            get
            {
                return null;
            }
        }

        /// <summary>
        /// Returns the key id that FromDataReader reads from column 1.
        /// </summary>
        [XmlIgnore]
        public override int ObjectMajorId
        {
            get
            {
                return this.ColumnEncryptionKeyId;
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
                return this.Name;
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
        public override Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass ObjectClass
        {
            get
            {
                return Garvibex.SchemaEngine.Enumerations.DatabaseObjectClass.ColumnEncryptionKey;
            }
        }

        [XmlIgnore]
        public override Garvibex.SchemaEngine.Enumerations.DatabaseObjectSubClass ObjectSubClass
        {
            get
            {
                return Garvibex.SchemaEngine.Enumerations.DatabaseObjectSubClass.ColumnEncryptionKey;
            }
        }

        [XmlIgnore]
        public override Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion MinimumCompatibilityLevel
        {
            get
            {
                return Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion.SqlServer2016;
            }
        }

        /// <summary>
        /// Returns true for every server version.
        /// </summary>
        public override bool IsTransactable(Garvibex.SchemaEngine.Enumerations.DatabaseServerVersion ServerVersion)
        {
            return true;
        }

        /// <summary>
        /// Returns false, so dependency checking is switched off for this object type.
        /// </summary>
        [XmlIgnore]
        public override bool RequiresDependencyChecking
        {
            get
            {
                return false;
            }
        }

        [XmlIgnore]
        public override string RepresentativeNoun
        {
            get
            {
                return "Column Encryption Key";
            }
        }

        [XmlIgnore]
        public override string RepresentativePlural
        {
            get
            {
                return "Column Encryption Keys";
            }
        }

        /// <summary>
        /// Uses the ColumnSecurity resource image.
        /// </summary>
        [XmlIgnore]
        public override Image Icon
        {
            get
            {
                return Garvibex.SchemaEngine.Properties.Resources.ColumnSecurity;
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

        /// <summary>
        /// The key has no owner and is not schema scoped, which matches the zero principal and
        /// schema ids above.
        /// </summary>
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
    }
}
