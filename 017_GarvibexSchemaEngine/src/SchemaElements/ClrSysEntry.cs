/*
 * Gives entries that hang under another SysEntry, such as ClrClassSysEntry under a SysAssembly and
 * ClrMemberSysEntry under a SysAssemblyType, one fixed set of SysEntry answers. Only the name and
 * the owning entry vary between instances, and both are set in the constructor. Every other member
 * returns a constant, so these entries never read data, never produce script and never count as
 * equal to anything.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;


namespace Garvibex.SchemaEngine.SchemaElements
{
    public abstract class ClrSysEntry
        : SysEntry
    {
        private readonly string _name;
        private readonly SysEntry _parent;

        protected ClrSysEntry(string name, SysEntry owningEntry)
        {
            // The owner is required because its Container is read on the next lines. The name is
            // not checked, so a null name makes ObjectName null.
            if (owningEntry == null)
            {
                throw new ArgumentNullException("owningEntry");
            }

            _name = name;
            _parent = owningEntry;
            // The container is copied once, so the owner must already have its Container set when
            // this entry is built.
            Container = owningEntry.Container;
        }


        public override bool FromDataReader(IDataReader dataReader)
        {
            // It reports success without reading any column, so an entry keeps exactly what its
            // constructor gave it.
            return true;
        }

        public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options,
                                             DatabaseServerVersion serverVersion)
        {
            // Callers receive null here, not an empty ScriptStorage.
            return null;
        }

        public override string GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        {
            return string.Empty;
        }

        [XmlIgnore]
        public override DatabaseServerVersion CompatibilityLevel
        {
            // This is fixed at SqlServer2005, the same value as MinimumCompatibilityLevel below.
            get { return DatabaseServerVersion.SqlServer2005; }
        }

        public override bool IsEqualTo(SysEntry entry, ComparisonOptions options,
                                       IList<SchemaDifference> additionalDifferences,
                                       out IList<SchemaDifferenceField> differenceFields)
        {
            // The out list has to be assigned before returning, so a fresh empty list is handed
            // back alongside a false result.
            differenceFields = new List<SchemaDifferenceField>();
            return false;
        }

        [XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal
        {
            // A new list with zero capacity is built on every read, so changing one result does
            // not affect later reads.
            get { return new List<SysEntry>(0); }
        }

        [XmlIgnore]
        internal override SysEntry ParentObjectInternal
        {
            // This is the entry passed to the constructor: the assembly for class entries and the
            // assembly type for member entries.
            get { return _parent; }
        }

        [XmlIgnore]
        public override int ObjectMajorId
        {
            // Every id below is zero, so two entries of this kind differ only by ObjectName and
            // ParentObjectInternal.
            get { return 0; }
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
            get { return 0; }
        }

        [XmlIgnore]
        public override int ObjectPrincipalId
        {
            get { return 0; }
        }

        [XmlIgnore]
        public override DatabaseObjectClass ObjectClass
        {
            get { return DatabaseObjectClass.None; }
        }

        [XmlIgnore]
        public override DatabaseServerVersion MinimumCompatibilityLevel
        {
            get { return DatabaseServerVersion.SqlServer2005; }
        }

        public override bool IsTransactable(DatabaseServerVersion serverVersion)
        {
            return false;
        }

        [XmlIgnore]
        public override bool RequiresDependencyChecking
        {
            get { return false; }
        }

        [XmlIgnore]
        public override bool IsComparable
        {
            // This stays false to match IsEqualTo above, which never reports a match.
            get { return false; }
        }

        [XmlIgnore]
        public override bool HasOwner
        {
            get { return false; }
        }

        [XmlIgnore]
        public override bool IsSchemaScoped
        {
            get { return false; }
        }
    }
}
