/*
 * Combines child filter elements under an And, Or or Xor mode and answers whether a schema
 * difference or a schema entry matches by asking each child in list order. The constructors copy
 * children from a sequence or from another compound filter into this filter's own list. XML
 * persistence writes a version attribute, the mode and a ChildElements wrapper in which each child
 * goes through a serializer chosen by its runtime type. Reading parses the mode first, then
 * rebuilds the children by element name and skips anything it does not recognise. Changing Mode
 * raises OnUpdated; replacing or editing the child list does not.
 */
namespace Garvibex.SchemaEngine.Filtering {
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Xml;
    using System.Xml.Serialization;
    using System.Globalization;
    using GarbeNix.Common.Helper;
    using Enumerations.Filtering;
    using Comparison;
    using SchemaElements;
    using System.Diagnostics.CodeAnalysis;

    [Serializable]
    [XmlRoot( "CompoundFilter" )]
    [XmlInclude( typeof( RootFilter ) )]
    public class CompoundFilter : FilterElement {
        /// <summary>
        /// Holds the enum's default value until a mode is passed to a constructor, assigned, or
        /// read from a "mode" attribute.
        /// </summary>
        private FilterMode _mode;
        /// <summary>
        /// Initialised here so that every constructor starts from an empty list of its own and only
        /// adds to it.
        /// </summary>
        private IList<FilterElement> _childElements = new List<FilterElement>();

        public CompoundFilter() {
        }

        public CompoundFilter( FilterMode mode )
            : this( mode, null ) {
        }

        public CompoundFilter( FilterMode mode, IEnumerable<FilterElement> elements ) {
            _mode = mode;

            if( elements != null ) {
                // Copies the elements into this filter's list, so the caller's collection itself
                // is not kept.
                elements.Each( _childElements.Add );
            }
        }

        public CompoundFilter( CompoundFilter filter ) {
            if( filter == null ) {
                throw new ArgumentNullException( "filter" );
            }

            _mode = filter.Mode;

            // Only the list is new: the children are the same instances as in the source filter,
            // so changing a child through one filter shows in both.
            filter.ChildElements.Each( _childElements.Add );
        }

        /// <summary>
        /// Gets a description for the object that includes details about the object's
        /// parameterizations.
        /// </summary>
        [XmlIgnore]
        protected override string LogicalDescriptionInternal {
            get {
                // The description is only the mode name, for example "Xor", with nothing about the
                // children.
                return _mode.ToString();
            }
        }

        public IList<FilterElement> ChildElements {
            get { return _childElements; }
            // Stores the given list as is, so later edits through either reference are shared, and
            // it does not call OnUpdated.
            set { _childElements = value; }
        }

        public FilterMode Mode {
            get {
                return _mode;
            }
            set {
                _mode = value;
                // Raised after the field changes, so handlers already see the new mode.
                OnUpdated();
            }
        }

        /// <summary>
        /// Returns whether the filter matches the given difference.
        /// </summary>
        public override bool Matches( SchemaDifference difference, FilterInheritance inheritance ) {
            // For an empty child list, And gives true (All over nothing), while Or and Xor give
            // false.
            switch( _mode ) {
                case FilterMode.And:
                    return _childElements.All( fe => fe.Matches( difference, inheritance ) );
                case FilterMode.Or:
                    return _childElements.Any( fe => fe.Matches( difference, inheritance ) );
                case FilterMode.Xor:
                    // Xor means exactly one child matches. For children that give true, false,
                    // true, the count reaches 2 at the third child and the method returns false
                    // without asking any further children.
                    int count = 0;
                    foreach( FilterElement child in _childElements ) {
                        if( child.Matches( difference, inheritance ) ) {
                            count++;

                            if( count >= 2 ) {
                                return false;
                            }
                        }
                    }

                    return ( count == 1 );
            }

            // Reached only for a mode value outside the three handled cases.
            return false;
        }

        /// <summary>
        /// Returns whether the filter matches the given schema entry block.
        /// </summary>
        public override bool Matches( SysEntry entry, FilterInheritance inheritance ) {
            // A null entry never matches, and no child is asked, unlike the difference overload,
            // which passes its argument straight to the children.
            if( entry == null ) {
                return false;
            }

            switch( _mode ) {
                case FilterMode.And:
                    return _childElements.All( fe => fe.Matches( entry, inheritance ) );
                case FilterMode.Or:
                    return _childElements.Any( fe => fe.Matches( entry, inheritance ) );
                case FilterMode.Xor:
                    int count = 0;
                    foreach( FilterElement child in _childElements ) {
                        if( child.Matches( entry, inheritance ) ) {
                            count++;

                            if( count >= 2 ) {
                                return false;
                            }
                        }
                    }

                    return ( count == 1 );
            }

            return false;
        }

        /// <summary>
        /// Enumerating the filter yields only its direct children, in list order, not
        /// grandchildren.
        /// </summary>
        protected override IEnumerator<FilterElement> GetGenericEnumerator() {
            return _childElements.GetEnumerator();
        }

        protected void WriteChildElements( XmlWriter writer ) {
            if( writer == null ) {
                throw new ArgumentNullException( "writer" );
            }

            writer.WriteStartElement( "ChildElements" );

            foreach( FilterElement child in ChildElements ) {
                XmlSerializer serializer = null;

                // The "is" tests also accept subclasses, so any type derived from CompoundFilter
                // is written with the compound serializer.
                if( child is CompoundFilter ) {
                    serializer = new CompoundFilterSerializer();
                }
                else if( child is TextFilterPredicate ) {
                    serializer = new TextFilterPredicateSerializer();
                }
                else if( child is ObjectTypeFilterPredicate ) {
                    serializer = new ObjectTypeFilterPredicateSerializer();
                }
                else if( child is ObjectTypeGroupFilterPredicate ) {
                    serializer = new ObjectTypeGroupFilterPredicateSerializer();
                }

                // A child of none of the four types is written as nothing and so is missing after
                // a round trip.
                if( serializer != null ) {
                    serializer.Serialize( writer, child );
                }
            }

            writer.WriteEndElement();
        }

        protected void ReadChildElements( XmlReader reader ) {
            if( reader == null ) {
                throw new ArgumentNullException( "reader" );
            }

            // An empty ChildElements element is skipped whole; otherwise the children are read
            // until the closing tag or the end of input.
            if( !reader.IsEmptyElement ) {
                reader.ReadStartElement( "ChildElements" );

                while( ( reader.NodeType != XmlNodeType.None ) && ( reader.NodeType != XmlNodeType.EndElement ) ) {
                    // The element name picks the serializer; an unknown name is skipped with its
                    // whole subtree so that the loop can move on to the next sibling.
                    switch( reader.LocalName ) {
                        case "CompoundFilter":
                            XmlSerializer cSerializer = new CompoundFilterSerializer();

                            ChildElements.Add( cSerializer.Deserialize( reader ) as CompoundFilter );
                            // Moves past whitespace and comments so that the loop test sees the
                            // next element or the closing ChildElements tag.
                            reader.MoveToContent();
                            break;
                        case "TextFilterPredicate":
                            XmlSerializer tSerializer = new TextFilterPredicateSerializer();

                            ChildElements.Add( tSerializer.Deserialize( reader ) as TextFilterPredicate );
                            reader.MoveToContent();
                            break;
                        case "ObjectTypeFilterPredicate":
                            XmlSerializer oSerializer = new ObjectTypeFilterPredicateSerializer();

                            ChildElements.Add( oSerializer.Deserialize( reader ) as ObjectTypeFilterPredicate );
                            reader.MoveToContent();
                            break;
                        case "ObjectTypeGroupFilterPredicate":
                            XmlSerializer gSerializer = new ObjectTypeGroupFilterPredicateSerializer();

                            ChildElements.Add( gSerializer.Deserialize( reader ) as ObjectTypeGroupFilterPredicate );
                            reader.MoveToContent();
                            break;
                        default:
                            reader.Skip();
                            break;
                    }
                }

                reader.ReadEndElement();
            }
            else {
                reader.Skip();
            }
        }

        protected override void WriteXmlInternal( XmlWriter writer ) {
            if( writer == null ) {
                throw new ArgumentNullException( "writer" );
            }

            // The version is always written as 1; ReadXmlInternal does not read it.
            writer.WriteAttributeString( "version", ( 1 ).ToString( CultureInfo.InvariantCulture ) );
            writer.WriteAttributeString( "mode", _mode.ToString() );

            this.WriteChildElements( writer );
        }

        protected override void ReadXmlInternal( XmlReader reader ) {
            // A null reader leaves the filter unchanged.
            if( reader != null ) {
                string mode = reader["mode"];
                // A missing or empty attribute keeps the current mode. Enum.Parse is
                // case-sensitive here and throws for a name that is not a FilterMode member.
                if( !string.IsNullOrEmpty( mode ) ) {
                    _mode = (FilterMode)Enum.Parse( typeof( FilterMode ), mode );
                }
                // Consumes the filter's own start tag so that the reader stands on the
                // ChildElements element when ReadChildElements begins.
                reader.ReadStartElement();
                this.ReadChildElements( reader );

                // Skips any elements that follow ChildElements so that ReadEndElement consumes
                // this filter's closing tag.
                while( reader.NodeType != XmlNodeType.None && reader.NodeType != XmlNodeType.EndElement ) {
                    reader.Skip();
                }
                reader.ReadEndElement();
            }
        }
    }
}
