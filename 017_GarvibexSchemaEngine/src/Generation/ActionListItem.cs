/*
 * Holds one planned schema change: a generation type, a source and a target entry, the fields that
 * differ, and an optional parent item. Entry picks which of the two entries the change acts on,
 * based on the current generation type. Script asks that entry for its SQL and adds a truncation
 * warning when a column is altered to a shorter length. Equals lets an Alter match a drop or
 * create on the same entry, and GetHashCode uses only the entry's ObjectMajorId, so such matching
 * items hash alike. CompareTo sorts purely by OrderingKey, which callers assign.
 */
using System;
using System.Collections.Generic;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Properties;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;

namespace Garvibex.SchemaEngine.Generation
{
    public class ActionListItem : IComparable<ActionListItem>
    {
        /// <summary>
        /// Can change through the GenerationType setter after construction, while
        /// OriginalScriptGenerationType keeps the value passed to the constructor.
        /// </summary>
        private ScriptGenerationType _generationType;
        private readonly SysEntry _sourceEntry;
        private readonly SysEntry _targetEntry;
        /// <summary>
        /// The only value CompareTo looks at; it stays 0 until a caller sets OrderingKey.
        /// </summary>
        private int _orderingKey;

        /// <summary>
        /// Builds an ordinary item by passing isRecreateItem as false.
        /// </summary>
        public ActionListItem(ScriptGenerationType generationType, SysEntry sourceEntry, SysEntry targetEntry, IEnumerable<SchemaDifferenceField> differenceFields, ActionListItem parentItem)
            : this(generationType, sourceEntry, targetEntry, differenceFields, parentItem, false)
        {
        }

        /// <summary>
        /// Starts empty, and a null differenceFields argument leaves it empty, so DifferenceFields
        /// returns an empty list and never null.
        /// </summary>
        private readonly List<SchemaDifferenceField> _differenceFields = new List<SchemaDifferenceField>(0);
        private readonly ActionListItem _parentItem;
        private readonly bool _isRecreateItem;

        /// <summary>
        /// Items start selected, and BatchGenerator drops any item set to false before scripting.
        /// </summary>
        public bool IsSelected { get; set; } = true;


        public ActionListItem(ScriptGenerationType generationType, SysEntry sourceEntry, SysEntry targetEntry, IEnumerable<SchemaDifferenceField> differenceFields, ActionListItem parentItem, bool isRecreateItem)
        {
            // Both values come from the same argument, so later changes to GenerationType can
            // still be compared with the starting type.
            OriginalScriptGenerationType = _generationType = generationType;
            _sourceEntry = sourceEntry;
            _targetEntry = targetEntry;
            if (differenceFields != null)
            {
                _differenceFields.AddRange(differenceFields);
            }
            _parentItem = parentItem;
            _isRecreateItem = isRecreateItem;
        }

        public bool IsRecreateItem
        {
            get { return _isRecreateItem; }
        }

        /// <summary>
        /// A recreate item takes its key from the entry's EquivalentObject when there is one, and
        /// otherwise prefixes "R" to the entry key (an entry key "T1" gives "RT1"), so it does not
        /// share a key with a plain item for the same entry.
        /// </summary>
        public string Key
        {
            get
            {
                if (_isRecreateItem)
                {
                    if (Entry.EquivalentObject != null)
                    {
                        return Entry.EquivalentObject.Key;
                    }
                    return "R" + Entry.Key;
                }
                return Entry.Key;
            }
        }

        public IList<SchemaDifferenceField> DifferenceFields
        {
            get { return _differenceFields; }
        }

        public int OrderingKey
        {
            get { return _orderingKey; }
            set { _orderingKey = value; }
        }

        public ActionListItem ParentItem
        {
            get { return _parentItem; }
        }

        /// <summary>
        /// Goes up one level only: a child returns its direct parent, not that parent's parent, and
        /// an item with no parent returns itself.
        /// </summary>
        public ActionListItem RootItem
        {
            get { return _parentItem ?? this; }
        }

        internal bool DependencyScanned { get; set; }

        public ScriptGenerationType GenerationType
        {
            get { return _generationType; }
            set { _generationType = value; }
        }

        public SysEntry SourceEntry
        {
            get { return _sourceEntry; }
        }

        public SysEntry TargetEntry
        {
            get { return _targetEntry; }
        }

        /// <summary>
        /// The four drop-style types act on the target entry and every other type acts on the
        /// source entry, so changing GenerationType can switch which entry is returned. The result
        /// may be null, which ToString and BatchGenerator check for.
        /// </summary>
        public SysEntry Entry
        {
            get
            {
                switch (_generationType)
                {
                    case ScriptGenerationType.Drop:
                    case ScriptGenerationType.AlterAuthorizationPreDrop:
                    case ScriptGenerationType.RemoveXmlSchemaCollection:
                    case ScriptGenerationType.DropPostCreate:
                        return _targetEntry;
                    default:
                        return _sourceEntry;
                }
            }
        }

        public override int GetHashCode()
        {
            // Only the entry's id is used and the generation type is ignored, so items that Equals
            // treats as equal because they share an Entry also get the same hash.
            return Entry.ObjectMajorId;
        }

        public override bool Equals(object obj)
        {
            var other = obj as ActionListItem;
            if (other == null)
            {
                return false;
            }
            // Both items must resolve to the same Entry under ==, and after that the generation
            // types are compared.
            if (Entry == other.Entry)
            {
                if (other._generationType == _generationType)
                {
                    return true;
                }
                // An Alter matches a Drop, DropPostCreate, Create or CreatePostRestore on the same
                // entry, and the next line checks the reverse, so the answer does not depend on
                // which side holds the Alter. For example, Alter against Create gives true, but
                // Create against Drop gives false.
                if (other._generationType == ScriptGenerationType.Alter && (_generationType == ScriptGenerationType.Drop || _generationType == ScriptGenerationType.DropPostCreate || _generationType == ScriptGenerationType.Create || _generationType == ScriptGenerationType.CreatePostRestore))
                {
                    return true;
                }
                return (_generationType == ScriptGenerationType.Alter && (other._generationType == ScriptGenerationType.Drop || other._generationType == ScriptGenerationType.DropPostCreate || other._generationType == ScriptGenerationType.Create || other._generationType == ScriptGenerationType.CreatePostRestore));
            }
            return false;
        }

        public object Tag { get; set; }

        public int CompareTo(ActionListItem other)
        {
            // A null other returns -1, so this item sorts ahead of a null.
            if (other == null)
            {
                return -1;
            }
            return _orderingKey.CompareTo(other._orderingKey);
        }

        internal ScriptStorage Script(GenerationOptions options, DatabaseServerVersion serverVersion)
        {
            // Scripts the entry chosen by Entry, using the current generation type rather than the
            // original one.
            ScriptStorage ss = Entry.Script(_generationType, options, serverVersion);

            // check column length changes
            if (_sourceEntry is SysColumn && _targetEntry is SysColumn && _generationType == ScriptGenerationType.Alter)
            {
                var source = (_sourceEntry as SysColumn);
                var target = (_targetEntry as SysColumn);
                // Source is the new definition and target is the existing one. For example, a
                // target of 100 and a source of 50 adds the warning. A source length of 0 or less
                // skips the warning.
                if (target.MaxLength > source.MaxLength && source.MaxLength > 0)
                {
                    ss.Warnings.Add(new ScriptGenerationWarning(ScriptGenerationWarningLevel.Medium, string.Format(System.Globalization.CultureInfo.CurrentCulture, Strings.ActionListItem_Data_length_for_column__0__is_less_than_the_existing_length__Truncation_errors_may_be_generated_if_existing_table_data_exceeds_the_new_length_, source.ObjectDesriptiveName), _sourceEntry));
                }
            }
            return ss;
        }

        public override string ToString()
        {
            var entry = Entry;
            // Falls back to the bare generation type when there is no entry, so items without an
            // entry can still be displayed.
            return entry == null ? _generationType.ToString() : string.Concat(_generationType, @": ", entry.ObjectName);
        }

        /// <summary>
        /// Has a public setter, so callers can overwrite the value captured in the constructor.
        /// </summary>
        public ScriptGenerationType OriginalScriptGenerationType { get; set; }
    }
}
