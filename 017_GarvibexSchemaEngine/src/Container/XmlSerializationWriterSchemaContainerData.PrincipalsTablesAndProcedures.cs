/*
 * Writes database schema objects as XML by extending the XmlSerializationWriter base class. The
 * objects are full-text indexes and their columns, database principals, tables, synonyms,
 * defaults, rules and procedures. Each object writer follows one path: handle null, check the
 * runtime type, open the element, and write the ReferencedFullTextIndexes list if present. It then
 * writes each property as a child element in a fixed order and closes the element. Nested objects
 * and enum values go to the other writers here or to Write133_SysEntry. The methods keep no state
 * of their own and work only while the base writer has an output document open.
 */
namespace Garvibex.SchemaEngine.Container {
    using System.Xml.Serialization;
    using System.Collections;
    using System.Xml.Schema;
    using System.Xml;
    using System;
    using Garvibex.SchemaEngine.Enumerations;
    using Garvibex.SchemaEngine.SchemaElements;
    using Garvibex.SchemaEngine.SchemaElements.Concrete;
    
    
    public partial class XmlSerializationWriterSchemaContainerData : System.Xml.Serialization.XmlSerializationWriter {
        
        /// <summary>
        /// Writes one full-text index under element name n in namespace ns. A null o produces an
        /// xsi:nil element when isNullable is true and no output at all when it is false. With
        /// needType false the object must be exactly SysFullTextIndex. With needType true the
        /// element also carries xsi:type so the concrete type is recorded. Child elements appear in
        /// statement order, so moving a line changes the document layout.
        /// </summary>
        private void Write5_SysFullTextIndex(string n, string ns, Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndex o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            // The Type objects are compared by reference, so only an exact match passes. A derived
            // instance that reaches here with needType false throws rather than being written as
            // this type.
            if (!needType && (object)(o.GetType()) != (object)typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndex)) throw CreateUnknownTypeException(o);
            // Passing o lets the base writer track the object while its element is open. The
            // matching WriteEndElement(o) at the end of the method releases it, so the two calls
            // must stay paired on every path that opens the element.
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType("SysFullTextIndex", "");
            // A null list writes no ReferencedFullTextIndexes element at all, while an empty list
            // writes an empty wrapper element, so the output keeps the two cases apart.
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes));
            if (a_0 != null) {
                WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                // The count is read on each pass, so the loop covers exactly the entries present
                // when it runs; with zero entries only the wrapper's start and end are written.
                for (int ia_0 = 0; ia_0 < ((System.Collections.ICollection)a_0).Count; ia_0++) {
                    // Each entry is written with isNullable true, so a null slot in the list
                    // becomes an xsi:nil SysEntry element instead of being dropped, and the number
                    // of child elements equals the list count.
                    Write133_SysEntry("SysEntry", "", ((Garvibex.SchemaEngine.SchemaElements.SysEntry)a_0[ia_0]), true, false);
                }
                WriteEndElement();
            }
            // XmlConvert.ToString formats with invariant rules, e.g. 42L gives "42" and true gives
            // "true". WriteElementStringRaw writes that text without escaping, which works because
            // such text holds no markup characters. ObjectID is a long here while the other IDs
            // are int.
            WriteElementStringRaw("ObjectID", "", System.Xml.XmlConvert.ToString(((long)(o.@ObjectID))));
            WriteElementStringRaw("UniqueIndexID", "", System.Xml.XmlConvert.ToString(((int)(o.@UniqueIndexID))));
            WriteElementStringRaw("FulltextCatalogID", "", System.Xml.XmlConvert.ToString(((int)(o.@FulltextCatalogID))));
            WriteElementStringRaw("IsEnabled", "", System.Xml.XmlConvert.ToString(((bool)(o.@IsEnabled))));
            // Write2_Item turns the enum into text and throws for an undefined value. In that case
            // the elements already written stay in the output and the index element is left open.
            WriteElementString("ChangeTrackingState", "", Write2_Item(((Garvibex.SchemaEngine.Enumerations.SchemaElements.FullTextIndexChangeTrackingState)(o.@ChangeTrackingState))));
            WriteElementStringRaw("StoplistID", "", System.Xml.XmlConvert.ToString(((int)(o.@StoplistID))));
            WriteElementStringRaw("DataSpaceID", "", System.Xml.XmlConvert.ToString(((int)(o.@DataSpaceID))));
            WriteElementStringRaw("PropertyListID", "", System.Xml.XmlConvert.ToString(((int)(o.@PropertyListID))));
            // The columns are written last, after all scalar fields, inside a FullTextIndexColumns
            // wrapper that follows the same null-versus-empty rule as the list above.
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn> a_12 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn>)(o.@FullTextIndexColumns));
            if (a_12 != null) {
                WriteStartElement("FullTextIndexColumns", "", null, false);
                for (int ia_12 = 0; ia_12 < ((System.Collections.ICollection)a_12).Count; ia_12++) {
                    // isNullable true turns a null column into an xsi:nil element, and needType
                    // false means a subclass of SysFullTextIndexColumn throws in the column
                    // writer's type check.
                    Write4_SysFullTextIndexColumn("SysFullTextIndexColumn", "", ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn)a_12[ia_12]), true, false);
                }
                WriteEndElement();
            }
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes one full-text index column as three int child elements: ColumnID, TypeColumnID
        /// and LanguageID, in that order. It uses the same null and exact-type rules as the index
        /// writer and has no lists or nested objects.
        /// </summary>
        private void Write4_SysFullTextIndexColumn(string n, string ns, Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && (object)(o.GetType()) != (object)typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysFullTextIndexColumn)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType("SysFullTextIndexColumn", "");
            WriteElementStringRaw("ColumnID", "", System.Xml.XmlConvert.ToString(((int)(o.@ColumnID))));
            WriteElementStringRaw("TypeColumnID", "", System.Xml.XmlConvert.ToString(((int)(o.@TypeColumnID))));
            WriteElementStringRaw("LanguageID", "", System.Xml.XmlConvert.ToString(((int)(o.@LanguageID))));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Maps a change-tracking state to the text used in the XML, where each of the four named
        /// members maps to its own name, e.g. Manual gives "Manual". Any value matching none of
        /// them throws an invalid-enum exception carrying the number as text, formatted with the
        /// invariant culture.
        /// </summary>
        private string Write2_Item(Garvibex.SchemaEngine.Enumerations.SchemaElements.FullTextIndexChangeTrackingState v) {
            // Every case either assigns s or throws, so the method never returns the initial null.
            string s = null;
            switch (v) {
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.FullTextIndexChangeTrackingState.@None: s = @"None"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.FullTextIndexChangeTrackingState.@Manual: s = @"Manual"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.FullTextIndexChangeTrackingState.@Auto: s = @"Auto"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.FullTextIndexChangeTrackingState.@Off: s = @"Off"; break;
                default: throw CreateInvalidEnumValueException(((long)(v)).ToString(System.Globalization.CultureInfo.InvariantCulture), "Garvibex.SchemaEngine.Enumerations.FullTextIndexChangeTrackingState");
            }
            return s;
        }
        
        /// <summary>
        /// Writes a database role: the shared ReferencedFullTextIndexes list, then Name,
        /// PrincipalID and OwningPrincipalID. Write6_SysDatabasePrincipal also reaches it with
        /// needType true, which skips the exact-type check and adds xsi:type SysDatabaseRole.
        /// </summary>
        private void Write7_SysDatabaseRole(string n, string ns, Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseRole o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && (object)(o.GetType()) != (object)typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseRole)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType("SysDatabaseRole", "");
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes));
            if (a_0 != null) {
                WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                for (int ia_0 = 0; ia_0 < ((System.Collections.ICollection)a_0).Count; ia_0++) {
                    Write133_SysEntry("SysEntry", "", ((Garvibex.SchemaEngine.SchemaElements.SysEntry)a_0[ia_0]), true, false);
                }
                WriteEndElement();
            }
            // WriteElementString escapes its text, unlike the Raw variant used for numbers, so a
            // name holding < or & still yields well-formed XML. A null Name writes no element,
            // while the int IDs below are always written.
            WriteElementString("Name", "", ((string)(o.@Name)));
            // The property is PrincipalId but the element is PrincipalID; the XML name comes from
            // the string literal, not from the property.
            WriteElementStringRaw("PrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.@PrincipalId))));
            WriteElementStringRaw("OwningPrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.@OwningPrincipalID))));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes an application role: after the shared list come Name, PrincipalID,
        /// DefaultSchemaName and DefaultSchemaID. Unlike the database role it has no
        /// OwningPrincipalID element. Write6_SysDatabasePrincipal calls it with needType true when
        /// the runtime type is exactly SysApplicationRole.
        /// </summary>
        private void Write8_SysApplicationRole(string n, string ns, Garvibex.SchemaEngine.SchemaElements.Concrete.SysApplicationRole o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && (object)(o.GetType()) != (object)typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysApplicationRole)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType("SysApplicationRole", "");
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes));
            if (a_0 != null) {
                WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                for (int ia_0 = 0; ia_0 < ((System.Collections.ICollection)a_0).Count; ia_0++) {
                    Write133_SysEntry("SysEntry", "", ((Garvibex.SchemaEngine.SchemaElements.SysEntry)a_0[ia_0]), true, false);
                }
                WriteEndElement();
            }
            WriteElementString("Name", "", ((string)(o.@Name)));
            WriteElementStringRaw("PrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.@PrincipalId))));
            // A null DefaultSchemaName omits its element, but DefaultSchemaID is an int and is
            // always written, so the ID can appear without a matching name.
            WriteElementString("DefaultSchemaName", "", ((string)(o.@DefaultSchemaName)));
            WriteElementStringRaw("DefaultSchemaID", "", System.Xml.XmlConvert.ToString(((int)(o.@DefaultSchemaID))));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a database user, the widest of the principal writers. After the shared list it
        /// writes name and ID, the principal type as text, the default schema name and ID, and the
        /// fixed-role flag. It ends with the login, asymmetric key and certificate names. When
        /// Write6_SysDatabasePrincipal calls it with needType true, the exact-type check is skipped
        /// and xsi:type SysDatabaseUser is written instead.
        /// </summary>
        private void Write58_SysDatabaseUser(string n, string ns, Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseUser o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && (object)(o.GetType()) != (object)typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseUser)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType("SysDatabaseUser", "");
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes));
            if (a_0 != null) {
                WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                for (int ia_0 = 0; ia_0 < ((System.Collections.ICollection)a_0).Count; ia_0++) {
                    Write133_SysEntry("SysEntry", "", ((Garvibex.SchemaEngine.SchemaElements.SysEntry)a_0[ia_0]), true, false);
                }
                WriteEndElement();
            }
            WriteElementString("Name", "", ((string)(o.@Name)));
            WriteElementStringRaw("PrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.@PrincipalId))));
            // Write57_DatabasePrincipalType supplies the text and throws for an undefined value,
            // so Type is always written as a member name and never as a number.
            WriteElementString("Type", "", Write57_DatabasePrincipalType(((Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePrincipalType)(o.@Type))));
            WriteElementString("DefaultSchemaName", "", ((string)(o.@DefaultSchemaName)));
            WriteElementStringRaw("DefaultSchemaID", "", System.Xml.XmlConvert.ToString(((int)(o.@DefaultSchemaID))));
            WriteElementStringRaw("IsFixedRole", "", System.Xml.XmlConvert.ToString(((bool)(o.@IsFixedRole))));
            // The three trailing names are strings, so each is left out when null. A user may
            // therefore carry any subset of LoginName, AsymmetricKeyName and CertificateName in
            // the output.
            WriteElementString("LoginName", "", ((string)(o.@LoginName)));
            WriteElementString("AsymmetricKeyName", "", ((string)(o.@AsymmetricKeyName)));
            WriteElementString("CertificateName", "", ((string)(o.@CertificateName)));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Maps a principal type to its XML text. Most members map to their own names, but SqlUser
        /// becomes "SQLUser", so the text can't be produced by calling ToString on the member. Any
        /// value matching none of the eight members throws with the number written as invariant
        /// text.
        /// </summary>
        private string Write57_DatabasePrincipalType(Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePrincipalType v) {
            string s = null;
            switch (v) {
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePrincipalType.@None: s = @"None"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePrincipalType.@SqlUser: s = @"SQLUser"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePrincipalType.@WindowsUser: s = @"WindowsUser"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePrincipalType.@WindowsGroup: s = @"WindowsGroup"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePrincipalType.@ApplicationRole: s = @"ApplicationRole"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePrincipalType.@DatabaseRole: s = @"DatabaseRole"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePrincipalType.@UserMappedToACertificate: s = @"UserMappedToACertificate"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.DatabasePrincipalType.@UserMappedToAnAsymmetricKey: s = @"UserMappedToAnAsymmetricKey"; break;
                default: throw CreateInvalidEnumValueException(((long)(v)).ToString(System.Globalization.CultureInfo.InvariantCulture), "Garvibex.SchemaEngine.Enumerations.DatabasePrincipalType");
            }
            return s;
        }
        
        /// <summary>
        /// Writes a principal held through its base type by choosing the writer for its runtime
        /// type. With needType false it compares the exact type. SysDatabaseUser,
        /// SysApplicationRole and SysDatabaseRole each go to their own writer under the same n and
        /// ns, with isNullable passed through unchanged. Any other subclass throws.
        /// </summary>
        private void Write6_SysDatabasePrincipal(string n, string ns, Garvibex.SchemaEngine.SchemaElements.SysDatabasePrincipal o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType) {
                System.Type t = o.GetType();
                if ((object)(t) == (object)typeof(Garvibex.SchemaEngine.SchemaElements.SysDatabasePrincipal)) {
                }
                else 
                if ((object)(t) == (object)typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseUser)) {
                    // needType true makes the user writer add xsi:type SysDatabaseUser, so the
                    // element name n alone doesn't have to tell which principal kind was written.
                    Write58_SysDatabaseUser(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseUser)o), isNullable, true);
                    return;
                }
                else 
                if ((object)(t) == (object)typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysApplicationRole)) {
                    // The same hand-off as for users: the cast is safe because the type was just
                    // matched exactly, and the return keeps control from falling through to later
                    // branches.
                    Write8_SysApplicationRole(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysApplicationRole)o), isNullable, true);
                    return;
                }
                else 
                if ((object)(t) == (object)typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseRole)) {
                    Write7_SysDatabaseRole(n, ns, ((Garvibex.SchemaEngine.SchemaElements.Concrete.SysDatabaseRole)o), isNullable, true);
                    return;
                }
                else {
                    // Any runtime type other than the base type and the three concrete principals
                    // ends here. A new principal subclass therefore needs its own branch above
                    // before it can be written.
                    throw CreateUnknownTypeException(o);
                }
            }
        }
        
        /// <summary>
        /// Writes a table in a fixed order. After the shared list come the identity fields (name,
        /// object, principal, schema and parent IDs), then the storage IDs and flags. Durability,
        /// the temporal and period settings and the remote data archive settings follow. Three enum
        /// properties go through mapping methods that throw on an undefined value.
        /// </summary>
        private void Write10_SysTable(string n, string ns, Garvibex.SchemaEngine.SchemaElements.Concrete.SysTable o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && (object)(o.GetType()) != (object)typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysTable)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType("SysTable", "");
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes));
            if (a_0 != null) {
                WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                for (int ia_0 = 0; ia_0 < ((System.Collections.ICollection)a_0).Count; ia_0++) {
                    Write133_SysEntry("SysEntry", "", ((Garvibex.SchemaEngine.SchemaElements.SysEntry)a_0[ia_0]), true, false);
                }
                WriteEndElement();
            }
            WriteElementString("Name", "", ((string)(o.@Name)));
            // ObjectID and HistoryTableId come from long values, while ParentObjectID and the
            // other IDs are int. Both use the same decimal text, e.g. 1234 gives "1234" either
            // way.
            WriteElementStringRaw("ObjectID", "", System.Xml.XmlConvert.ToString(((long)(o.@ObjectId))));
            WriteElementStringRaw("PrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.@PrincipalId))));
            WriteElementStringRaw("SchemaID", "", System.Xml.XmlConvert.ToString(((int)(o.@SchemaId))));
            WriteElementStringRaw("ParentObjectID", "", System.Xml.XmlConvert.ToString(((int)(o.@ParentObjectID))));
            WriteElementStringRaw("LobDataSpaceID", "", System.Xml.XmlConvert.ToString(((int)(o.@LobDataSpaceID))));
            WriteElementStringRaw("FilestreamDataSpaceID", "", System.Xml.XmlConvert.ToString(((int)(o.@FilestreamDataSpaceID))));
            WriteElementStringRaw("UsesAnsiNulls", "", System.Xml.XmlConvert.ToString(((bool)(o.@UsesAnsiNulls))));
            WriteElementStringRaw("IsUserTable", "", System.Xml.XmlConvert.ToString(((bool)(o.@IsUserTable))));
            WriteElementStringRaw("IsMemoryOptimized", "", System.Xml.XmlConvert.ToString(((bool)(o.@IsMemoryOptimized))));
            // Durability is written for every table whatever IsMemoryOptimized holds, because an
            // enum value is never null and so never omitted.
            WriteElementString("Durability", "", Write83_DurabilityType(((Garvibex.SchemaEngine.Enumerations.SchemaElements.DurabilityType)(o.@Durability))));
            WriteElementStringRaw("IsRemoteDataArchiveEnabled", "", System.Xml.XmlConvert.ToString(((bool)(o.@IsRemoteDataArchiveEnabled))));
            WriteElementStringRaw("HistoryTableId", "", System.Xml.XmlConvert.ToString(((long)(o.@HistoryTableId))));
            // TemporalType and PeriodType are written independently. Nothing here ties
            // SystemVersionedTemporalTable to SystemTimePeriod or to a particular HistoryTableId,
            // so the object's values are written as they stand.
            WriteElementString("TemporalType", "", Write32_TemporalType(((Garvibex.SchemaEngine.Enumerations.SchemaElements.TemporalType)(o.@TemporalType))));
            WriteElementString("PeriodName", "", ((string)(o.@PeriodName)));
            WriteElementString("PeriodType", "", Write33_PeriodType(((Garvibex.SchemaEngine.Enumerations.SchemaElements.PeriodType)(o.@PeriodType))));
            WriteElementStringRaw("PeriodStartColumnId", "", System.Xml.XmlConvert.ToString(((int)(o.@PeriodStartColumnId))));
            WriteElementStringRaw("PeriodEndColumnId", "", System.Xml.XmlConvert.ToString(((int)(o.@PeriodEndColumnId))));
            WriteElementStringRaw("RemoteDatabaseId", "", System.Xml.XmlConvert.ToString(((int)(o.@RemoteDatabaseId))));
            // The two remote-archive strings are omitted when null, while RemoteDatabaseId and
            // IsRemoteDataArchiveEnabled are always written.
            WriteElementString("RemoteTableName", "", ((string)(o.@RemoteTableName)));
            WriteElementString("RemoteDataArchiveFilterPredicate", "", ((string)(o.@RemoteDataArchiveFilterPredicate)));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Maps a period type to "None" or "SystemTimePeriod". Any other value throws an
        /// invalid-enum exception whose number is formatted with the invariant culture, so a
        /// negative value always shows the ASCII minus sign.
        /// </summary>
        private string Write33_PeriodType(Garvibex.SchemaEngine.Enumerations.SchemaElements.PeriodType v) {
            string s = null;
            switch (v) {
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.PeriodType.@None: s = @"None"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.PeriodType.@SystemTimePeriod: s = @"SystemTimePeriod"; break;
                default: throw CreateInvalidEnumValueException(((long)(v)).ToString(System.Globalization.CultureInfo.InvariantCulture), "Garvibex.SchemaEngine.Enumerations.SchemaElements.PeriodType");
            }
            return s;
        }
        
        /// <summary>
        /// Maps a temporal type to one of three names: "None", "HistoryTable" or
        /// "SystemVersionedTemporalTable". Any other value throws the same kind of invalid-enum
        /// exception as the other mappers, which stops the table write partway.
        /// </summary>
        private string Write32_TemporalType(Garvibex.SchemaEngine.Enumerations.SchemaElements.TemporalType v) {
            string s = null;
            switch (v) {
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.TemporalType.@None: s = @"None"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.TemporalType.@HistoryTable: s = @"HistoryTable"; break;
                case Garvibex.SchemaEngine.Enumerations.SchemaElements.TemporalType.@SystemVersionedTemporalTable: s = @"SystemVersionedTemporalTable"; break;
                default: throw CreateInvalidEnumValueException(((long)(v)).ToString(System.Globalization.CultureInfo.InvariantCulture), "Garvibex.SchemaEngine.Enumerations.SchemaElements.TemporalType");
            }
            return s;
        }
        
        /// <summary>
        /// Writes a synonym: the shared list, then Name, ObjectID, PrincipalID, SchemaID and
        /// BaseObjectName. BaseObjectName is a string and is omitted when null, while the numeric
        /// IDs are always present.
        /// </summary>
        private void Write17_SysSynonym(string n, string ns, Garvibex.SchemaEngine.SchemaElements.Concrete.SysSynonym o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && (object)(o.GetType()) != (object)typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysSynonym)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType("SysSynonym", "");
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes));
            if (a_0 != null) {
                WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                for (int ia_0 = 0; ia_0 < ((System.Collections.ICollection)a_0).Count; ia_0++) {
                    Write133_SysEntry("SysEntry", "", ((Garvibex.SchemaEngine.SchemaElements.SysEntry)a_0[ia_0]), true, false);
                }
                WriteEndElement();
            }
            WriteElementString("Name", "", ((string)(o.@Name)));
            WriteElementStringRaw("ObjectID", "", System.Xml.XmlConvert.ToString(((long)(o.@ObjectId))));
            WriteElementStringRaw("PrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.@PrincipalId))));
            WriteElementStringRaw("SchemaID", "", System.Xml.XmlConvert.ToString(((int)(o.@SchemaId))));
            WriteElementString("BaseObjectName", "", ((string)(o.@BaseObjectName)));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a default object. After the identity fields it writes the Definition text and
        /// five flags, ending with IsUserDefault. The rule writer repeats this layout with
        /// IsUserRule as the last flag, so a change to the shared fields must be made in both.
        /// </summary>
        private void Write19_SysDefault(string n, string ns, Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefault o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && (object)(o.GetType()) != (object)typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysDefault)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType("SysDefault", "");
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes));
            if (a_0 != null) {
                WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                for (int ia_0 = 0; ia_0 < ((System.Collections.ICollection)a_0).Count; ia_0++) {
                    Write133_SysEntry("SysEntry", "", ((Garvibex.SchemaEngine.SchemaElements.SysEntry)a_0[ia_0]), true, false);
                }
                WriteEndElement();
            }
            WriteElementString("Name", "", ((string)(o.@Name)));
            WriteElementStringRaw("ObjectID", "", System.Xml.XmlConvert.ToString(((long)(o.@ObjectId))));
            WriteElementStringRaw("PrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.@PrincipalId))));
            WriteElementStringRaw("SchemaID", "", System.Xml.XmlConvert.ToString(((int)(o.@SchemaId))));
            // Definition goes through WriteElementString, so definition text with < or & is
            // escaped and stays well-formed. A null Definition omits the element.
            WriteElementString("Definition", "", ((string)(o.@Definition)));
            // Flags are written raw as "true" or "false", the text XmlConvert gives for a bool.
            WriteElementStringRaw("UsesAnsiNulls", "", System.Xml.XmlConvert.ToString(((bool)(o.@UsesAnsiNulls))));
            WriteElementStringRaw("UsesQuotedIdentifier", "", System.Xml.XmlConvert.ToString(((bool)(o.@UsesQuotedIdentifier))));
            WriteElementStringRaw("IsSchemaBound", "", System.Xml.XmlConvert.ToString(((bool)(o.@IsSchemaBound))));
            WriteElementStringRaw("ContainsFullTextIndexReference", "", System.Xml.XmlConvert.ToString(((bool)(o.@ContainsFullTextIndexReference))));
            WriteElementStringRaw("IsUserDefault", "", System.Xml.XmlConvert.ToString(((bool)(o.@IsUserDefault))));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a rule with the same elements in the same order as a default, except that the
        /// last flag is IsUserRule. Null and type handling are the same as in every other writer
        /// here.
        /// </summary>
        private void Write20_SysRule(string n, string ns, Garvibex.SchemaEngine.SchemaElements.Concrete.SysRule o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && (object)(o.GetType()) != (object)typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysRule)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType("SysRule", "");
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes));
            if (a_0 != null) {
                WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                for (int ia_0 = 0; ia_0 < ((System.Collections.ICollection)a_0).Count; ia_0++) {
                    Write133_SysEntry("SysEntry", "", ((Garvibex.SchemaEngine.SchemaElements.SysEntry)a_0[ia_0]), true, false);
                }
                WriteEndElement();
            }
            WriteElementString("Name", "", ((string)(o.@Name)));
            WriteElementStringRaw("ObjectID", "", System.Xml.XmlConvert.ToString(((long)(o.@ObjectId))));
            WriteElementStringRaw("PrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.@PrincipalId))));
            WriteElementStringRaw("SchemaID", "", System.Xml.XmlConvert.ToString(((int)(o.@SchemaId))));
            WriteElementString("Definition", "", ((string)(o.@Definition)));
            WriteElementStringRaw("UsesAnsiNulls", "", System.Xml.XmlConvert.ToString(((bool)(o.@UsesAnsiNulls))));
            WriteElementStringRaw("UsesQuotedIdentifier", "", System.Xml.XmlConvert.ToString(((bool)(o.@UsesQuotedIdentifier))));
            WriteElementStringRaw("IsSchemaBound", "", System.Xml.XmlConvert.ToString(((bool)(o.@IsSchemaBound))));
            WriteElementStringRaw("ContainsFullTextIndexReference", "", System.Xml.XmlConvert.ToString(((bool)(o.@ContainsFullTextIndexReference))));
            WriteElementStringRaw("IsUserRule", "", System.Xml.XmlConvert.ToString(((bool)(o.@IsUserRule))));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a stored procedure: identity fields, Definition and the four flags shared with
        /// defaults and rules. It then writes IsRecompiled, NullOnNullInput, ExecuteAsPrincipalID,
        /// IsUserProcedure and UsesNativeCompilation. The replication filter procedure writer below
        /// repeats this list without UsesNativeCompilation.
        /// </summary>
        private void Write33_SysStoredProcedure(string n, string ns, Garvibex.SchemaEngine.SchemaElements.Concrete.SysStoredProcedure o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && (object)(o.GetType()) != (object)typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysStoredProcedure)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType("SysStoredProcedure", "");
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes));
            if (a_0 != null) {
                WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                for (int ia_0 = 0; ia_0 < ((System.Collections.ICollection)a_0).Count; ia_0++) {
                    Write133_SysEntry("SysEntry", "", ((Garvibex.SchemaEngine.SchemaElements.SysEntry)a_0[ia_0]), true, false);
                }
                WriteEndElement();
            }
            WriteElementString("Name", "", ((string)(o.@Name)));
            WriteElementStringRaw("ObjectID", "", System.Xml.XmlConvert.ToString(((long)(o.@ObjectId))));
            WriteElementStringRaw("PrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.@PrincipalId))));
            WriteElementStringRaw("SchemaID", "", System.Xml.XmlConvert.ToString(((int)(o.@SchemaId))));
            WriteElementString("Definition", "", ((string)(o.@Definition)));
            WriteElementStringRaw("UsesAnsiNulls", "", System.Xml.XmlConvert.ToString(((bool)(o.@UsesAnsiNulls))));
            WriteElementStringRaw("UsesQuotedIdentifier", "", System.Xml.XmlConvert.ToString(((bool)(o.@UsesQuotedIdentifier))));
            WriteElementStringRaw("IsSchemaBound", "", System.Xml.XmlConvert.ToString(((bool)(o.@IsSchemaBound))));
            WriteElementStringRaw("ContainsFullTextIndexReference", "", System.Xml.XmlConvert.ToString(((bool)(o.@ContainsFullTextIndexReference))));
            WriteElementStringRaw("IsRecompiled", "", System.Xml.XmlConvert.ToString(((bool)(o.@IsRecompiled))));
            WriteElementStringRaw("NullOnNullInput", "", System.Xml.XmlConvert.ToString(((bool)(o.@NullOnNullInput))));
            // ExecuteAsPrincipalID is an int and is always written, so the element appears even
            // when the procedure has no separate execution principal set in the object.
            WriteElementStringRaw("ExecuteAsPrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.@ExecuteAsPrincipalID))));
            WriteElementStringRaw("IsUserProcedure", "", System.Xml.XmlConvert.ToString(((bool)(o.@IsUserProcedure))));
            WriteElementStringRaw("UsesNativeCompilation", "", System.Xml.XmlConvert.ToString(((bool)(o.@UsesNativeCompilation))));
            WriteEndElement(o);
        }
        
        /// <summary>
        /// Writes a replication filter procedure with the stored-procedure layout up to
        /// IsUserProcedure, with no UsesNativeCompilation element. The exact-type check means a
        /// SysReplicationFilterProcedure instance can't be written through the stored-procedure
        /// writer with needType false.
        /// </summary>
        private void Write36_SysReplicationFilterProcedure(string n, string ns, Garvibex.SchemaEngine.SchemaElements.Concrete.SysReplicationFilterProcedure o, bool isNullable, bool needType) {
            if ((object)o == null) {
                if (isNullable) WriteNullTagLiteral(n, ns);
                return;
            }
            if (!needType && (object)(o.GetType()) != (object)typeof(Garvibex.SchemaEngine.SchemaElements.Concrete.SysReplicationFilterProcedure)) throw CreateUnknownTypeException(o);
            WriteStartElement(n, ns, o, false, null);
            if (needType) WriteXsiType("SysReplicationFilterProcedure", "");
            System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry> a_0 = ((System.Collections.Generic.List<Garvibex.SchemaEngine.SchemaElements.SysEntry>)(o.@ReferencedFullTextIndexes));
            if (a_0 != null) {
                WriteStartElement("ReferencedFullTextIndexes", "", null, false);
                for (int ia_0 = 0; ia_0 < ((System.Collections.ICollection)a_0).Count; ia_0++) {
                    Write133_SysEntry("SysEntry", "", ((Garvibex.SchemaEngine.SchemaElements.SysEntry)a_0[ia_0]), true, false);
                }
                WriteEndElement();
            }
            WriteElementString("Name", "", ((string)(o.@Name)));
            WriteElementStringRaw("ObjectID", "", System.Xml.XmlConvert.ToString(((long)(o.@ObjectId))));
            WriteElementStringRaw("PrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.@PrincipalId))));
            WriteElementStringRaw("SchemaID", "", System.Xml.XmlConvert.ToString(((int)(o.@SchemaId))));
            WriteElementString("Definition", "", ((string)(o.@Definition)));
            WriteElementStringRaw("UsesAnsiNulls", "", System.Xml.XmlConvert.ToString(((bool)(o.@UsesAnsiNulls))));
            WriteElementStringRaw("UsesQuotedIdentifier", "", System.Xml.XmlConvert.ToString(((bool)(o.@UsesQuotedIdentifier))));
            WriteElementStringRaw("IsSchemaBound", "", System.Xml.XmlConvert.ToString(((bool)(o.@IsSchemaBound))));
            WriteElementStringRaw("ContainsFullTextIndexReference", "", System.Xml.XmlConvert.ToString(((bool)(o.@ContainsFullTextIndexReference))));
            WriteElementStringRaw("IsRecompiled", "", System.Xml.XmlConvert.ToString(((bool)(o.@IsRecompiled))));
            WriteElementStringRaw("NullOnNullInput", "", System.Xml.XmlConvert.ToString(((bool)(o.@NullOnNullInput))));
            WriteElementStringRaw("ExecuteAsPrincipalID", "", System.Xml.XmlConvert.ToString(((int)(o.@ExecuteAsPrincipalID))));
            WriteElementStringRaw("IsUserProcedure", "", System.Xml.XmlConvert.ToString(((bool)(o.@IsUserProcedure))));
            WriteEndElement(o);
        }
    }
}
