/*
 * Holds the data one entry needs for name-based dependency checks: its upper-cased name, ID,
 * subclass and, for entries that are not target-only, the words of its definition. References
 * reports whether this item's words contain the other item's name. ClearDictionary drops the words
 * once they are no longer needed.
 */
using System;
using System.Collections.Generic;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.SchemaElements.Concrete;
using Garvibex.SchemaEngine.Enumerations;
using GarbeNix.Common.Sql.Batching;

namespace Garvibex.SchemaEngine.Container.SQLServer
{
    internal class DependencyScanningItem
    {
        /// <summary>
        /// Only the keys are used. A target-only item keeps this empty dictionary and never
        /// tokenizes anything.
        /// </summary>
        IDictionary<string, object> _definableWords = new Dictionary<string, object>();
        readonly string _objectName;
        readonly int _objectId;
        readonly bool _isTargetOnly;
        readonly DatabaseObjectSubClass _objectSubClass;
        readonly bool _containsFullTextReferenceKeyword;

        public DatabaseObjectSubClass ObjectSubClass
        {
            get
            {
                return _objectSubClass;
            }
        }

        public bool IsTargetOnly
        {
            get
            {
                return _isTargetOnly;
            }
        }

        public IEnumerable<string> Identifiers
        {
            get { return _definableWords.Keys; }
        }

        public string ObjectName
        {
            get
            {
                return _objectName;
            }
        }

        public int ObjectId
        {
            get
            {
                return _objectId;
            }
        }

        /// <summary>
        /// False when both items have the same ID, so an item never references itself. Otherwise
        /// the other item's upper-cased name must be a key in this item's words. After
        /// ClearDictionary this throws NullReferenceException.
        /// </summary>
        public bool References(DependencyScanningItem dsi)
        {
            return 
                dsi._objectId != _objectId &&
                _definableWords.ContainsKey(dsi._objectName);
        }

        public bool ContainsFullTextReferenceKeyword
        {
            get
            {
                return _containsFullTextReferenceKeyword;
            }
        }

        [System.ComponentModel.Localizable(false)]
        public DependencyScanningItem(IEntry entry, bool isTargetOnly)
        {
            _isTargetOnly = isTargetOnly;

            _objectSubClass = entry.ObjectSubClass;

            // Upper-cased with invariant rules, so References matches only words stored in that
            // same form.
            _objectName = entry.ObjectName.ToUpperInvariant();

            _objectId = entry.ObjectMajorId;

            // Target-only items skip tokenizing, so their word set stays empty and the full-text
            // flag stays false.
            if (!isTargetOnly)
            {
                if (entry is IDefinableObject)
                {
                    IDefinableObject d = entry as IDefinableObject;
                    _definableWords = BatchParser.MinimalTokenize(d.Definition, out _containsFullTextReferenceKeyword);
                }
                else if (entry is SysColumn)
                {
                    SysColumn c = entry as SysColumn;
                    _definableWords = BatchParser.MinimalTokenize(c.Definition, out _containsFullTextReferenceKeyword);
                }
                else
                {
                    // Only definable objects and columns have text to tokenize, so any other
                    // non-target entry is rejected at construction.
                    throw new InvalidOperationException("Non-target dependency scanning item must be IDefinable or a SysColumn");
                }
            }
        }

        /// <summary>
        /// Identifiers and References both read the dictionary, so call this only after their last
        /// use.
        /// </summary>
        internal void ClearDictionary()
        {
            _definableWords = null;
        }
    }
}
