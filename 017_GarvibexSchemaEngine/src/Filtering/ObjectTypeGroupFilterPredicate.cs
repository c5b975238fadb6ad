using System;
using System.Linq;
using System.Xml.Serialization;
using System.Xml;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Enumerations.Filtering;
using Garvibex.SchemaEngine.SchemaElements;

namespace Garvibex.SchemaEngine.Filtering
{
    /// <summary>
    /// Represents a <see cref="FilterPredicate"/> that is based on whether an object belongs to a certain <see cref="DatabaseObjectSubClassGroup">object type group</see>.
    /// </summary>
    [XmlRoot( "ObjectTypeGroupFilterPredicate" ), Serializable()]
    public class ObjectTypeGroupFilterPredicate : FilterPredicate
    {
        DatabaseObjectSubClassGroup _objectSubClassGroup;
        FilterObjectTypeGroupMatchType _matchType;

        /// <summary>
        /// Initializes a new instance of the <see cref="ObjectTypeGroupFilterPredicate"/> class.
        /// </summary>
        public ObjectTypeGroupFilterPredicate( )
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ObjectTypeGroupFilterPredicate"/> class.
        /// </summary>
        /// <param name="objectSubClassGroup">Specifies the value to compare objects against.</param>
        /// <param name="matchType">Specifies the nature of the comparison to perform when comparing objects against the value.</param>
        public ObjectTypeGroupFilterPredicate( DatabaseObjectSubClassGroup objectSubClassGroup, FilterObjectTypeGroupMatchType matchType )
        {
            _objectSubClassGroup = objectSubClassGroup;
            _matchType = matchType;
        }

        /// <summary>
        /// Gets or sets the object sub-class group that is used for comparison.
        /// </summary>
        public DatabaseObjectSubClassGroup ObjectSubClassGroup
        {
            get { return _objectSubClassGroup; }
            set
            {
                _objectSubClassGroup = value;
                OnUpdated();
            }
        }

        /// <summary>
        /// Gets or sets a value specifying a <see cref="FilterObjectTypeGroupMatchType">match type</see> that is used when applying a comparison.
        /// </summary>
        public FilterObjectTypeGroupMatchType MatchType
        {
            get { return _matchType; }
            set
            {
                _matchType = value;
                OnUpdated();
            }
        }

        [XmlIgnore]
        protected override String LogicalDescriptionInternal
        {
            get
            {
                return _matchType + ":" + _objectSubClassGroup;
            }
        }

        /// <summary>
        /// Unlike the type and text predicates, this one throws on a null entry.
        /// </summary>
        public override Boolean PredicateMatches( SysEntry entry )
        {
            if( entry == null )
            {
                throw new ArgumentNullException("entry");
            }

            // Unknown match types pass nothing.
            switch( _matchType )
            {
                case FilterObjectTypeGroupMatchType.BelongsTo:
                    return FilterHelper.BelongsTo( entry.ObjectSubClass, _objectSubClassGroup );
                case FilterObjectTypeGroupMatchType.DoesNotBelongTo:
                    return FilterHelper.BelongsTo( entry.ObjectSubClass, _objectSubClassGroup ) == false;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Enum values are saved by name, so renaming a member of either enum breaks loading of
        /// saved filters.
        /// </summary>
        protected override void WriteXmlInternal( System.Xml.XmlWriter writer )
        {
            if( writer == null )
            {
                throw new ArgumentNullException( "writer" );
            }

            writer.WriteAttributeString( "version", 1.ToString( System.Globalization.CultureInfo.InvariantCulture ));

            writer.WriteAttributeString( "matchType", _matchType.ToString( ));
            writer.WriteAttributeString( "objectSubClassGroup", _objectSubClassGroup.ToString( ));
        }

        /// <summary>
        /// Unlike the type and text predicates, a null reader throws here instead of being ignored.
        /// </summary>
        protected override void ReadXmlInternal( System.Xml.XmlReader reader )
        {
            if( reader == null )
            {
                throw new ArgumentNullException( "reader" );
            }

            var matchTypeString = reader[ "matchType" ];

            // A missing or empty attribute keeps the current value. A name that is not defined in
            // the enum makes Enum.Parse throw.
            if ( !String.IsNullOrEmpty( matchTypeString ))
            {
                _matchType = (FilterObjectTypeGroupMatchType)Enum.Parse( typeof( FilterObjectTypeGroupMatchType ), matchTypeString );
            }

            var objectSubClassGroupString = reader[ "objectSubClassGroup" ];

            if ( !String.IsNullOrEmpty( objectSubClassGroupString ))
            {
                _objectSubClassGroup = (DatabaseObjectSubClassGroup)Enum.Parse( typeof( DatabaseObjectSubClassGroup ), objectSubClassGroupString );
            }

            // Advances past the whole element so the enclosing reader continues at the next
            // sibling.
            reader.Skip();
        }
    }
}
