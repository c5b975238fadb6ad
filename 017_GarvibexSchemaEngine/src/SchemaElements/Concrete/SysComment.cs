/*
 * Holds a module definition's text as read from a data reader, where one definition can arrive as
 * several rows that share an object id. FromDataReader reads those rows in order and joins their
 * text, and stops when the id changes, so a caller can walk a single reader through many
 * definitions. The entry is only loaded and never compared or scripted: IsComparable is false, and
 * IsEqualTo, Script and Icon throw NotSupportedException. Identity and equality rest on the object
 * id alone.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Properties;
using GarbeNix.Common.Sql;
using System.Xml.Serialization;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
    [Serializable]
    public class SysComment : SysEntry, IAttachableScopeEntry
    {
        /// <summary>
        /// Also exposed as ObjectMajorId, and the only field used by Equals and GetHashCode.
        /// </summary>
        private Int32 _objectId;
        private String _text;
        private Boolean _isEncrypted;

        //
        // attributes
        //
        public Int32 ObjectId { get { return (_objectId); } set { _objectId = value; } }
        public String Text { get { return (_text); } set { _text = value; } }
        public Boolean IsEncrypted { get { return (_isEncrypted); } set { _isEncrypted = value; } }

        // 
        // basic methods
        // 
        public override Boolean FromDataReader(IDataReader dataReader)
        {
            // The reader must already be on this object's first row, because nothing here calls
            // Read first. A null column leaves its field at the default of 0, false or null.
            if (!dataReader.IsDBNull(0))
                _objectId = dataReader.GetInt32(0);
            if (!dataReader.IsDBNull(1))
                _isEncrypted = dataReader.GetBoolean(1);
            if (!dataReader.IsDBNull(2))
                _text = dataReader.GetString(2);

            // Keeps the first row's id so the loop can tell where this object's rows end.
            Int32 objectId = dataReader.GetInt32(0);
            while (dataReader.Read())
            {
                // With rows (5,"AB"), (5,"CD"), (7,"EF"), Text becomes "ABCD" and the method
                // returns false while the reader sits on the id 7 row, so the next entry can start
                // from that row. It returns true only when the reader runs out of rows.
                if (dataReader.GetInt32(0) != objectId)
                    return (false);
                // As with the first row, a null text column in a later row is skipped.
                if (!dataReader.IsDBNull(2))
                    _text += dataReader.GetString(2);
            }

            return (true);
        }

        /// <summary>
        /// Always true, whatever the server version.
        /// </summary>
        public override Boolean IsTransactable(DatabaseServerVersion serverVersion)
        {
            return (true);
        }

        [XmlIgnore]
        public override DatabaseServerVersion MinimumCompatibilityLevel
        { get { return (DatabaseServerVersion.SqlServer2000); } }

        /// <summary>
        /// Supplies no presence check, because it always returns an empty string.
        /// </summary>
        public override String GetPresenceCheckSql(DatabaseServerVersion serverVersion)
        { return (String.Empty); }

        [XmlIgnore]
        internal override List<SysEntry> ReferencedObjectsInternal
        { get { return (new List<SysEntry>(0)); } }

        [XmlIgnore]
        internal override SysEntry ParentObjectInternal
        { get { return (null); } }

        [XmlIgnore]
        public override DatabaseServerVersion CompatibilityLevel
        { get { return (DatabaseServerVersion.SqlServer2000); } }

        // 
        // comparison methods
        //
        public override Boolean IsEqualTo(
            SysEntry entry,
            ComparisonOptions options,
            IList<SchemaDifference> additionalDifferences,
            out IList<SchemaDifferenceField> differenceFields
        )
        {
            // Comment entries are never compared, which fits IsComparable being false.
            throw (new NotSupportedException());
        }

        /// <summary>
        /// Reports the loaded object id, so other code can pair this text with the object that owns
        /// it.
        /// </summary>
        [XmlIgnore]
        public override Int32 ObjectMajorId
        { get { return (_objectId); } }

        [XmlIgnore]
        public override Int32 ObjectMinorId
        { get { return (0); } }

        [XmlIgnore]
        public override String ObjectName
        { get { return (String.Empty); } }

        [XmlIgnore]
        public override Int32 ParentObjectMajorId
        { get { return (0); } }

        [XmlIgnore]
        public override Int32 ObjectSchemaId
        { get { return (0); } }

        [XmlIgnore]
        public override Int32 ObjectPrincipalId
        { get { return (0); } }

        // 
        // generation methods
        // 
        public override ScriptStorage Script(ScriptGenerationType generationType, GenerationOptions options, DatabaseServerVersion serverVersion)
        {
            throw (new NotSupportedException("Cannot Script a SysComment"));
        }

        [XmlIgnore]
        public override DatabaseObjectClass ObjectClass
        { get { return (DatabaseObjectClass.SqlServer2000ModuleDefinition); } }

        [XmlIgnore]
        public override DatabaseObjectSubClass ObjectSubClass
        { get { return (DatabaseObjectSubClass.SqlServer2000ModuleDefinition); } }
        /// <summary>
        /// Unlike SysDatabase, this entry asks for dependency checking.
        /// </summary>
        [XmlIgnore]
        public override Boolean RequiresDependencyChecking { get { return (true); } }

        [XmlIgnore]
        public override String RepresentativeNoun
        { get { return (Strings.SysComment_Comment); } }

        [XmlIgnore]
        public override String RepresentativePlural
        { get { return (Strings.SysComment_Comments); } }

        // 
        // rendering methods
        // 
        [XmlIgnore]
        public override Image Icon
        { get { throw (new NotSupportedException("Cannot render an icon for a SysComment")); } }

        [XmlIgnore]
        public override Boolean IsComparable
        { get { return (false); } }

        [XmlIgnore]
        public override Boolean IsSchemaScoped
        { get { return (false); } }

        [XmlIgnore]
        public override Boolean HasOwner { get { return (false); } }
        /// <summary>
        /// Two comments with the same object id are equal even when their text differs. GetHashCode
        /// returns that same id, so the two stay consistent.
        /// </summary>
        public override Boolean Equals(Object obj) { return ((obj is SysComment) && ((obj as SysComment)._objectId == _objectId)); }
        public override Int32 GetHashCode() { return (_objectId); }
    }

}
