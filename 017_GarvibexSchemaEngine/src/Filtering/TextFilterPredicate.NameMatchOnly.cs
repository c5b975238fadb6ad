/*
 * A text predicate that tests a SysEntry's Name against a stored string using one of eight match
 * types, always ignoring case; any other match type yields false. The text and match type come
 * from the constructor or from the properties, whose setters call OnUpdated after assigning.
 * WriteXmlInternal stores both values as attributes, with a version attribute, and ReadXmlInternal
 * restores them and then moves the reader past the element.
 */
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
    /// Represents a <see cref="FilterPredicate"/> that is based on a textual comparison.
    /// </summary>
    [XmlRoot( "TextFilterPredicate" ), Serializable()]
    public class TextFilterPredicate : FilterPredicate
    {
        /// <summary>
        /// Stays null until the constructor, the Text setter or ReadXmlInternal assigns it.
        /// </summary>
        String _text;
        FilterTextMatchType _matchType;

        /// <summary>
        /// Initializes a new instance of the <see cref="TextFilterPredicate"/> class.
        /// </summary>
        public TextFilterPredicate( )
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TextFilterPredicate"/> class.
        /// </summary>
        public TextFilterPredicate( String text, FilterTextMatchType matchType )
        {
            _text = text;
            _matchType = matchType;
        }

        /// <summary>
        /// Gets or sets the text that is used for comparison.
        /// </summary>
        public String Text
        { 
            get { return _text; }
            set
            {
                _text = value;
                // The field is assigned before OnUpdated runs, so the new value is already in
                // place when it is called.
                OnUpdated();
            }
        }

        /// <summary>
        /// Gets or sets a value specifying a <see cref="FilterTextMatchType">match type</see> that is used when applying a comparison.
        /// </summary>
        public FilterTextMatchType MatchType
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
                // For example, Contains with text "cust" gives "Contains:cust".
                return _matchType + ":" + _text;
            }
        }

        /// <summary>
        /// Each negated match type returns the exact inverse of its positive pair. For example,
        /// Name "CustomerOrders" with text "customer" passes StartsWith, because the comparison
        /// ignores case, and fails EndsWith.
        /// </summary>
        public override Boolean PredicateMatches( SysEntry entry )
        {
            switch( _matchType )
            {
                case FilterTextMatchType.Is:
                    return String.Equals( entry.Name, _text, StringComparison.OrdinalIgnoreCase );
                case FilterTextMatchType.IsNot:
                    return String.Equals( entry.Name, _text, StringComparison.OrdinalIgnoreCase ) == false;
                case FilterTextMatchType.Contains:
                    // IndexOf returns -1 only when the text is absent. An empty _text is found at
                    // index 0, so Contains then passes every name.
                    return entry.Name.IndexOf( _text, StringComparison.OrdinalIgnoreCase ) != -1;
                case FilterTextMatchType.DoesNotContain:
                    return entry.Name.IndexOf( _text, StringComparison.OrdinalIgnoreCase ) == -1;
                case FilterTextMatchType.StartsWith:
                    return entry.Name.StartsWith( _text, StringComparison.OrdinalIgnoreCase );
                case FilterTextMatchType.DoesNotStartWith:
                    return entry.Name.StartsWith( _text, StringComparison.OrdinalIgnoreCase ) == false;
                case FilterTextMatchType.EndsWith:
                    return entry.Name.EndsWith( _text, StringComparison.OrdinalIgnoreCase );
                case FilterTextMatchType.DoesNotEndWith:
                    return entry.Name.EndsWith( _text, StringComparison.OrdinalIgnoreCase ) == false;
                default:
                    return false;
            }
        }

        protected override void WriteXmlInternal( XmlWriter writer )
        {
            writer.WriteAttributeString( "version", 1.ToString( System.Globalization.CultureInfo.InvariantCulture ));

            writer.WriteAttributeString( "matchType", _matchType.ToString( ));
            writer.WriteAttributeString( "text", _text );
        }

        protected override void ReadXmlInternal( XmlReader reader )
        {
            if( reader != null )
            {
                var matchTypeString = reader[ "matchType" ];

                // A missing or empty attribute leaves the current match type in place. Enum.Parse
                // throws on a name the enum does not define.
                if ( !String.IsNullOrEmpty( matchTypeString ))
                {
                    _matchType = (FilterTextMatchType)Enum.Parse( typeof( FilterTextMatchType ), matchTypeString );
                }

                // Read without a check: when the attribute is absent, the XmlReader indexer
                // returns null, and _text becomes null.
                _text = reader[ "text" ];
                    
                // Skip moves the reader past the whole current element, leaving it on the next
                // node.
                reader.Skip();
            }
        }
    }
}
