/*
 * Rebuilds schema-element objects from XML. Most reader methods here follow one sequence: check
 * the optional xsi:type, honour xsi:nil, reject attributes, then walk the child elements in any
 * order and copy each recognised one into a new object. The table-function reader and the two
 * stored-procedure readers differ only in the fields they accept. The primary-key reader adds a
 * second, self-created list of columns. The definable-object reader builds nothing itself; it
 * reads xsi:type and hands the element to the matching concrete reader with type checking turned
 * off. All of them share the base reader's position: they start on the element's start tag and, on
 * success, leave the reader just past its end tag.
 */
namespace Garvibex.SchemaEngine.Container {
    using System.ComponentModel;
    using System.Xml;
    using System.Xml.Serialization;
    using System.Collections.Generic;
    using System.CodeDom.Compiler;
    
    
    public partial class XmlSerializationReaderSchemaContainerData : System.Xml.Serialization.XmlSerializationReader {
        
        /// <summary>
        /// Reads one SysTableFunction element into a new object. isNullable lets an xsi:nil element
        /// yield null. checkType makes the method read xsi:type and refuse any other declared type.
        /// Callers that have already resolved the type, such as Read18_SysDefinableObject, pass
        /// false so the check is not repeated.
        /// </summary>
        private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTableFunction Read44_SysTableFunction(bool isNullable, bool checkType) {
            // With checkType false, xsiType stays null, which the test below treats as acceptance.
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                // ReadNull consults the xsi:nil attribute. When it reports nil the element is
                // consumed, so nothing further may be read from it.
                isNull = this.ReadNull();
            }
            if (checkType) {
            // The casts to object make these reference comparisons. A match needs the reader to
            // hand back the very string instances held in the id fields, not merely equal text. A
            // missing xsi:type passes; the empty body means acceptance, and only the else branch
            // acts.
            if (((object)(xsiType) == null) || (((object)(xsiType.Name) == (object)(this.id90_SysTableFunction)) 
                        && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
            }
            else {
                // Any other declared type name or namespace ends the read with an exception before
                // any object is created.
                throw this.CreateUnknownTypeException(xsiType);
            }
            }
            // The type check runs before this return, so a nil element carrying a foreign xsi:type
            // still throws instead of yielding null.
            if (isNull) {
                return null;
            }
            global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTableFunction o = new global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysTableFunction();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // One flag per scalar field, at indexes 1 to 13 in the order of the branches below.
            // Slot 0 belongs to the list, which is never flagged because a repeated list wrapper
            // keeps appending. Once a flag is set, a duplicate element such as a second Name no
            // longer matches its branch and falls through to UnknownNode instead of overwriting
            // the first value.
            bool[] paramsRead = new bool[14];
            // No attributes are expected. xmlns declarations are passed over, and every other
            // attribute is reported to UnknownNode along with the object being built.
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                    this.UnknownNode(((object)(o)));
                }
            }
            // Returns from the attribute list to the element node, so the emptiness test and
            // ReadStartElement act on the element itself.
            this.Reader.MoveToElement();
            // A self-closing element yields the object with its constructor defaults. Skip moves
            // past it because there is no end tag to consume.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            // MoveToContent passes over whitespace, comments and processing instructions, so the
            // loop starts on the first child element or the end tag.
            this.Reader.MoveToContent();
            int whileIterations0 = 0;
            // The iteration counter and reader count are handed to CheckReaderCount at the bottom
            // of each pass. It detects a pass that leaves the reader where it was, which would
            // otherwise loop forever.
            int readerCount0 = base.ReaderCount;
            // Stops at the parent's end tag, or at None if the input runs out. Children may come
            // in any order because each pass tests every known name.
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    // ReferencedFullTextIndexes is a wrapper element. Its SysEntry children are
                    // appended to the list the object already holds; this reader never creates
                    // that list.
                    if (((object)(this.Reader.LocalName) == (object)(this.id105_ReferencedFullTextIndexes)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // An xsi:nil wrapper is consumed by ReadNull and leaves the list as it
                        // was.
                        if (!this.ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> c_0_0 = ((global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            // If the object holds no list, or the wrapper is self-closing, the
                            // whole wrapper is skipped. In the first case the entries inside are
                            // not read at all.
                            if (((c_0_0 == null) 
                                        || this.Reader.IsEmptyElement)) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations1 = 0;
                                int readerCount1 = base.ReaderCount;
                                // The inner loop has its own counter pair, so progress through the
                                // wrapper is checked separately from the outer loop.
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        // Each SysEntry child is parsed by Read133_SysEntry with
                                        // nil and type checks enabled and is appended, keeping
                                        // document order. Children with any other name, and
                                        // non-element content, go to UnknownNode with no target
                                        // object.
                                        if (((object)(this.Reader.LocalName) == (object)(this.id4_SysEntry)) 
                                                    && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                            if ((c_0_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                c_0_0.Add(this.Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            this.UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        this.UnknownNode(null, ":SysEntry");
                                    }
                                    this.Reader.MoveToContent();
                                    this.CheckReaderCount(ref whileIterations1, ref readerCount1);
                                }
                                // Consumes the wrapper's end tag before the outer loop resumes
                                // with the next child.
                                this.ReadEndElement();
                            }
                        }
                    }
                    else if (((paramsRead[1] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id5_Name)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // ReadElementString returns the element's text content and moves past its
                        // end tag, so no separate skip is needed.
                        o.Name = this.Reader.ReadElementString();
                        paramsRead[1] = true;
                    }
                    else if (((paramsRead[2] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id106_ObjectID)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // XmlConvert parses the culture-independent XML form. Text such as "12a",
                        // an empty element, or a value above 2147483647 raises an exception that
                        // aborts the whole read.
                        o.ObjectId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else if (((paramsRead[3] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id119_PrincipalID)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.PrincipalId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if (((paramsRead[4] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id127_SchemaID)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.SchemaId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[4] = true;
                    }
                    else if (((paramsRead[5] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id134_Definition)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.Definition = this.Reader.ReadElementString();
                        paramsRead[5] = true;
                    }
                    else if (((paramsRead[6] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id131_UsesAnsiNulls)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // XmlConvert.ToBoolean accepts true, false, 1 and 0 (surrounding
                        // whitespace allowed); any other text throws.
                        o.UsesAnsiNulls = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[6] = true;
                    }
                    else if (((paramsRead[7] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id135_UsesQuotedIdentifier)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.UsesQuotedIdentifier = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[7] = true;
                    }
                    else if (((paramsRead[8] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id136_IsSchemaBound)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.IsSchemaBound = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[8] = true;
                    }
                    else if (((paramsRead[9] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id137_ContainsFullTextIndexReference)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.ContainsFullTextIndexReference = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[9] = true;
                    }
                    else if (((paramsRead[10] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id140_IsRecompiled)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // Unlike the two procedure readers in this class, this reader also accepts
                        // IsRecompiled, NullOnNullInput, ExecuteAsPrincipalID and IsUserFunction,
                        // which fill slots 10 to 13.
                        o.IsRecompiled = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[10] = true;
                    }
                    else if (((paramsRead[11] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id141_NullOnNullInput)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.NullOnNullInput = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[11] = true;
                    }
                    else if (((paramsRead[12] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id142_ExecuteAsPrincipalID)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.ExecuteAsPrincipalID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[12] = true;
                    }
                    else if (((paramsRead[13] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id148_IsUserFunction)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.IsUserFunction = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[13] = true;
                    }
                    else {
                        // A known name seen a second time also lands here, because its flag is
                        // already set. UnknownNode receives the list of expected names for its
                        // report.
                        this.UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :Definition, :UsesAnsiNulls, :UsesQuotedIdentifier, :IsSchemaBound, :ContainsFullTextIndexReference, :IsRecompiled, :NullOnNullInput, :ExecuteAsPrincipalID, :IsUserFunction");
                    }
                }
                else {
                    // Text or other non-element content between the children is reported the same
                    // way.
                    this.UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :Definition, :UsesAnsiNulls, :UsesQuotedIdentifier, :IsSchemaBound, :ContainsFullTextIndexReference, :IsRecompiled, :NullOnNullInput, :ExecuteAsPrincipalID, :IsUserFunction");
                }
                this.Reader.MoveToContent();
                this.CheckReaderCount(ref whileIterations0, ref readerCount0);
            }
            // Consumes the parent's end tag, so the caller continues from the next sibling.
            this.ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads a SysSystemStoredProcedure element using the same sequence as
        /// Read44_SysTableFunction: type and nil checks, attribute rejection, then an order-free
        /// loop over the children. It recognises the full-text index wrapper and nine scalar
        /// fields, Name through ContainsFullTextIndexReference.
        /// </summary>
        private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemStoredProcedure Read129_SysSystemStoredProcedure(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if (checkType) {
            // Only this exact type name in the shared namespace, or no xsi:type at all, is
            // accepted. The comparison is by string instance, as in the other readers.
            if (((object)(xsiType) == null) || (((object)(xsiType.Name) == (object)(this.id89_SysSystemStoredProcedure)) 
                        && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
            }
            else {
                throw this.CreateUnknownTypeException(xsiType);
            }
            }
            if (isNull) {
                return null;
            }
            global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemStoredProcedure o = new global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysSystemStoredProcedure();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // Ten slots hold flags for the nine scalar fields at 1 to 9. Slot 0 stays unset
            // because the list wrapper may repeat.
            bool[] paramsRead = new bool[10];
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                    this.UnknownNode(((object)(o)));
                }
            }
            this.Reader.MoveToElement();
            // An empty element returns a procedure whose fields keep their constructor values. For
            // example, ObjectId stays at whatever the class initialises it to.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations2 = 0;
            int readerCount2 = base.ReaderCount;
            // Exits on the procedure's end tag or on end of input. Each pass handles exactly one
            // child node and then advances to the next content node.
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if (((object)(this.Reader.LocalName) == (object)(this.id105_ReferencedFullTextIndexes)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        // A nil wrapper is consumed here, leaving the list unchanged.
                        if (!this.ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> c_2_0 = ((global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            // Entries are only collected into a list the object already carries.
                            // With no list, the wrapper and everything inside it are skipped in
                            // one step.
                            if (((c_2_0 == null) 
                                        || this.Reader.IsEmptyElement)) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations3 = 0;
                                int readerCount3 = base.ReaderCount;
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if (((object)(this.Reader.LocalName) == (object)(this.id4_SysEntry)) 
                                                    && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                            if ((c_2_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Read133_SysEntry consumes the SysEntry element
                                                // itself, so the loop continues from the following
                                                // sibling.
                                                c_2_0.Add(this.Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            this.UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        this.UnknownNode(null, ":SysEntry");
                                    }
                                    this.Reader.MoveToContent();
                                    this.CheckReaderCount(ref whileIterations3, ref readerCount3);
                                }
                                this.ReadEndElement();
                            }
                        }
                    }
                    else if (((paramsRead[1] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id5_Name)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // Only the first Name is stored. A later Name finds paramsRead[1] set and
                        // drops through to the final else.
                        o.Name = this.Reader.ReadElementString();
                        paramsRead[1] = true;
                    }
                    else if (((paramsRead[2] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id106_ObjectID)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // For <ObjectID>-5</ObjectID>, ObjectId becomes -5. For <ObjectID/>, the
                        // text is empty and ToInt32 throws.
                        o.ObjectId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else if (((paramsRead[3] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id119_PrincipalID)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.PrincipalId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if (((paramsRead[4] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id127_SchemaID)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.SchemaId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[4] = true;
                    }
                    else if (((paramsRead[5] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id134_Definition)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.Definition = this.Reader.ReadElementString();
                        paramsRead[5] = true;
                    }
                    else if (((paramsRead[6] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id131_UsesAnsiNulls)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.UsesAnsiNulls = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[6] = true;
                    }
                    else if (((paramsRead[7] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id135_UsesQuotedIdentifier)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.UsesQuotedIdentifier = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[7] = true;
                    }
                    else if (((paramsRead[8] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id136_IsSchemaBound)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.IsSchemaBound = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[8] = true;
                    }
                    else if (((paramsRead[9] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id137_ContainsFullTextIndexReference)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.ContainsFullTextIndexReference = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[9] = true;
                    }
                    else {
                        // Receives unrecognised names and duplicates of fields already read. The
                        // expected list stops at ContainsFullTextIndexReference because this type
                        // reads no function-only fields.
                        this.UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :Definition, :UsesAnsiNulls, :UsesQuotedIdentifier, :IsSchemaBound, :ContainsFullTextIndexReference");
                    }
                }
                else {
                    this.UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :Definition, :UsesAnsiNulls, :UsesQuotedIdentifier, :IsSchemaBound, :ContainsFullTextIndexReference");
                }
                this.Reader.MoveToContent();
                this.CheckReaderCount(ref whileIterations2, ref readerCount2);
            }
            // Consumes the procedure's end tag before returning the filled object.
            this.ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Reads a SysUserSystemStoredProcedure element. Field for field it matches
        /// Read129_SysSystemStoredProcedure; only the accepted xsi:type name and the class
        /// instantiated differ.
        /// </summary>
        private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemStoredProcedure Read130_SysUserSystemStoredProcedure(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if (checkType) {
            // Accepts only the user system stored procedure type name, or no xsi:type.
            if (((object)(xsiType) == null) || (((object)(xsiType.Name) == (object)(this.id88_SysUserSystemStoredProcedure)) 
                        && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
            }
            else {
                throw this.CreateUnknownTypeException(xsiType);
            }
            }
            if (isNull) {
                return null;
            }
            global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemStoredProcedure o = new global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysUserSystemStoredProcedure();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // Same flag layout as the system procedure reader: slots 1 to 9 for the scalar fields,
            // slot 0 unused by the list.
            bool[] paramsRead = new bool[10];
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                    this.UnknownNode(((object)(o)));
                }
            }
            this.Reader.MoveToElement();
            // Self-closing input gives a default object rather than null. Only xsi:nil with
            // isNullable produces null.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations4 = 0;
            int readerCount4 = base.ReaderCount;
            // Children are matched by local name and namespace on each pass, so their order in the
            // XML does not matter.
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if (((object)(this.Reader.LocalName) == (object)(this.id105_ReferencedFullTextIndexes)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        if (!this.ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> c_4_0 = ((global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            // Skips the whole wrapper when there is nowhere to store its entries
                            // or it has no content.
                            if (((c_4_0 == null) 
                                        || this.Reader.IsEmptyElement)) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations5 = 0;
                                int readerCount5 = base.ReaderCount;
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if (((object)(this.Reader.LocalName) == (object)(this.id4_SysEntry)) 
                                                    && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                            if ((c_4_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Appends each parsed entry in document order. A
                                                // repeated wrapper adds its entries after those of
                                                // the first.
                                                c_4_0.Add(this.Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            this.UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        this.UnknownNode(null, ":SysEntry");
                                    }
                                    this.Reader.MoveToContent();
                                    this.CheckReaderCount(ref whileIterations5, ref readerCount5);
                                }
                                this.ReadEndElement();
                            }
                        }
                    }
                    else if (((paramsRead[1] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id5_Name)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // The first Name wins; a later Name is reported rather than overwriting
                        // it.
                        o.Name = this.Reader.ReadElementString();
                        paramsRead[1] = true;
                    }
                    else if (((paramsRead[2] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id106_ObjectID)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.ObjectId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else if (((paramsRead[3] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id119_PrincipalID)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.PrincipalId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if (((paramsRead[4] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id127_SchemaID)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.SchemaId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[4] = true;
                    }
                    else if (((paramsRead[5] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id134_Definition)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.Definition = this.Reader.ReadElementString();
                        paramsRead[5] = true;
                    }
                    else if (((paramsRead[6] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id131_UsesAnsiNulls)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // UsesAnsiNulls accepts the XML boolean forms. For example, "1" becomes
                        // true, while "yes" throws.
                        o.UsesAnsiNulls = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[6] = true;
                    }
                    else if (((paramsRead[7] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id135_UsesQuotedIdentifier)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.UsesQuotedIdentifier = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[7] = true;
                    }
                    else if (((paramsRead[8] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id136_IsSchemaBound)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.IsSchemaBound = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[8] = true;
                    }
                    else if (((paramsRead[9] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id137_ContainsFullTextIndexReference)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.ContainsFullTextIndexReference = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[9] = true;
                    }
                    else {
                        // Anything not recognised, including a repeated scalar field, is passed to
                        // UnknownNode together with the object and the expected names.
                        this.UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :Definition, :UsesAnsiNulls, :UsesQuotedIdentifier, :IsSchemaBound, :ContainsFullTextIndexReference");
                    }
                }
                else {
                    this.UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :Definition, :UsesAnsiNulls, :UsesQuotedIdentifier, :IsSchemaBound, :ContainsFullTextIndexReference");
                }
                this.Reader.MoveToContent();
                this.CheckReaderCount(ref whileIterations4, ref readerCount4);
            }
            // Closes the element so the caller resumes on the following node.
            this.ReadEndElement();
            return o;
        }
        
        /// <summary>
        /// Resolves an element declared as the abstract SysDefinableObject to a concrete reader
        /// chosen by xsi:type. A recognised type name returns whatever that reader builds. Without
        /// a concrete type name there is nothing to instantiate, so the method either returns null
        /// for a nil element or throws.
        /// </summary>
        private global::Garvibex.SchemaEngine.SchemaElements.SysDefinableObject Read18_SysDefinableObject(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if (checkType) {
            // A missing xsi:type, or the base type name itself, falls through to the end of the
            // method; the empty body means no routing is done here.
            if (((object)(xsiType) == null) || (((object)(xsiType.Name) == (object)(this.id87_SysDefinableObject)) 
                        && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
            }
            else {
                // Each candidate is tested by name and namespace. checkType is passed as false
                // because the type has just been settled here, while isNullable passes through
                // unchanged. Ten concrete types are routed, each to its own reader.
                if ((((object)(xsiType.Name) == (object)(this.id88_SysUserSystemStoredProcedure)) 
                            && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                    // Because the concrete readers do not recheck the type, a match here is final.
                    return this.Read130_SysUserSystemStoredProcedure(isNullable, false);
                }
                if ((((object)(xsiType.Name) == (object)(this.id89_SysSystemStoredProcedure)) 
                            && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                    return this.Read129_SysSystemStoredProcedure(isNullable, false);
                }
                if ((((object)(xsiType.Name) == (object)(this.id90_SysTableFunction)) 
                            && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                    return this.Read44_SysTableFunction(isNullable, false);
                }
                if ((((object)(xsiType.Name) == (object)(this.id91_SysInlineTableFunction)) 
                            && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                    return this.Read43_SysInlineTableFunction(isNullable, false);
                }
                if ((((object)(xsiType.Name) == (object)(this.id92_SysScalarFunction)) 
                            && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                    return this.Read39_SysScalarFunction(isNullable, false);
                }
                if ((((object)(xsiType.Name) == (object)(this.id93_SysView)) 
                            && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                    return this.Read37_SysView(isNullable, false);
                }
                if ((((object)(xsiType.Name) == (object)(this.id94_SysReplicationFilterProcedure)) 
                            && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                    return this.Read36_SysReplicationFilterProcedure(isNullable, false);
                }
                if ((((object)(xsiType.Name) == (object)(this.id95_SysStoredProcedure)) 
                            && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                    return this.Read33_SysStoredProcedure(isNullable, false);
                }
                if ((((object)(xsiType.Name) == (object)(this.id96_SysRule)) 
                            && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                    return this.Read20_SysRule(isNullable, false);
                }
                if ((((object)(xsiType.Name) == (object)(this.id97_SysDefault)) 
                            && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
                    return this.Read19_SysDefault(isNullable, false);
                }
                // A name or namespace outside the ten listed raises the unknown-type exception.
                throw this.CreateUnknownTypeException(xsiType);
            }
            }
            // Reached only when xsiType was null or named the base type, in which case a nil
            // element gives null.
            if (isNull) {
                return null;
            }
            // An element with no concrete type cannot be turned into an object, so the read fails
            // instead of returning an empty one.
            throw this.CreateAbstractTypeException("SysDefinableObject", "");
        }
        
        /// <summary>
        /// Reads a SysPrimaryKeyConstraint element. Besides the shared identity fields, it takes
        /// ParentObjectID, UniqueIndexID and two flags, and it collects
        /// SysPrimaryKeyConstraintColumn children into PrimaryKeyConstraintColumns.
        /// </summary>
        private global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraint Read24_SysPrimaryKeyConstraint(bool isNullable, bool checkType) {
            System.Xml.XmlQualifiedName xsiType = checkType ? this.GetXsiType() : null;
            bool isNull = false;
            if (isNullable) {
                isNull = this.ReadNull();
            }
            if (checkType) {
            // Accepts no xsi:type or exactly the primary key constraint type in the shared
            // namespace; anything else throws.
            if (((object)(xsiType) == null) || (((object)(xsiType.Name) == (object)(this.id86_SysPrimaryKeyConstraint)) 
                        && ((object)(xsiType.Namespace) == (object)(this.id2_Item)))) {
            }
            else {
                throw this.CreateUnknownTypeException(xsiType);
            }
            }
            if (isNull) {
                return null;
            }
            global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraint o = new global::Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraint();
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
            // Creating the column list before any reading means that even the empty-element path
            // below returns an object with an empty list rather than null.
            if ((o.PrimaryKeyConstraintColumns == null)) {
                o.PrimaryKeyConstraintColumns = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn>();
            }
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn> a_11 = o.PrimaryKeyConstraintColumns;
            // Slots 1 to 8 guard the scalar fields. Slots 0 and 9 are never set, so both list
            // wrappers accept repeats.
            bool[] paramsRead = new bool[10];
            while (this.Reader.MoveToNextAttribute()) {
                if (!this.IsXmlnsAttribute(this.Reader.Name)) {
                    this.UnknownNode(((object)(o)));
                }
            }
            this.Reader.MoveToElement();
            // A self-closing constraint element returns with the column list ensured above and
            // everything else at its defaults.
            if (this.Reader.IsEmptyElement) {
                this.Reader.Skip();
                return o;
            }
            this.Reader.ReadStartElement();
            this.Reader.MoveToContent();
            int whileIterations6 = 0;
            int readerCount6 = base.ReaderCount;
            // The outer loop covers the constraint's children in any order, including the nested
            // column wrapper.
            while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                        && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if (((object)(this.Reader.LocalName) == (object)(this.id105_ReferencedFullTextIndexes)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        if (!this.ReadNull()) {
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> c_6_0 = ((global::System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.ReferencedFullTextIndexes));
                            // Unlike the column list, the full-text list is not created here, so
                            // its entries are read only when the object already holds one.
                            if (((c_6_0 == null) 
                                        || this.Reader.IsEmptyElement)) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations7 = 0;
                                int readerCount7 = base.ReaderCount;
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        if (((object)(this.Reader.LocalName) == (object)(this.id4_SysEntry)) 
                                                    && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                            if ((c_6_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                // Entries go through the same Read133_SysEntry
                                                // reader used by the function and procedure readers.
                                                c_6_0.Add(this.Read133_SysEntry(true, true));
                                            }
                                        }
                                        else {
                                            this.UnknownNode(null, ":SysEntry");
                                        }
                                    }
                                    else {
                                        this.UnknownNode(null, ":SysEntry");
                                    }
                                    this.Reader.MoveToContent();
                                    this.CheckReaderCount(ref whileIterations7, ref readerCount7);
                                }
                                this.ReadEndElement();
                            }
                        }
                    }
                    else if (((paramsRead[1] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id5_Name)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.Name = this.Reader.ReadElementString();
                        paramsRead[1] = true;
                    }
                    else if (((paramsRead[2] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id106_ObjectID)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.ObjectId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[2] = true;
                    }
                    else if (((paramsRead[3] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id119_PrincipalID)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.PrincipalId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[3] = true;
                    }
                    else if (((paramsRead[4] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id127_SchemaID)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.SchemaId = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[4] = true;
                    }
                    else if (((paramsRead[5] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id128_ParentObjectID)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // Slot numbers are local to each method. Here slot 5 guards
                        // ParentObjectID, while in the routine readers it guards Definition.
                        o.ParentObjectID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[5] = true;
                    }
                    else if (((paramsRead[6] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id107_UniqueIndexID)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // UniqueIndexID is parsed like the other integer fields and throws on
                        // non-numeric or out-of-range text.
                        o.UniqueIndexID = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                        paramsRead[6] = true;
                    }
                    else if (((paramsRead[7] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id149_IsSystemNamed)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        // IsSystemNamed and IsTableConstraint accept true, false, 1 or 0.
                        o.IsSystemNamed = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[7] = true;
                    }
                    else if (((paramsRead[8] == false) 
                                && ((object)(this.Reader.LocalName) == (object)(this.id150_IsTableConstraint)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item)))) {
                        o.IsTableConstraint = System.Xml.XmlConvert.ToBoolean(this.Reader.ReadElementString());
                        paramsRead[8] = true;
                    }
                    else if (((object)(this.Reader.LocalName) == (object)(this.id151_PrimaryKeyConstraintColumns)) 
                                && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                        if (!this.ReadNull()) {
                            // Repeats the creation check so the column children always have a list
                            // to go into.
                            if ((o.PrimaryKeyConstraintColumns == null)) {
                                o.PrimaryKeyConstraintColumns = new System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn>();
                            }
                            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysPrimaryKeyConstraintColumn> a_11_0_0 = o.PrimaryKeyConstraintColumns;
                            // A self-closing wrapper adds nothing and leaves the existing list,
                            // possibly empty, in place.
                            if ((this.Reader.IsEmptyElement == true)) {
                                this.Reader.Skip();
                            }
                            else {
                                this.Reader.ReadStartElement();
                                this.Reader.MoveToContent();
                                int whileIterations8 = 0;
                                int readerCount8 = base.ReaderCount;
                                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                                        // Each SysPrimaryKeyConstraintColumn child is parsed by
                                        // Read23_SysPrimaryKeyConstraintColumn with nil and type
                                        // checks on and is appended in document order. Other
                                        // children are reported without a target object.
                                        if (((object)(this.Reader.LocalName) == (object)(this.id152_SysPrimaryKeyConstraintColumn)) 
                                                    && ((object)(this.Reader.NamespaceURI) == (object)(this.id2_Item))) {
                                            if ((a_11_0_0 == null)) {
                                                this.Reader.Skip();
                                            }
                                            else {
                                                a_11_0_0.Add(this.Read23_SysPrimaryKeyConstraintColumn(true, true));
                                            }
                                        }
                                        else {
                                            this.UnknownNode(null, ":SysPrimaryKeyConstraintColumn");
                                        }
                                    }
                                    else {
                                        this.UnknownNode(null, ":SysPrimaryKeyConstraintColumn");
                                    }
                                    this.Reader.MoveToContent();
                                    this.CheckReaderCount(ref whileIterations8, ref readerCount8);
                                }
                                // Consumes the column wrapper's end tag before the next constraint
                                // child is examined.
                                this.ReadEndElement();
                            }
                        }
                    }
                    else {
                        // The expected-name list now names the constraint fields and the column
                        // wrapper instead of the routine fields.
                        this.UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :ParentObjectID, :UniqueIndexID, :IsSystemNamed, :IsTableConstraint, :PrimaryKeyConstraintColumns");
                    }
                }
                else {
                    this.UnknownNode(((object)(o)), ":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :ParentObjectID, :UniqueIndexID, :IsSystemNamed, :IsTableConstraint, :PrimaryKeyConstraintColumns");
                }
                this.Reader.MoveToContent();
                // Guards the outer loop in the same way the nested loops are guarded.
                this.CheckReaderCount(ref whileIterations6, ref readerCount6);
            }
            // Consumes the constraint's end tag, so the returned object is complete and the reader
            // is positioned after it.
            this.ReadEndElement();
            return o;
        }
    }
}
