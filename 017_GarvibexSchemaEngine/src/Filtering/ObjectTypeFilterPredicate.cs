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
    /// Represents a <see cref="FilterPredicate"/> that is based on the actual type of the database object represented by a given <see cref="SysEntry"/>.
    /// </summary>
    [XmlRoot( "ObjectTypeFilterPredicate" ), Serializable()]
    public class ObjectTypeFilterPredicate : FilterPredicate
    {
        DatabaseObjectSubClass _objectSubClass;
        FilterObjectTypeMatchType _matchType;

        /// <summary>
        /// Initializes a new instance of the <see cref="ObjectTypeFilterPredicate"/> class.
        /// </summary>
        public ObjectTypeFilterPredicate( )
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ObjectTypeFilterPredicate"/> class.
        /// </summary>
        /// <param name="objectSubClass">Specifies the value to compare objects against.</param>
        /// <param name="matchType">Specifies the nature of the comparison to perform when comparing objects against the value.</param>
        public ObjectTypeFilterPredicate( DatabaseObjectSubClass objectSubClass, FilterObjectTypeMatchType matchType )
        {
            _objectSubClass = objectSubClass;
            _matchType = matchType;
        }

        /// <summary>
        /// Gets or sets the object sub-class that is used for comparison.
        /// </summary>
        public DatabaseObjectSubClass ObjectSubClass
        {
            get { return _objectSubClass; }
            set
            {
                _objectSubClass = value;
                OnUpdated();
            }
        }

        /// <summary>
        /// Gets or sets a value specifying a <see cref="FilterObjectTypeMatchType">match type</see> that is used when applying a comparison.
        /// </summary>
        public FilterObjectTypeMatchType MatchType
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
                return _matchType + ":" + _objectSubClass;
            }
        }

        /// <summary>
        /// Each mode is the plain or negated form of an exact type test, a parent type test, or
        /// both together. Unknown match types pass nothing.
        /// </summary>
        public override Boolean PredicateMatches( SysEntry entry )
        {
            switch( _matchType )
            {
                case FilterObjectTypeMatchType.Is:
                    return entry.ObjectSubClass == _objectSubClass;
                case FilterObjectTypeMatchType.IsNot:
                    return entry.ObjectSubClass != _objectSubClass;
                case FilterObjectTypeMatchType.IsParentedBy:
                    // Compares the entry's type with the configured type, not the entry's actual
                    // parent object.
                    return FilterHelper.IsParentedBy( entry.ObjectSubClass, _objectSubClass );
                case FilterObjectTypeMatchType.IsNotParentedBy:
                    return FilterHelper.IsParentedBy( entry.ObjectSubClass, _objectSubClass ) == false;
                case FilterObjectTypeMatchType.IsOrIsParentedBy:
                    return entry.ObjectSubClass == _objectSubClass || FilterHelper.IsParentedBy( entry.ObjectSubClass, _objectSubClass );
                case FilterObjectTypeMatchType.IsNotAndIsNotParentedBy:
                    // The negation of IsOrIsParentedBy: passes only when the type is neither the
                    // configured type nor parented by it.
                    return ( entry.ObjectSubClass != _objectSubClass ) && ( FilterHelper.IsParentedBy( entry.ObjectSubClass, _objectSubClass ) == false );
                default:
                    return false;
            }
        }

        /// <summary>
        /// Enum values are written by name, so renaming an enum member breaks reading of saved
        /// filters.
        /// </summary>
        protected override void WriteXmlInternal( System.Xml.XmlWriter writer )
        {
            // A format version written for future readers; ReadXmlInternal does not check it.
            writer.WriteAttributeString( "version", 1.ToString( System.Globalization.CultureInfo.InvariantCulture ));

            writer.WriteAttributeString( "matchType", _matchType.ToString( ));
            writer.WriteAttributeString( "objectSubClass", _objectSubClass.ToString( ));
        }

        /// <summary>
        /// A null reader is ignored here, leaving the current values unchanged.
        /// </summary>
        protected override void ReadXmlInternal( System.Xml.XmlReader reader )
        {
            if( reader != null )
            {
                var matchTypeString = reader[ "matchType" ];

                // A missing or empty attribute keeps the current value, which is the type default
                // for a new instance. An unknown name makes Enum.Parse throw.
                if ( !String.IsNullOrEmpty( matchTypeString ))
                {
                    _matchType = (FilterObjectTypeMatchType)Enum.Parse( typeof( FilterObjectTypeMatchType ), matchTypeString );
                }

                var objectSubClassString = reader[ "objectSubClass" ];

                if ( !String.IsNullOrEmpty( objectSubClassString ))
                {
                    _objectSubClass = (DatabaseObjectSubClass)Enum.Parse( typeof( DatabaseObjectSubClass ), objectSubClassString );
                }

                // Moves past the whole element, including any content, so the caller resumes at
                // the next sibling.
                reader.Skip();
            }
        }
    }
}
