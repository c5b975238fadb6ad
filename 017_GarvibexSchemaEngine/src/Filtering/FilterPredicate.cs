using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using System.Xml;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Enumerations.Filtering;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.Comparison;

namespace Garvibex.SchemaEngine.Filtering
{
    /// <summary>
    /// Represents a predicate used within a filter.  This class is abstract and serves as a base class only.
    /// </summary>
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(global::Garvibex.SchemaEngine.Filtering.TextFilterPredicate))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(global::Garvibex.SchemaEngine.Filtering.ObjectTypeFilterPredicate))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(global::Garvibex.SchemaEngine.Filtering.ObjectTypeGroupFilterPredicate))]
    [Serializable()]
    public abstract class FilterPredicate : FilterElement
    {
        FilterMatchSource _matchSource = FilterMatchSource.LeftOrRightObject;

        /// <summary>
        /// Executes the logic of the predicate and returns whether or not the given <see cref="SysEntry"/> passes.  This method is intended for
        /// derived types to override to provide customized logic specific to the derived type.
        /// </summary>
        public abstract bool PredicateMatches( SysEntry entry );

        /// <summary>
        /// A side that is null, as on an object present in only one database, never matches.
        /// LeftOrRightObject tries the left object first and falls back to the right one.
        /// </summary>
        public override Boolean Matches( SchemaDifference difference, FilterInheritance inheritance )
        {
            if( difference == null )
            {
                throw new ArgumentNullException( "difference" );
            }

            switch( _matchSource )
            {
                case FilterMatchSource.LeftObject:
                    return difference.LeftObject == null ? false : Matches( difference.LeftObject, inheritance );
                case FilterMatchSource.RightObject:
                    return difference.RightObject == null ? false : Matches( difference.RightObject, inheritance );
                case FilterMatchSource.LeftOrRightObject:
                    if( difference.LeftObject != null && Matches( difference.LeftObject, inheritance ))
                    {
                        return true;
                    }

                    return difference.RightObject == null ? false : Matches( difference.RightObject, inheritance );
                // Any other match source value passes nothing.
                default:
                    return false;
            }
        }

        /// <summary>
        /// The inheritance mode widens the test beyond the entry itself: None tests only the entry,
        /// FromParentObjectOnly walks up the parent chain, FromAnyReferencedObject follows
        /// references.
        /// </summary>
        public override Boolean Matches( SysEntry entry, FilterInheritance inheritance )
        {
            switch( inheritance )
            {
                case FilterInheritance.None:
                    return PredicateMatches( entry );
                case FilterInheritance.FromParentObjectOnly:
                    // Stops at the first ancestor that matches; an entry with no parent is tested
                    // alone.
                    for( SysEntry currentEntry = entry; currentEntry != null; currentEntry = currentEntry.ParentObject )
                    {
                        if( PredicateMatches( currentEntry ))
                        {
                            return true;
                        }
                    }
                    return false;
                case FilterInheritance.FromAnyReferencedObject:
                    // A fresh visited set per call, keyed by entry Key, so one traversal never
                    // revisits an object and reference cycles end.
                    Dictionary<String, SysEntry> visitedDependenciesDictionary = new Dictionary<String, SysEntry>( );

                    return MatchesObjectOrAnyReferencedObject( entry, visitedDependenciesDictionary );
                default:
                    return false;
            }
        }

        /// <summary>
        /// Returns true if the entry or anything it references, directly or indirectly, passes the
        /// predicate.
        /// </summary>
        private Boolean MatchesObjectOrAnyReferencedObject( SysEntry entry, IDictionary<String, SysEntry> visitedDictionary )
        {
            // When the full set of referenced objects at all levels is already present, it is
            // tested flat and the recursive walk and visited set are skipped.
            if ( entry.ReferencedObjectsAtAllLevels != null )
            {
                return PredicateMatches( entry ) || entry.ReferencedObjectsAtAllLevels.Any( PredicateMatches );
            }

            var entryFullKey = entry.Key;

            // An already visited key counts as no match, which breaks cycles such as two objects
            // referencing each other.
            if ( visitedDictionary.ContainsKey( entryFullKey ))
            {
                return false;
            }

            if ( PredicateMatches( entry ))
            {
                return true;
            }

            // The key is recorded only after the entry itself failed, since a match returns before
            // any recursion.
            visitedDictionary.Add( entryFullKey, entry );

            return entry.ReferencedObjects.Any( se => MatchesObjectOrAnyReferencedObject( se, visitedDictionary ));
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FilterPredicate"/> class.
        /// </summary>
        protected FilterPredicate()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FilterPredicate"/> class with the given match source.
        /// </summary>
        /// <param name="matchSource">The source to use when matching against a <see cref="SchemaDifference"/>.</param>
        protected FilterPredicate( FilterMatchSource matchSource )
        {
            _matchSource = matchSource;
        }

        /// <summary>
        /// Gets or sets the source to use when attempting to match a predicate against a <see cref="SchemaDifference"/>.  This
        /// has no relevance when performing the <see cref="FilterPredicate"/> test against a <see cref="SysEntry"/>.
        /// </summary>
        public FilterMatchSource MatchSource
        {
            get { return _matchSource; }
            set
            {
                _matchSource = value; 
                OnUpdated();
            }
        }

        /// <summary>
        /// A predicate is a leaf, so it yields no child elements.
        /// </summary>
        protected override IEnumerator<FilterElement> GetGenericEnumerator()
        {
            return Enumerable.Empty<FilterElement>().GetEnumerator();
        }
    }
}
