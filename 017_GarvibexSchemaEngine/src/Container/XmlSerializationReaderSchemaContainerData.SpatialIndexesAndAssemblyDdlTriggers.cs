/*
 * Turns serialized schema XML into spatial index and assembly DDL trigger objects, as part of an
 * XmlSerializationReader. Read14_SysIndexObject looks at the xsi:type of an index element and
 * hands it to a concrete reader such as Read108_SysSpatialIndex. Read50_SysAssemblyDDLTrigger
 * reads a trigger element directly. Each concrete reader follows the same path: check xsi:type and
 * xsi:nil, create the object, report stray attributes, then walk the child elements in any order,
 * assigning each known field once and filling nested lists through item readers. All of them share
 * one Reader cursor, so each method must leave it just after the element it consumed.
 */
namespace Garvibex.SchemaEngine.Container
{
    public partial class XmlSerializationReaderSchemaContainerData : System.Xml.Serialization.XmlSerializationReader {

        /// <summary>
        /// Reads one spatial index element. isNullable lets xsi:nil yield null, and checkType makes
        /// it read and verify xsi:type first. Callers that have already dispatched on xsi:type,
        /// such as Read14_SysIndexObject, pass checkType false so the attribute is not examined
        /// again.
        /// </summary>
        private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSpatialIndex Read108_SysSpatialIndex(bool isNullable, bool checkType)
        {
            // xsi:type is read only when asked for. When checkType is false, xsiType stays null
            // and no type check happens below.
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            // ReadNull checks the current element for xsi:nil. When it is true, the method returns
            // null below without building an object.
            if (isNullable) isNull = this.ReadNull();
            if (checkType)
            {
                // An absent xsi:type, or one naming SysSpatialIndex in the expected namespace,
                // passes. Any other type name, including another index kind, raises an
                // unknown-type exception. The names are compared by reference, so they match only
                // when the id strings are the same instances the reader returns for local names
                // and namespaces.
                if (xsiType == null || ((object)((System.Xml.XmlQualifiedName)xsiType).Name == (object)id61_SysSpatialIndex && (object)((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)id2_Item)) { }
                else
                    throw this.CreateUnknownTypeException(xsiType);
            }
            // The nil check comes after the type check, so a nil element with a wrong xsi:type
            // still throws rather than returning null.
            if (isNull) return null;
            // The object starts with its constructor defaults, and any field whose element is
            // missing from the XML keeps that default.
            global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSpatialIndex o = new global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSpatialIndex();
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> referencedFullTextIndexes = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(object)o.@ReferencedFullTextIndexes;
            // Holds one flag per scalar field, indexed 1 to 29 in the order of the branches below.
            // Once a flag is set, a repeated element of the same name falls through to the
            // unknown-node branch. Slot 0 is never set, and the ReferencedFullTextIndexes branch
            // checks no flag, so that element may appear more than once.
            bool[] paramsRead = new bool[30];
            // All fields come from child elements, so every attribute other than a namespace
            // declaration is unexpected here. Each one is passed to UnknownNode together with the
            // object under construction.
            while (this.Reader.MoveToNextAttribute())
            {
                if (!this.IsXmlnsAttribute(this.Reader.Name))
                {
                    UnknownNode(o);
                }
            }
            // Returns the cursor from the last attribute to the element itself, which
            // IsEmptyElement and ReadStartElement below depend on.
            this.Reader.MoveToElement();
            // A self-closing element carries no children, so it is skipped and the object comes
            // back with only its defaults.
            if (this.Reader.IsEmptyElement)
            {
                this.Reader.Skip();
                return o;
            }
            // Consumes the start tag, then moves past whitespace and comments to the first child
            // node.
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations0 = 0;
            // These two counters feed CheckReaderCount at the end of each pass, which lets the
            // base class check that the pass moved the reader.
            int readerCount0 = base.ReaderCount;
            // Loops until this element's closing tag, or until the input ends (NodeType None),
            // handling one child node per pass. Children may arrive in any order because each pass
            // tests every known name.
            while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement && this.Reader.NodeType != System.Xml.XmlNodeType.None)
            {
                if (this.Reader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    // ReferencedFullTextIndexes is a wrapper element whose SysEntry children are
                    // appended to the list the object already exposes. The list is taken from the
                    // property, not created, so a null list makes the whole wrapper be skipped.
                    if ((object)this.Reader.LocalName == (object)id105_ReferencedFullTextIndexes && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        // ReadNull consumes a wrapper marked xsi:nil and leaves the list as it
                        // was.
                        if (!this.ReadNull())
                        {
                            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> referencedFullTextIndexesList = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(object)o.@ReferencedFullTextIndexes;
                            // Skip moves past the whole wrapper, children included, when there is
                            // no list to fill or the wrapper is self-closing.
                            if (((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)referencedFullTextIndexesList) == null || this.Reader.IsEmptyElement)
                            {
                                this.Reader.Skip();
                            }
                            else
                            {
                                // Enters the wrapper and moves to its first child node.
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations1 = 0;
                                int readerCount1 = base.ReaderCount;
                                // Has the same shape as the outer loop but runs over the wrapper's
                                // children. Each SysEntry child becomes one list item, in document
                                // order.
                                while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement && this.Reader.NodeType != System.Xml.XmlNodeType.None)
                                {
                                    if (this.Reader.NodeType == System.Xml.XmlNodeType.Element)
                                    {
                                        // Only SysEntry elements in the expected namespace count
                                        // as items. Each is read by Read133_SysEntry with nil and
                                        // type checks on, then appended. Nothing here clears the
                                        // list, so entries go after whatever it already holds.
                                        if ((object)this.Reader.LocalName == (object)id4_SysEntry && (object)this.Reader.NamespaceURI == (object)id2_Item)
                                        {
                                            if (((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)referencedFullTextIndexesList) == null)
                                                this.Reader.Skip();
                                            else
                                                ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)referencedFullTextIndexesList).Add(Read133_SysEntry(true, true));
                                        }
                                        else
                                        {
                                            // Any other element inside the wrapper is reported as
                                            // unknown, with SysEntry as the expected name, and
                                            // then passed over.
                                            UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else
                                    {
                                        // Text inside the wrapper reaches this branch, because
                                        // MoveToContent already skips whitespace, comments and
                                        // processing instructions.
                                        UnknownNode(null, ":SysEntry");
                                    }
                                    // Moves past whitespace and comments so the loop test sees the
                                    // next child or the wrapper's end tag.
                                    this.Reader.MoveToContent();
                                    CheckReaderCount(ref whileIterations1, ref readerCount1);
                                }
                                // Consumes the wrapper's end tag, which returns the cursor to the
                                // level of the outer loop.
                                ReadEndElement();
                            }
                        }
                    }
                    else if (!paramsRead[1] && (object)this.Reader.LocalName == (object)id112_DataSpaceID && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        // XmlConvert.ToInt32 uses XML Schema rules and throws on non-numeric or
                        // out-of-range text, which aborts the whole read. For example,
                        // <IndexID>5</IndexID> sets IndexId to 5 and flag 2. A second
                        // <IndexID>6</IndexID> then fails the flag test and ends in the
                        // unknown-node branch, leaving IndexId at 5.
                        o.@DataSpaceId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[1] = true;
                    }
                    else if (!paramsRead[2] && (object)this.Reader.LocalName == (object)id276_IndexID && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@IndexId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else if (!paramsRead[3] && (object)this.Reader.LocalName == (object)id5_Name && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        // ReadElementString returns the element's text and moves past its end tag.
                        // An empty <Name/> gives an empty string, not null.
                        o.@Name = this.Reader.ReadElementString();
                        paramsRead[3] = true;
                    }
                    else if (!paramsRead[4] && (object)this.Reader.LocalName == (object)id106_ObjectID && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@ObjectID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[4] = true;
                    }
                    else if (!paramsRead[5] && (object)this.Reader.LocalName == (object)id122_Type && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        // Type is parsed as a byte, so only text for 0 to 255 converts. A value
                        // such as 300 throws an overflow exception.
                        o.@Type = System.Xml.XmlConvert.ToByte(this.Reader.ReadElementString());
                        paramsRead[5] = true;
                    }
                    else if (!paramsRead[6] && (object)this.Reader.LocalName == (object)id277_IsUnique && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        // XmlConvert.ToBoolean accepts true, false, 1 and 0, with surrounding
                        // whitespace trimmed. Anything else, such as True with a capital letter,
                        // throws.
                        o.@IsUnique = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[6] = true;
                    }
                    else if (!paramsRead[7] && (object)this.Reader.LocalName == (object)id278_IgnoreDupKey && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@IgnoreDupKey = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[7] = true;
                    }
                    else if (!paramsRead[8] && (object)this.Reader.LocalName == (object)id294_IsPrimaryKey && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@IsPrimaryKey = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[8] = true;
                    }
                    else if (!paramsRead[9] && (object)this.Reader.LocalName == (object)id295_IsUniqueConstraint && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@IsUniqueConstraint = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[9] = true;
                    }
                    else if (!paramsRead[10] && (object)this.Reader.LocalName == (object)id279_FillFactor && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        // FillFactor is parsed as a byte like Type, so text outside 0 to 255
                        // throws. No narrower range is checked here.
                        o.@FillFactor = System.Xml.XmlConvert.ToByte(this.Reader.ReadElementString());
                        paramsRead[10] = true;
                    }
                    else if (!paramsRead[11] && (object)this.Reader.LocalName == (object)id280_IsPadded && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@IsPadded = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[11] = true;
                    }
                    else if (!paramsRead[12] && (object)this.Reader.LocalName == (object)id158_IsDisabled && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@IsDisabled = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[12] = true;
                    }
                    else if (!paramsRead[13] && (object)this.Reader.LocalName == (object)id296_IsHypothetical && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@IsHypothetical = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[13] = true;
                    }
                    else if (!paramsRead[14] && (object)this.Reader.LocalName == (object)id281_AllowRowLocks && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@AllowRowLocks = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[14] = true;
                    }
                    else if (!paramsRead[15] && (object)this.Reader.LocalName == (object)id282_AllowPageLocks && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@AllowPageLocks = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[15] = true;
                    }
                    else if (!paramsRead[16] && (object)this.Reader.LocalName == (object)id300_SpatialIndexType && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        // This text is converted by Read106_SpatialIndexCoordinateType instead of
                        // XmlConvert, so that method decides which spellings are accepted.
                        o.@SpatialIndexType = Read106_SpatialIndexCoordinateType(this.Reader.ReadElementString());
                        paramsRead[16] = true;
                    }
                    else if (!paramsRead[17] && (object)this.Reader.LocalName == (object)id301_TessellationScheme && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        // TessellationScheme is stored as raw text, with no conversion.
                        o.@TessellationScheme = this.Reader.ReadElementString();
                        paramsRead[17] = true;
                    }
                    else if (!paramsRead[18] && (object)this.Reader.LocalName == (object)id285_HasFilter && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@HasFilter = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[18] = true;
                    }
                    else if (!paramsRead[19] && (object)this.Reader.LocalName == (object)id286_FilterDefinition && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@FilterDefinition = this.Reader.ReadElementString();
                        paramsRead[19] = true;
                    }
                    else if (!paramsRead[20] && (object)this.Reader.LocalName == (object)id116_ColumnID && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@ColumnID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[20] = true;
                    }
                    else if (!paramsRead[21] && (object)this.Reader.LocalName == (object)id302_BoundingBoxXmin && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@BoundingBoxXmin = System.Xml.XmlConvert.ToDouble(this.Reader.ReadElementString());
                        paramsRead[21] = true;
                    }
                    else if (!paramsRead[22] && (object)this.Reader.LocalName == (object)id303_BoundingBoxYmin && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@BoundingBoxYmin = System.Xml.XmlConvert.ToDouble(this.Reader.ReadElementString());
                        paramsRead[22] = true;
                    }
                    else if (!paramsRead[23] && (object)this.Reader.LocalName == (object)id304_BoundingBoxXmax && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@BoundingBoxXmax = System.Xml.XmlConvert.ToDouble(this.Reader.ReadElementString());
                        paramsRead[23] = true;
                    }
                    else if (!paramsRead[24] && (object)this.Reader.LocalName == (object)id305_BoundingBoxYmax && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@BoundingBoxYmax = System.Xml.XmlConvert.ToDouble(this.Reader.ReadElementString());
                        paramsRead[24] = true;
                    }
                    else if (!paramsRead[25] && (object)this.Reader.LocalName == (object)id306_Level1Grid && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        // All four grid levels go through the same Read107_SpatialIndexGridDensity
                        // converter but have separate flags, so each level is accepted once and
                        // independently of the others.
                        o.@Level1Grid = Read107_SpatialIndexGridDensity(this.Reader.ReadElementString());
                        paramsRead[25] = true;
                    }
                    else if (!paramsRead[26] && (object)this.Reader.LocalName == (object)id307_Level2Grid && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@Level2Grid = Read107_SpatialIndexGridDensity(this.Reader.ReadElementString());
                        paramsRead[26] = true;
                    }
                    else if (!paramsRead[27] && (object)this.Reader.LocalName == (object)id308_Level3Grid && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@Level3Grid = Read107_SpatialIndexGridDensity(this.Reader.ReadElementString());
                        paramsRead[27] = true;
                    }
                    else if (!paramsRead[28] && (object)this.Reader.LocalName == (object)id309_Level4Grid && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@Level4Grid = Read107_SpatialIndexGridDensity(this.Reader.ReadElementString());
                        paramsRead[28] = true;
                    }
                    else if (!paramsRead[29] && (object)this.Reader.LocalName == (object)id310_CellsPerObject && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        // CellsPerObject is the last scalar, using flag 29, the highest slot in
                        // the 30-element array.
                        o.@CellsPerObject = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[29] = true;
                    }
                    else
                    {
                        // This branch is reached for an unlisted name, a name in another
                        // namespace, or a repeat of a scalar already read. The comma-separated
                        // names tell UnknownNode which elements were expected before it passes
                        // over the node.
                        UnknownNode((object)o, ":ReferencedFullTextIndexes, :DataSpaceID, :IndexID, :Name, :ObjectID, :Type, :IsUnique, :IgnoreDupKey, :IsPrimaryKey, :IsUniqueConstraint, :FillFactor, :IsPadded, :IsDisabled, :IsHypothetical, :AllowRowLocks, :AllowPageLocks, :SpatialIndexType, :TessellationScheme, :HasFilter, :FilterDefinition, :ColumnID, :BoundingBoxXmin, :BoundingBoxYmin, :BoundingBoxXmax, :BoundingBoxYmax, :Level1Grid, :Level2Grid, :Level3Grid, :Level4Grid, :CellsPerObject");
                    }
                }
                else
                {
                    // Non-element content that MoveToContent does not skip, such as text or CDATA
                    // directly under the index element, is reported and passed over the same way.
                    UnknownNode((object)o, ":ReferencedFullTextIndexes, :DataSpaceID, :IndexID, :Name, :ObjectID, :Type, :IsUnique, :IgnoreDupKey, :IsPrimaryKey, :IsUniqueConstraint, :FillFactor, :IsPadded, :IsDisabled, :IsHypothetical, :AllowRowLocks, :AllowPageLocks, :SpatialIndexType, :TessellationScheme, :HasFilter, :FilterDefinition, :ColumnID, :BoundingBoxXmin, :BoundingBoxYmin, :BoundingBoxXmax, :BoundingBoxYmax, :Level1Grid, :Level2Grid, :Level3Grid, :Level4Grid, :CellsPerObject");
                }
                this.Reader.MoveToContent();
                // Lets the base class check that this pass moved the reader, which guards against
                // a pass that consumed nothing.
                CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // Consumes the spatial index element's closing tag so the caller's cursor sits on
            // whatever follows it.
            ReadEndElement();
            return o;
        }



        /// <summary>
        /// Reads an element declared as the abstract SysIndexObject by choosing a concrete reader
        /// from xsi:type. It never builds an object itself.
        /// </summary>
        private global::Garvibex.SchemaEngine.SchemaElements.SysIndexObject Read14_SysIndexObject(bool isNullable, bool checkType)
        {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType)
            {
                // SysSpatialIndex, SysIndex, SysStatistics and SysXMLIndex each go to their own
                // reader with checkType false, since the type has just been settled here, and any
                // other name throws. An absent xsi:type, or one naming SysIndexObject, falls
                // through to the checks below. For example, xsi:type SysStatistics returns the
                // result of Read65_SysStatistics.
                if (xsiType == null || ((object)((System.Xml.XmlQualifiedName)xsiType).Name == (object)id60_SysIndexObject && (object)((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)id2_Item)) { }
                else if ((object)((System.Xml.XmlQualifiedName)xsiType).Name == (object)id61_SysSpatialIndex && (object)((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)id2_Item)
                    return (global::Garvibex.SchemaEngine.SchemaElements.SysIndexObject)Read108_SysSpatialIndex(isNullable, false);
                else if ((object)((System.Xml.XmlQualifiedName)xsiType).Name == (object)id62_SysIndex && (object)((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)id2_Item)
                    return (global::Garvibex.SchemaEngine.SchemaElements.SysIndexObject)Read68_SysIndex(isNullable, false);
                else if ((object)((System.Xml.XmlQualifiedName)xsiType).Name == (object)id63_SysStatistics && (object)((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)id2_Item)
                    return (global::Garvibex.SchemaEngine.SchemaElements.SysIndexObject)Read65_SysStatistics(isNullable, false);
                else if ((object)((System.Xml.XmlQualifiedName)xsiType).Name == (object)id64_SysXMLIndex && (object)((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)id2_Item)
                    return (global::Garvibex.SchemaEngine.SchemaElements.SysIndexObject)Read16_SysXMLIndex(isNullable, false);
                else
                    throw this.CreateUnknownTypeException(xsiType);
            }
            // Once the type is settled as the abstract base, only a nil element has a valid
            // result, which is null.
            if (isNull) return null;
            // An element without a concrete xsi:type cannot be instantiated, so a non-nil element
            // with no xsi:type, or with one naming the base, throws here. This also happens
            // whenever checkType is false and the element is not nil.
            throw this.CreateAbstractTypeException("SysIndexObject", "");
        }


        /// <summary>
        /// Reads one assembly DDL trigger element, with the same nil, type and attribute handling
        /// as the spatial index reader, plus a second list, AssemblyDDLTriggerEvents.
        /// </summary>
        private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDdlTrigger Read50_SysAssemblyDDLTrigger(bool isNullable, bool checkType)
        {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) isNull = this.ReadNull();
            if (checkType)
            {
                // Only an absent xsi:type or SysAssemblyDDLTrigger itself passes, because no
                // derived types are dispatched from here.
                if (xsiType == null || ((object)((System.Xml.XmlQualifiedName)xsiType).Name == (object)id59_SysAssemblyDDLTrigger && (object)((System.Xml.XmlQualifiedName)xsiType).Namespace == (object)id2_Item)) { }
                else
                    throw this.CreateUnknownTypeException(xsiType);
            }
            if (isNull) return null;
            global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDdlTrigger o = new global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDdlTrigger();
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> referencedFullTextIndexes = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(object)o.@ReferencedFullTextIndexes;
            // Creates the events list when the constructor left it null, so the list exists even
            // when the XML has no AssemblyDDLTriggerEvents element or the trigger element is
            // self-closing.
            if (((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent>)o.@AssemblyDDLTriggerEvents) == null)
            {
                o.@AssemblyDDLTriggerEvents = new global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent>();
            }
            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent> triggerEvents = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent>)o.@AssemblyDDLTriggerEvents;
            // Flags 1 to 10 guard the ten scalar fields. The two list branches check no flag.
            bool[] paramsRead = new bool[12];
            while (this.Reader.MoveToNextAttribute())
            {
                if (!IsXmlnsAttribute(Reader.Name))
                {
                    UnknownNode(o);
                }
            }
            this.Reader.MoveToElement();
            // A self-closing trigger returns with its defaults and the events list prepared above.
            if (this.Reader.IsEmptyElement)
            {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations0 = 0;
            int readerCount0 = base.ReaderCount;
            // As in the spatial index reader, children are matched by name in any order until the
            // end tag or the end of input.
            while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement && this.Reader.NodeType != System.Xml.XmlNodeType.None)
            {
                if (this.Reader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    // Handled exactly as in Read108_SysSpatialIndex: a nil wrapper leaves the list
                    // alone, a null list or self-closing wrapper is skipped, and otherwise each
                    // SysEntry child is appended.
                    if ((object)this.Reader.LocalName == (object)id105_ReferencedFullTextIndexes && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        if (!ReadNull())
                        {
                            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry> referencedFullTextIndexesList = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)(object)o.@ReferencedFullTextIndexes;
                            if (((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)referencedFullTextIndexesList) == null || this.Reader.IsEmptyElement)
                            {
                                this.Reader.Skip();
                            }
                            else
                            {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations1 = 0;
                                int readerCount1 = base.ReaderCount;
                                while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement && this.Reader.NodeType != System.Xml.XmlNodeType.None)
                                {
                                    if (this.Reader.NodeType == System.Xml.XmlNodeType.Element)
                                    {
                                        if ((object)this.Reader.LocalName == (object)id4_SysEntry && (object)this.Reader.NamespaceURI == (object)id2_Item)
                                        {
                                            if (((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)referencedFullTextIndexesList) == null)
                                                this.Reader.Skip();
                                            else
                                                ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.SysEntry>)referencedFullTextIndexesList).Add(Read133_SysEntry(true, true));
                                        }
                                        else
                                        {
                                            UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else
                                    {
                                        UnknownNode(null, ":SysEntry");
                                    }
                                    this.Reader.MoveToContent();
                                    CheckReaderCount(ref whileIterations1, ref readerCount1);
                                }
                                ReadEndElement();
                            }
                        }
                    }
                    else if (!paramsRead[1] && (object)this.Reader.LocalName == (object)id5_Name && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@Name = this.Reader.ReadElementString();
                        paramsRead[1] = true;
                    }
                    else if (!paramsRead[2] && (object)this.Reader.LocalName == (object)id106_ObjectID && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        // ObjectID text must be a valid XML Schema int. A parse failure throws and
                        // stops the whole read.
                        o.@ObjectID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else if (!paramsRead[3] && (object)this.Reader.LocalName == (object)id158_IsDisabled && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@IsDisabled = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if (!paramsRead[4] && (object)this.Reader.LocalName == (object)id159_IsNotForReplication && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@IsNotForReplication = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[4] = true;
                    }
                    else if (!paramsRead[5] && (object)this.Reader.LocalName == (object)id171_IsInsteadOfTrigger && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@IsInsteadOfTrigger = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[5] = true;
                    }
                    else if (!paramsRead[6] && (object)this.Reader.LocalName == (object)id172_AssemblyID && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        // Flag 6 belongs to AssemblyID here. Flag numbers are set per method and
                        // do not line up with the spatial index reader's numbering.
                        o.@AssemblyId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[6] = true;
                    }
                    else if (!paramsRead[7] && (object)this.Reader.LocalName == (object)id173_AssemblyClass && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        // AssemblyClass and AssemblyMethod are stored as raw text, and an empty
                        // element gives an empty string.
                        o.@AssemblyClass = this.Reader.ReadElementString();
                        paramsRead[7] = true;
                    }
                    else if (!paramsRead[8] && (object)this.Reader.LocalName == (object)id174_AssemblyMethod && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@AssemblyMethod = this.Reader.ReadElementString();
                        paramsRead[8] = true;
                    }
                    else if (!paramsRead[9] && (object)this.Reader.LocalName == (object)id141_NullOnNullInput && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        o.@NullOnNullInput = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[9] = true;
                    }
                    else if (!paramsRead[10] && (object)this.Reader.LocalName == (object)id142_ExecuteAsPrincipalID && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        // ExecuteAsPrincipalID is the last scalar. After it come only the events
                        // wrapper and the fallback branch.
                        o.@ExecuteAsPrincipalID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[10] = true;
                    }
                    else if ((object)this.Reader.LocalName == (object)id311_AssemblyDDLTriggerEvents && (object)this.Reader.NamespaceURI == (object)id2_Item)
                    {
                        // No flag guards the events wrapper, so several AssemblyDDLTriggerEvents
                        // elements each append their items to the list the property returns. A nil
                        // wrapper is consumed by ReadNull and adds nothing.
                        if (!ReadNull())
                        {
                            // The property is read afresh in this branch, so it is checked for
                            // null again. After this step the list is non-null, and only an empty
                            // wrapper needs skipping below.
                            if (((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent>)o.@AssemblyDDLTriggerEvents) == null)
                            {
                                o.@AssemblyDDLTriggerEvents = new global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent>();
                            }
                            global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent> triggerEventsList = (global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent>)o.@AssemblyDDLTriggerEvents;
                            // Unlike the ReferencedFullTextIndexes branch, no null test is needed
                            // here, because the list was just ensured.
                            if (this.Reader.IsEmptyElement)
                            {
                                this.Reader.Skip();
                            }
                            else
                            {
                                // Enters the events wrapper and moves to its first child node.
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations1 = 0;
                                int readerCount1 = base.ReaderCount;
                                while (this.Reader.NodeType != System.Xml.XmlNodeType.EndElement && this.Reader.NodeType != System.Xml.XmlNodeType.None)
                                {
                                    if (this.Reader.NodeType == System.Xml.XmlNodeType.Element)
                                    {
                                        // Each SysAssemblyDDLTriggerEvent child is read by
                                        // Read49_SysAssemblyDDLTriggerEvent with nil and type
                                        // checks on, then appended in document order. A wrapper
                                        // with three event children therefore adds three calls'
                                        // results.
                                        if ((object)this.Reader.LocalName == (object)id212_SysAssemblyDDLTriggerEvent && (object)this.Reader.NamespaceURI == (object)id2_Item)
                                        {
                                            if (((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent>)triggerEventsList) == null)
                                                this.Reader.Skip();
                                            else
                                                ((global::System.Collections.Generic.List<global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyDDLTriggerEvent>)triggerEventsList).Add(Read49_SysAssemblyDDLTriggerEvent(true, true));
                                        }
                                        else
                                        {
                                            // Any other child name in the wrapper is reported,
                                            // with SysAssemblyDDLTriggerEvent as the expected
                                            // name, and passed over.
                                            UnknownNode(null, ":SysAssemblyDDLTriggerEvent");
                                        }
                                    }
                                    else
                                    {
                                        // Text directly inside the events wrapper is reported and
                                        // passed over the same way.
                                        UnknownNode(null, ":SysAssemblyDDLTriggerEvent");
                                    }
                                    this.Reader.MoveToContent();
                                    CheckReaderCount(ref whileIterations1, ref readerCount1);
                                }
                                // Consumes the wrapper's end tag so the outer loop resumes with
                                // the trigger's next child.
                                ReadEndElement();
                            }
                        }
                    }
                    else
                    {
                        // Unlisted names, foreign namespaces and repeats of a scalar already read
                        // land here, and are reported and then passed over.
                        UnknownNode((object)o, ":ReferencedFullTextIndexes, :Name, :ObjectID, :IsDisabled, :IsNotForReplication, :IsInsteadOfTrigger, :AssemblyID, :AssemblyClass, :AssemblyMethod, :NullOnNullInput, :ExecuteAsPrincipalID, :AssemblyDDLTriggerEvents");
                    }
                }
                else
                {
                    // Non-element content, such as text directly under the trigger element, is
                    // reported and passed over.
                    UnknownNode((object)o, ":ReferencedFullTextIndexes, :Name, :ObjectID, :IsDisabled, :IsNotForReplication, :IsInsteadOfTrigger, :AssemblyID, :AssemblyClass, :AssemblyMethod, :NullOnNullInput, :ExecuteAsPrincipalID, :AssemblyDDLTriggerEvents");
                }
                this.Reader.MoveToContent();
                // Performs the same advance check as the inner loops, at the trigger element's
                // level.
                CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // Consumes the trigger's end tag, leaving the cursor just after the element for the
            // caller.
            ReadEndElement();
            return o;
        }
    }
}
