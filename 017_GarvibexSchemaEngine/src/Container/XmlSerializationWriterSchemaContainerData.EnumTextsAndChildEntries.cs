/*
 * Converts schema-element enum values to their XML text and writes small child records such as
 * stop words, partition destinations, boundary values, assembly references, index and statistics
 * columns, and DDL trigger events as XML elements. The enum helpers map each listed member to a
 * fixed literal and, except for the data-compression helper, reject any other value by throwing.
 * The element writers share one sequence: handle null, check the runtime type, open the element,
 * add xsi:type if asked, write the child elements in a fixed order, then close. Some writers hand
 * values on to other writers in the class, such as Write1_Object and Write48_DDLTriggerEvent.
 */
namespace Garvibex.SchemaEngine.Container {
    using System.Xml.Serialization;
    using System.Xml;
    using System;
    using System.Collections;
    using System.Xml.Schema;
    using System.Diagnostics.CodeAnalysis;
    
    
    public partial class XmlSerializationWriterSchemaContainerData : System.Xml.Serialization.XmlSerializationWriter {
        
        /// <summary>
        /// Returns the XML text for an event notification class by matching each known member to a
        /// literal, so the literal, not the member name, is what ends up in the output.
        /// </summary>
        private string Write96_EventNotificationClass(Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationClass v) {
            string s = null;
            switch (v) {
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationClass.Database: s = @"Database"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationClass.Queue: s = @"Queue"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.EventNotificationClass.Server: s = @"Server"; break;
                // An undefined value, for example one cast from the integer 42, is widened to
                // Int64 and formatted with the invariant culture, so the exception reports "42"
                // along with the type name given here.
                default: throw CreateInvalidEnumValueException(((System.Int64)(v)).ToString(System.Globalization.CultureInfo.InvariantCulture), "Garvibex.SchemaEngine.Enumerations.EventNotificationClass");
            }
            return s;
        }

        /// <summary>
        /// Several literals differ from their member names in casing (Rc2 gives "RC2", Aes128 gives
        /// "AES128", EkmKey gives "EKMKey"), so editing a literal changes the produced XML even
        /// when the enum itself is unchanged.
        /// </summary>
        private string Write94_SymmetricKeyAlgorithm(Garvibex.SchemaEngine.Enumerations.SchemaElements.SymmetricKeyAlgorithm v) {
            string s = null;
            switch (v) {
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.SymmetricKeyAlgorithm.None: s = @"None"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.SymmetricKeyAlgorithm.Rc2: s = @"RC2"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.SymmetricKeyAlgorithm.Rc4: s = @"RC4"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.SymmetricKeyAlgorithm.Des: s = @"Des"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.SymmetricKeyAlgorithm.TripleDes: s = @"TripleDes"; break;
                // The literal uses a lower-case "k" ("TripleDes3key"), unlike the member name
                // TripleDes3Key.
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.SymmetricKeyAlgorithm.TripleDes3Key: s = @"TripleDes3key"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.SymmetricKeyAlgorithm.DesX: s = @"DesX"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.SymmetricKeyAlgorithm.Aes128: s = @"AES128"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.SymmetricKeyAlgorithm.Aes192: s = @"AES192"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.SymmetricKeyAlgorithm.Aes256: s = @"AES256"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.SymmetricKeyAlgorithm.EkmKey: s = @"EKMKey"; break;
                default: throw CreateInvalidEnumValueException(((System.Int64)(v)).ToString(System.Globalization.CultureInfo.InvariantCulture), "Garvibex.SchemaEngine.Enumerations.SymmetricKeyAlgorithm");
            }
            return s;
        }

        /// <summary>
        /// Maps the asymmetric key algorithm to its text; only None and the three RSA sizes are
        /// accepted, and anything else throws.
        /// </summary>
        private string Write91_AsymmetricKeyAlgorithm(Garvibex.SchemaEngine.Enumerations.SchemaElements.AsymmetricKeyAlgorithm v) {
            string s = null;
            switch (v) {
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.AsymmetricKeyAlgorithm.None: s = @"None"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.AsymmetricKeyAlgorithm.Rsa512Bit: s = @"RSA512Bit"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.AsymmetricKeyAlgorithm.Rsa1024Bit: s = @"RSA1024Bit"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.AsymmetricKeyAlgorithm.Rsa2048Bit: s = @"RSA2048Bit"; break;
                default: throw CreateInvalidEnumValueException(((System.Int64)(v)).ToString(System.Globalization.CultureInfo.InvariantCulture), "Garvibex.SchemaEngine.Enumerations.AsymmetricKeyAlgorithm");
            }
            return s;
        }

        /// <summary>
        /// None and NotEncrypted are separate members, so each writes its own string and the two
        /// stay distinguishable in the output.
        /// </summary>
        private string Write90_PrivateKeyEncryptionType(Garvibex.SchemaEngine.Enumerations.SchemaElements.PrivateKeyEncryptionType v) {
            string s = null;
            switch (v) {
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.PrivateKeyEncryptionType.None: s = @"None"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.PrivateKeyEncryptionType.NotEncrypted: s = @"NotEncrypted"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.PrivateKeyEncryptionType.KeyIsEncryptedByTheMasterKey: s = @"KeyIsEncryptedByTheMasterKey"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.PrivateKeyEncryptionType.KeyIsEncryptedByAUserDefinedPassword: s = @"KeyIsEncryptedByAUserDefinedPassword"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.PrivateKeyEncryptionType.KeyIsEncryptedByServiceMasterKey: s = @"KeyIsEncryptedByServiceMasterKey"; break;
                default: throw CreateInvalidEnumValueException(((System.Int64)(v)).ToString(System.Globalization.CultureInfo.InvariantCulture), "Garvibex.SchemaEngine.Enumerations.PrivateKeyEncryptionType");
            }
            return s;
        }

        /// <summary>
        /// Writes one stop-word record as an element named n in namespace ns; isNullable decides
        /// whether a null record still leaves a trace, and needType decides whether derived
        /// instances are accepted and an xsi:type attribute is added.
        /// </summary>
        private void Write88_SysFullTextStopWord(string n, string ns, Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopWord o, bool isNullable, bool needType) {
            if ((object)o == null) {
                // When o is null and isNullable is true, an empty element marked xsi:nil is
                // written; when isNullable is false, nothing is written at all.
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            // Without needType, only the exact class is allowed, so an instance of a subclass is
            // rejected here rather than written with missing fields.
            if (!needType && o.GetType() != typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextStopWord)) throw CreateUnknownTypeException(o);
            // Opening the element with the object registers it with the base writer, and the
            // matching WriteEndElement(o) at the end releases it, so every exit path after this
            // point must reach that call.
            WriteStartElement(n, ns, o, false, null);
            // The xsi:type value is always the base class name with an empty namespace, whatever
            // the actual runtime type of o.
            if (needType) WriteXsiType(@"SysFullTextStopWord", @"");
            // Stopword is free text, so it goes through the escaping writer; if it is null, the
            // base writer emits no Stopword element.
            WriteElementString(@"Stopword", @"", ((System.String)o.Stopword));
            // Numbers are formatted by XmlConvert, which always uses invariant digits (for example
            // -5 becomes "-5") and never produces markup characters, so the raw, unescaped writer
            // is used.
            WriteElementStringRaw(@"LanguageID", @"", System.Xml.XmlConvert.ToString(((global::System.Int32)o.LanguageID)));
            WriteEndElement(o);
        }

        /// <summary>
        /// Writes a partition scheme destination as two integer child elements, DestinationID
        /// followed by DestinationDataSpaceID, using the same null and type rules as the other
        /// element writers.
        /// </summary>
        private void Write84_SysPartitionSchemeDestination(string n, string ns, Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionSchemeDestination o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionSchemeDestination)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysPartitionSchemeDestination", @"");
            WriteElementStringRaw(@"DestinationID", @"", System.Xml.XmlConvert.ToString(((global::System.Int32)o.DestinationID)));
            WriteElementStringRaw(@"DestinationDataSpaceID", @"", System.Xml.XmlConvert.ToString(((global::System.Int32)o.DestinationDataSpaceID)));
            WriteEndElement(o);
        }

        /// <summary>
        /// Maps the data space type to its text, with one literal for each of the five listed
        /// members, and throws for any other value.
        /// </summary>
        private string Write83_DataSpaceType(Garvibex.SchemaEngine.Enumerations.SchemaElements.DataSpaceType v) {
            string s = null;
            switch (v) {
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DataSpaceType.None: s = @"None"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DataSpaceType.Filegroup: s = @"Filegroup"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DataSpaceType.PartitionScheme: s = @"PartitionScheme"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DataSpaceType.FilestreamDataFilegroup: s = @"FilestreamDataFilegroup"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DataSpaceType.MemoryOptimizedDataFilegroup: s = @"MemoryOptimizedDataFilegroup"; break;
                default: throw CreateInvalidEnumValueException(((System.Int64)(v)).ToString(System.Globalization.CultureInfo.InvariantCulture), "Garvibex.SchemaEngine.Enumerations.DataSpaceType");
            }
            return s;
        }

        /// <summary>
        /// Shares the number 83 with the data space helper; the two are separate overloads, and the
        /// compiler picks between them by the enum type of the argument.
        /// </summary>
        private string Write83_DurabilityType(Garvibex.SchemaEngine.Enumerations.SchemaElements.DurabilityType v) {
            string s = null;
            switch (v) {
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DurabilityType.SchemaAndData: s = @"SchemaAndData"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DurabilityType.SchemaOnly: s = @"SchemaOnly"; break;
                default: throw CreateInvalidEnumValueException(((System.Int64)(v)).ToString(System.Globalization.CultureInfo.InvariantCulture), "Garvibex.SchemaEngine.Enumerations.DurabilityType");
            }
            return s;
        }

        /// <summary>
        /// Writes a partition function boundary: the integer BoundaryID comes first, then the
        /// boundary value itself.
        /// </summary>
        private void Write81_Item(string n, string ns, Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunctionBoundaryValue o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysPartitionFunctionBoundaryValue)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysPartitionFunctionBoundaryValue", @"");
            WriteElementStringRaw(@"BoundaryID", @"", System.Xml.XmlConvert.ToString(((global::System.Int32)o.BoundaryID)));
            // The value is typed as object, so it is passed to Write1_Object with isNullable and
            // needType both false, and that writer decides how its runtime type is written.
            Write1_Object(@"Value", @"", ((global::System.Object)o.Value), false, false);
            WriteEndElement(o);
        }

        /// <summary>
        /// Maps a database permission state to its text; GrantWithGrantOption is written as one
        /// word, just like the member name.
        /// </summary>
        private string Write78_DatabasePermissionState(Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePermissionState v) {
            string s = null;
            switch (v) {
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePermissionState.None: s = @"None"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePermissionState.Deny: s = @"Deny"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePermissionState.Revoke: s = @"Revoke"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePermissionState.Grant: s = @"Grant"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePermissionState.GrantWithGrantOption: s = @"GrantWithGrantOption"; break;
                default: throw CreateInvalidEnumValueException(((System.Int64)(v)).ToString(System.Globalization.CultureInfo.InvariantCulture), "Garvibex.SchemaEngine.Enumerations.DatabasePermissionState");
            }
            return s;
        }

        /// <summary>
        /// Sql is written in upper case as "SQL", while Object and Template keep the casing of
        /// their member names.
        /// </summary>
        private string Write76_PlanGuideScopeType(Garvibex.SchemaEngine.Enumerations.SchemaElements.PlanGuideScopeType v) {
            string s = null;
            switch (v) {
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.PlanGuideScopeType.Object: s = @"Object"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.PlanGuideScopeType.Sql: s = @"SQL"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.PlanGuideScopeType.Template: s = @"Template"; break;
                default: throw CreateInvalidEnumValueException(((System.Int64)(v)).ToString(System.Globalization.CultureInfo.InvariantCulture), "Garvibex.SchemaEngine.Enumerations.PlanGuideScopeType");
            }
            return s;
        }

        /// <summary>
        /// Writes an assembly reference as a single ReferencedAssemblyID integer element inside the
        /// element named n.
        /// </summary>
        private void Write70_SysAssemblyReference(string n, string ns, Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysAssemblyReference)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysAssemblyReference", @"");
            WriteElementStringRaw(@"ReferencedAssemblyID", @"", System.Xml.XmlConvert.ToString(((global::System.Int32)o.ReferencedAssemblyID)));
            WriteEndElement(o);
        }

        /// <summary>
        /// Maps the assembly permission set to one of three literals and throws for any other
        /// value, so a value that is not defined stops the whole write.
        /// </summary>
        private string Write69_AssemblyPermissionSet(Garvibex.SchemaEngine.Enumerations.SchemaElements.AssemblyPermissionSet v) {
            string s = null;
            switch (v) {
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.AssemblyPermissionSet.Safe: s = @"Safe"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.AssemblyPermissionSet.ExternalAccess: s = @"ExternalAccess"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.AssemblyPermissionSet.Unsafe: s = @"Unsafe"; break;
                default: throw CreateInvalidEnumValueException(((System.Int64)(v)).ToString(System.Globalization.CultureInfo.InvariantCulture), "Garvibex.SchemaEngine.Enumerations.AssemblyPermissionSet");
            }
            return s;
        }

        /// <summary>
        /// Writes an index column as six child elements in a fixed order: four integers
        /// (IndexColumnID, ColumnID, KeyOrdinal, PartitionOrdinal) followed by two flags.
        /// </summary>
        private void Write67_SysIndexColumn(string n, string ns, Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysIndexColumn)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysIndexColumn", @"");
            WriteElementStringRaw(@"IndexColumnID", @"", System.Xml.XmlConvert.ToString(((global::System.Int32)o.IndexColumnID)));
            WriteElementStringRaw(@"ColumnID", @"", System.Xml.XmlConvert.ToString(((global::System.Int32)o.ColumnID)));
            WriteElementStringRaw(@"KeyOrdinal", @"", System.Xml.XmlConvert.ToString(((global::System.Int32)o.KeyOrdinal)));
            WriteElementStringRaw(@"PartitionOrdinal", @"", System.Xml.XmlConvert.ToString(((global::System.Int32)o.PartitionOrdinal)));
            // XmlConvert writes booleans as lower-case "true" or "false", the form XML Schema uses
            // for boolean values.
            WriteElementStringRaw(@"IsDescendingKey", @"", System.Xml.XmlConvert.ToString(((global::System.Boolean)o.IsDescendingKey)));
            WriteElementStringRaw(@"IsIncludedColumn", @"", System.Xml.XmlConvert.ToString(((global::System.Boolean)o.IsIncludedColumn)));
            WriteEndElement(o);
        }

        /// <summary>
        /// Unlike the other enum helpers here, this one never throws: an undefined value is written
        /// as its number instead of a name.
        /// </summary>
        private string Write66_DataCompression(Garvibex.SchemaEngine.Enumerations.SchemaElements.DataCompression v) {
            string s = null;
            switch (v) {
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DataCompression.None: s = @"None"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DataCompression.Row: s = @"Row"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DataCompression.Page: s = @"Page"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DataCompression.ColumnStore: s = @"ColumnStore"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DataCompression.ColumnStoreArchive: s = @"ColumnStoreArchive"; break;
                // The value is cast to Int32, then widened to Int64 and converted to text, so for
                // example an undefined value of 7 is written as "7".
                default: s = ((System.Int64)((System.Int32)v)).ToString(); break;
            }
            return s;
        }

        /// <summary>
        /// Writes a statistics column as two integer elements, StatsColumnID followed by ColumnID,
        /// using the same null handling and type check as the index column writer.
        /// </summary>
        private void Write64_SysStatisticsColumn(string n, string ns, Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysStatisticsColumn)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysStatisticsColumn", @"");
            WriteElementStringRaw(@"StatsColumnID", @"", System.Xml.XmlConvert.ToString(((global::System.Int32)o.StatsColumnID)));
            WriteElementStringRaw(@"ColumnID", @"", System.Xml.XmlConvert.ToString(((global::System.Int32)o.ColumnID)));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes one DDL trigger event: its event type as text, followed by the IsFirst and IsLast
        /// flags.
        /// </summary>
        private void Write55_SysDDLTriggerEvent(string n, string ns, Garvibex.SchemaEngine.SchemaElements.Concrete.SysDDLTriggerEvent o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && o.GetType() != typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysDDLTriggerEvent)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType(@"SysDDLTriggerEvent", @"");
            // EventType is cast to DdlTriggerEvent and turned into text by
            // Write48_DDLTriggerEvent; that text then goes through the escaping writer, like the
            // stop word.
            WriteElementString(@"EventType", @"", Write48_DDLTriggerEvent(((Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent)((global::Garvibex.SchemaEngine.Enumerations.SchemaElements.DdlTriggerEvent)(o.EventType)))));
            WriteElementStringRaw(@"IsFirst", @"", System.Xml.XmlConvert.ToString(((global::System.Boolean)o.IsFirst)));
            WriteElementStringRaw(@"IsLast", @"", System.Xml.XmlConvert.ToString(((global::System.Boolean)o.IsLast)));
            // Closes the element opened above and releases o from the base writer's tracking,
            // which keeps the open and close calls paired for each written event.
            WriteEndElement(o);
        }    }
}
