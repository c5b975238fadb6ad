#region Using Directives

using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Schema;
using Microsoft.SqlServer.Dts.Pipeline;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using ZENMEFEN.TaskFactory;
using SSISUtility;
using System.Linq;
#endregion

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    public partial class DimensionMergeSCDConfiguration
    {
        public partial class InputColumnDefinition : IXmlSerializable
        {
            /// <summary>
            /// Produces a byte form of this column's value from the buffer row, so values from
            /// different inputs can be compared byte for byte. The type switch always uses the
            /// existing dimension column's data type, whichever input is read, so every input's
            /// column is assumed to carry that same type.
            /// </summary>
            public byte[] ToByteArray(PipelineBuffer buffer, Input_Type inputType)
            {
                try
                {
                    int bufferColumnIndex = -1;
                    // Picks the buffer column for the requested input. An Input_Type outside the
                    // three handled cases throws, and that exception is then rewrapped by the
                    // catch below.
                    switch (inputType)
                    {
                        
                        case Input_Type.Existing_Dimension:
                            bufferColumnIndex = ExistingDimensionBufferIndex; break;
                        case Input_Type.Source_System:
                            bufferColumnIndex = SourceSystemBufferIndex; break;
                        case Input_Type.Special_Members:
                            bufferColumnIndex = SpecialMembersBufferIndex; break;
                        default:
                            throw new ArgumentException("Unknown input type", "inputType");
                    }
                    switch (_existingDimensionInfo.DataType)
                    {
                        case DataType.DT_BYTES:
                            return buffer.GetBytes(bufferColumnIndex);
                        case DataType.DT_DBDATE:
                            // Date types are reduced to their Ticks, so two equal dates give equal
                            // bytes even when they come from different inputs.
                            return ByteArray.ToArray(buffer.GetDate(bufferColumnIndex).Ticks);
                        case DataType.DT_DATE:
                        case DataType.DT_DBTIME:
                        case DataType.DT_DBTIMESTAMP:
                            return ByteArray.ToArray(buffer.GetDateTime(bufferColumnIndex).Ticks);
                        case DataType.DT_DBTIMESTAMPOFFSET:
                            return ByteArray.ToArray(buffer.GetDateTimeOffset(bufferColumnIndex).Ticks);
                        case DataType.DT_NUMERIC:
                        case DataType.DT_DECIMAL:
                        case DataType.DT_CY:
                            return ByteArray.ToArray(buffer.GetDecimal(bufferColumnIndex));
                        case DataType.DT_GUID:
                            // GUIDs are compared by their string text encoded as UTF-16, not by
                            // their raw 16 bytes.
                            return Encoding.Unicode.GetBytes(buffer.GetGuid(bufferColumnIndex).ToString());
                        case DataType.DT_BOOL:
                            // A boolean takes one byte: 1 for true and 0 for false.
                            return new byte[] { (buffer.GetBoolean(bufferColumnIndex) ? (byte)1 : (byte)0) };
                        case DataType.DT_I1:
                            // The signed byte is cast to keep its bit pattern, so -1 becomes 0xFF.
                            return new byte[] { (byte)buffer.GetSByte(bufferColumnIndex) };
                        case DataType.DT_UI1:
                            return new byte[] { buffer.GetByte(bufferColumnIndex) };
                        case DataType.DT_I2:
                            return ByteArray.ToArray(buffer.GetInt16(bufferColumnIndex));
                        case DataType.DT_UI2:
                            return ByteArray.ToArray(buffer.GetUInt16(bufferColumnIndex));
                        case DataType.DT_I4:
                            return ByteArray.ToArray(buffer.GetInt32(bufferColumnIndex));
                        case DataType.DT_UI4:
                            return ByteArray.ToArray(buffer.GetUInt32(bufferColumnIndex));
                        case DataType.DT_UI8:
                        case DataType.DT_FILETIME:
                            return ByteArray.ToArray(buffer.GetUInt64(bufferColumnIndex));
                        case DataType.DT_I8:
                            return ByteArray.ToArray(buffer.GetInt64(bufferColumnIndex));
                        case DataType.DT_R4:
                            // A single is widened to double first, so DT_R4 and DT_R8 columns go
                            // through the same double-to-bytes path.
                            return ByteArray.ToArray((double)buffer.GetSingle(bufferColumnIndex));
                        case DataType.DT_R8:
                            return ByteArray.ToArray(buffer.GetDouble(bufferColumnIndex));
                        case DataType.DT_STR:
                        case DataType.DT_WSTR:
                            string bufferValue = buffer.GetString(bufferColumnIndex);

                            // Case folding and trimming are applied before encoding, so "abc " and
                            // "ABC" give the same bytes when both options are on. Uppercasing uses
                            // the configured culture, so the result can differ between cultures
                            // for some letters.
                            if (_stringComparisonIgnoresCase)
                                bufferValue = bufferValue.ToUpper(this.StringComparisonCultureInfo);
                            if (this.StringComparisonIgnoresLeadingAndTrailingSpaces)
                                bufferValue = bufferValue.Trim();

                            return Encoding.Unicode.GetBytes(bufferValue);
                    }
                }
                catch (Exception ex)
                {
                    // Any failure, including a null column value or a getter that does not match
                    // the column's type, comes back as an ArgumentException on "buffer" with the
                    // original exception kept as the inner exception.
                    throw new ArgumentException("Unable to convert buffer data to byte stream", "buffer", ex);
                }
                // Reached only for data types that no case above handles; such columns give an
                // empty array, so they compare as equal across all rows.
                return new byte[0];
            }

            /// <summary>
            /// Returns the same normalised value as ToByteArray, but as a boxed object. Dates come
            /// back as long Ticks, GUIDs as strings, and strings already case-folded and trimmed by
            /// the same rules, so values from both methods agree on equality.
            /// </summary>
            public object GetValue(PipelineBuffer buffer, Input_Type inputType)
            {
                try
                {
                    int bufferColumnIndex = -1;
                    switch (inputType)
                    {
                        case Input_Type.Existing_Dimension:
                            bufferColumnIndex = ExistingDimensionBufferIndex; break;
                        case Input_Type.Source_System:
                            bufferColumnIndex = SourceSystemBufferIndex; break;
                        case Input_Type.Special_Members:
                            bufferColumnIndex = SpecialMembersBufferIndex; break;
                        default:
                            throw new ArgumentException("Unknown input type", "inputType");
                    }
                    switch (_existingDimensionInfo.DataType)
                    {
                        case DataType.DT_BYTES:
                            return buffer.GetBytes(bufferColumnIndex);
                        case DataType.DT_DBDATE:
                            return buffer.GetDate(bufferColumnIndex).Ticks;
                        case DataType.DT_DATE:
                        case DataType.DT_DBTIME:
                        case DataType.DT_DBTIMESTAMP:
                            return buffer.GetDateTime(bufferColumnIndex).Ticks;
                        case DataType.DT_DBTIMESTAMPOFFSET:
                            return buffer.GetDateTimeOffset(bufferColumnIndex).Ticks;
                        case DataType.DT_NUMERIC:
                        case DataType.DT_DECIMAL:
                        case DataType.DT_CY:
                            return buffer.GetDecimal(bufferColumnIndex);
                        case DataType.DT_GUID:
                            return buffer.GetGuid(bufferColumnIndex).ToString();
                        case DataType.DT_BOOL:
                            return buffer.GetBoolean(bufferColumnIndex);
                        case DataType.DT_I1:
                            return buffer.GetSByte(bufferColumnIndex);
                        case DataType.DT_UI1:
                            return buffer.GetByte(bufferColumnIndex);
                        case DataType.DT_I2:
                            return buffer.GetInt16(bufferColumnIndex);
                        case DataType.DT_UI2:
                            return buffer.GetUInt16(bufferColumnIndex);
                        case DataType.DT_I4:
                            return buffer.GetInt32(bufferColumnIndex);
                        case DataType.DT_UI4:
                            return buffer.GetUInt32(bufferColumnIndex);
                        case DataType.DT_UI8:
                        case DataType.DT_FILETIME:
                            return buffer.GetUInt64(bufferColumnIndex);
                        case DataType.DT_I8:
                            return buffer.GetInt64(bufferColumnIndex);
                        case DataType.DT_R4:
                            // Unlike ToByteArray, a DT_R4 value is returned as a float here and is
                            // not widened to double.
                            return buffer.GetSingle(bufferColumnIndex);
                        case DataType.DT_R8:
                            return buffer.GetDouble(bufferColumnIndex);
                        case DataType.DT_STR:
                        case DataType.DT_WSTR:
                            string value = buffer.GetString(bufferColumnIndex);

                            if (_stringComparisonIgnoresCase)
                                value = value.ToUpper(this.StringComparisonCultureInfo);
                            if (this.StringComparisonIgnoresLeadingAndTrailingSpaces)
                                value = value.Trim();

                            return value;
                    }
                }
                catch (Exception ex)
                {
                    // The message text is shared with ToByteArray even though this method returns
                    // values, not bytes.
                    throw new ArgumentException("Unable to convert buffer data to byte stream", "buffer", ex);
                }
                // Unhandled data types give null rather than an empty array.
                return null;
            }


            public override string ToString()
            {
                // Gives a label of the form "Name (LineageID) ColumnType", for example
                // "CustomerKey (42) ..." when the lineage ID is 42.
                return _existingDimensionInfo.Name + " (" + _existingDimensionInfo.LineageID.ToString() + ") " + _scdColumnType.ToString();
            }
            #region IXmlSerializable Members

            /// <summary>
            /// Returns null, as IXmlSerializable implementations normally do; no schema is offered.
            /// </summary>
            public XmlSchema GetSchema()
            {
                return null;
            }

            /// <summary>
            /// Reads the older layout, in which all properties sit inside one element named after
            /// this class. Each property is looked up by name inside that element, and a missing
            /// one falls back to the default given here.
            /// </summary>
            public void LoadFromXmlForUpgrade(XmlReader reader)
            {
                using (XmlReader subtree = reader.ReadSubtree())
                {
                    // The loop runs until the subtree reader hits end of file, so every element
                    // with this class's name found in the subtree is loaded again and the last one
                    // wins.
                    while (subtree.ReadState != ReadState.EndOfFile)
                    {
                        subtree.Read();
                        if (subtree.MoveToContent() == XmlNodeType.Element && subtree.LocalName == this.GetType().Name)
                        {
                            _existingDimensionSortKeyPosition = CustomProperty.DeserializeProperty(subtree, "SortKeyPosition", 0);
                            _sourceSystemColumnName = CustomProperty.DeserializeProperty(subtree, "SourceSystemColumnName", (string)null, true);
                            _specialMembersColumnName = CustomProperty.DeserializeProperty(subtree, "SpecialMembersColumnName", (string)null, true);
                            _sourceSystemLineageID = CustomProperty.DeserializeProperty(subtree, "SourceSystemLineageID", -1);
                            _specialMembersLineageID = CustomProperty.DeserializeProperty(subtree, "SpecialMembersLineageID", -1);
                            _scdColumnType = SCDColumnType.GetItem(CustomProperty.DeserializeProperty(subtree, "SCDColumnType", SCDColumnType.NotUsed.Value));
                            _allowNulls = CustomProperty.DeserializeProperty(subtree, "AllowNulls", false);
                            // A culture ID of 0 is the default used when the property is missing.
                            _stringComparisonCultureID = CustomProperty.DeserializeProperty(subtree, "StringComparisonCultureID", 0);
                            _stringComparisonIgnoresCase = CustomProperty.DeserializeProperty(subtree, "StringComparisonIgnoresCase", true);
                            _stringComparisonIgnoresLeadingAndTrailingSpaces = CustomProperty.DeserializeProperty(subtree, "StringComparisonIgnoresLeadingAndTrailingSpaces", true);
                            _auditValueVariable = CustomProperty.DeserializeProperty(subtree, "AuditValueVariable", (string)null, true);
                            _auditValueUnspecifiedString = CustomProperty.DeserializeProperty(subtree, "AuditValueUnspecifiedString", (string)null, true);
                            _auditValueUnspecifiedInteger = CustomProperty.DeserializeProperty(subtree, "AuditValueUnspecifiedInteger", 0M);
                            _auditValueUnspecifiedDateTime = CustomProperty.DeserializeProperty(subtree, "AuditValueUnspecifiedDateTime", DateTime.MinValue);

                            XmlSerializer serial = new XmlSerializer(typeof(ColumnInformation));
                            // ColumnInformation is read last, after the simple properties, so the
                            // reader has to be positioned on that descendant before the
                            // XmlSerializer is called.
                            subtree.ReadToDescendant("ColumnInformation");
                            _existingDimensionInfo = (ColumnInformation)serial.Deserialize(subtree);
                        }
                    }
                }
                // Moves the outer reader past the element that ReadSubtree consumed, so the caller
                // continues at the next sibling.
                reader.Read();
            }

            /// <summary>
            /// Reads the current layout, in which each property is its own child element. Defaults
            /// are set first because elements left out by WriteXml are simply absent. Sort key
            /// position, column names, lineage IDs and culture ID are not reset, so they keep
            /// whatever values they had before this call when their elements are missing.
            /// </summary>
            public void ReadXml(XmlReader reader)
            {
                _scdColumnType = SCDColumnType.GetItem(SCDColumnType.NotUsed.Value);
                _allowNulls = false;
                _stringComparisonIgnoresCase = true;
                _stringComparisonIgnoresLeadingAndTrailingSpaces = true;
                _auditValueVariable = null;
                _auditValueUnspecifiedString = null;
                _auditValueUnspecifiedInteger = 0;
                _auditValueUnspecifiedDateTime = DateTime.MinValue;
                using (XmlReader subtree = reader.ReadSubtree())
                {
                    while (subtree.Read())
                    {
                        subtree.MoveToContent();
                        if (subtree.IsStartElement())
                        {
                            // The switch is keyed on the outer reader's Name, not the subtree's.
                            // This relies on both readers sharing the same current node while the
                            // subtree is being read.
                            switch (reader.Name)
                            {
                                case "SortKeyPosition":
                                    _existingDimensionSortKeyPosition = CustomProperty.DeserializeProperty(subtree, "SortKeyPosition", 0); break;
                                case "SourceSystemColumnName":
                                    _sourceSystemColumnName = CustomProperty.DeserializeProperty(subtree, "SourceSystemColumnName", (string)null, false); break;
                                case "SpecialMembersColumnName":
                                    _specialMembersColumnName = CustomProperty.DeserializeProperty(subtree, "SpecialMembersColumnName", (string)null, false); break;
                                case "SourceSystemLineageID":
                                    _sourceSystemLineageID = CustomProperty.DeserializeProperty(subtree, "SourceSystemLineageID", -1); break;
                                case "SpecialMembersLineageID":
                                    _specialMembersLineageID = CustomProperty.DeserializeProperty(subtree, "SpecialMembersLineageID", -1); break;
                                case "SCDColumnType":
                                    _scdColumnType = SCDColumnType.GetItem(CustomProperty.DeserializeProperty(subtree, "SCDColumnType", SCDColumnType.NotUsed.Value)); break;
                                case "AllowNulls":
                                    _allowNulls = CustomProperty.DeserializeProperty(subtree, "AllowNulls", false); break;
                                case "StringComparisonCultureID":
                                    _stringComparisonCultureID = CustomProperty.DeserializeProperty(subtree, "StringComparisonCultureID", 0); break;
                                case "StringComparisonIgnoresCase":
                                    // Unlike its neighbours, this call passes an empty property
                                    // name instead of the element name.
                                    _stringComparisonIgnoresCase = CustomProperty.DeserializeProperty(subtree, String.Empty, true); break;
                                case "StringComparisonIgnoresLeadingAndTrailingSpaces":
                                    _stringComparisonIgnoresLeadingAndTrailingSpaces = CustomProperty.DeserializeProperty(subtree, "StringComparisonIgnoresLeadingAndTrailingSpaces", true); break;
                                case "AuditValueVariable":
                                    _auditValueVariable = CustomProperty.DeserializeProperty(subtree, "AuditValueVariable", (string)null, true); break;
                                case "AuditValueUnspecifiedString":
                                    _auditValueUnspecifiedString = CustomProperty.DeserializeProperty(subtree, "AuditValueUnspecifiedString", (string)null, true); break;
                                case "AuditValueUnspecifiedInteger":
                                    _auditValueUnspecifiedInteger = CustomProperty.DeserializeProperty(subtree, "AuditValueUnspecifiedInteger", 0M); break;
                                case "AuditValueUnspecifiedDateTime":
                                    _auditValueUnspecifiedDateTime = CustomProperty.DeserializeProperty(subtree, "AuditValueUnspecifiedDateTime", DateTime.MinValue); break;
                                case "ColumnInformation":
                                    // The ColumnInformation element is first located as a
                                    // descendant, then deserialized from that position.
                                    XmlSerializer serial = new XmlSerializer(typeof(ColumnInformation));
                                    subtree.ReadToDescendant("ColumnInformation");
                                    _existingDimensionInfo = (ColumnInformation)serial.Deserialize(subtree);
                                    break;
                            }
                        }
                    }
                }
                // Steps the outer reader past the consumed element, as in LoadFromXmlForUpgrade.
                reader.Read();
            }

            /// <summary>
            /// Each property is written only when it differs from its default; the default is the
            /// last argument, and it has to match the default ReadXml sets or assumes.
            /// </summary>
            public void WriteXml(XmlWriter writer)
            {
                CustomProperty.SerializeProperty(writer, "SortKeyPosition", _existingDimensionSortKeyPosition, 0);
                CustomProperty.SerializeProperty(writer, "SourceSystemColumnName", _sourceSystemColumnName, (string)null);
                CustomProperty.SerializeProperty(writer, "SpecialMembersColumnName", _specialMembersColumnName, (string)null);
                // Lineage IDs are written with a "#" prefix, so the default to compare against is
                // given as the string "-1", not the number.
                CustomProperty.SerializeProperty(writer, "SourceSystemLineageID", "#" + _sourceSystemLineageID.ToString(), "-1");
                CustomProperty.SerializeProperty(writer, "SpecialMembersLineageID", "#" + _specialMembersLineageID.ToString(), "-1");
                CustomProperty.SerializeProperty(writer, "SCDColumnType", _scdColumnType.Value, SCDColumnType.NotUsed.Value);
                CustomProperty.SerializeProperty(writer, "AllowNulls", _allowNulls, false);
                CustomProperty.SerializeProperty(writer, "StringComparisonCultureID", _stringComparisonCultureID, 0);
                CustomProperty.SerializeProperty(writer, "StringComparisonIgnoresCase", _stringComparisonIgnoresCase, true);
                CustomProperty.SerializeProperty(writer, "StringComparisonIgnoresLeadingAndTrailingSpaces", _stringComparisonIgnoresLeadingAndTrailingSpaces, true);
                CustomProperty.SerializeProperty(writer, "AuditValueVariable", _auditValueVariable, (string)null);
                CustomProperty.SerializeProperty(writer, "AuditValueUnspecifiedString", _auditValueUnspecifiedString, (string)null);
                CustomProperty.SerializeProperty(writer, "AuditValueUnspecifiedInteger", _auditValueUnspecifiedInteger, 0M);
                CustomProperty.SerializeProperty(writer, "AuditValueUnspecifiedDateTime", _auditValueUnspecifiedDateTime, DateTime.MinValue);

                // The serializer writes ColumnInformation as its own root element, nested inside a
                // wrapper element of the same name. ReadXml relies on this nesting when it calls
                // ReadToDescendant.
                writer.WriteStartElement("ColumnInformation");
                XmlSerializer serial = new XmlSerializer(typeof(ColumnInformation));
                XmlSerializerNamespaces ns = new XmlSerializerNamespaces();
                // Registering an empty prefix mapped to an empty namespace stops the serializer
                // from adding the xsi and xsd namespace declarations.
                ns.Add("", "");
                serial.Serialize(writer, _existingDimensionInfo, ns);
                writer.WriteFullEndElement();
            }

            #endregion
        }
        [CLSCompliant(false)]
        public partial class InputColumnDefinitionList : List<InputColumnDefinition>
        {
            /// <summary>
            /// Checks if the list has SCD2 both enabled (EffectiveDate and ExpiryDate)
            /// </summary>
            public bool IsSCD2Enabled
            {
                get
                {
                    // Returns true as soon as one effective-date column and one expiry-date column
                    // have both been seen, in either order. An empty list, or one that has only
                    // one of the two, gives false.
                    bool hasEffectiveDate = false;
                    bool hasExpiryDate = false;

                    foreach (InputColumnDefinition icd in this)
                    {
                        if (icd.SCDColumnType == SCDColumnType.SCD2EffectiveDate)
                        {
                            if (hasExpiryDate)
                                return true;
                            else
                                hasEffectiveDate = true;
                        }
                        else if (icd.SCDColumnType == SCDColumnType.SCD2ExpiryDate)
                        {
                            if (hasEffectiveDate)
                                return true;
                            else
                                hasExpiryDate = true;
                        }
                    }
                
                    return false;
                }
            }

            /// <summary>
            /// Determines if there is any InputColumnDefinition in this List that is mapped to the given existing dimension
            /// </summary>
            /// <param name="existingDimensionLineageID">The lineage ID of the existing dimension column</param>
            /// <returns>true if this List has an InputColumnDefinition that is mapped to the given existing dimension; false otherwise</returns>
            public bool ContainsByExistingDimension(int existingDimensionLineageID)
            {
                bool found = false;
                foreach (InputColumnDefinition icd in this)
                {
                    if (icd.ExistingDimensionLineageID == existingDimensionLineageID)
                    {
                        found = true;
                        break;
                    }
                }
                return found;
            }

            /// <summary>
            /// Determines if there is any InputColumnDefinition in this List that is mapped to the given existing dimension
            /// </summary>
            /// <param name="existingDimensionColumnName">The column name of the existing dimension column</param>
            /// <returns>true if this List has an InputColumnDefinition that is mapped to the given existing dimension; false otherwise</returns>
            public bool ContainsByExistingDimension(string existingDimensionColumnName)
            {
                bool found = false;
                foreach (InputColumnDefinition icd in this)
                {
                    if (icd.ExistingDimensionColumnName == existingDimensionColumnName)
                    {
                        found = true;
                        break;
                    }
                }
                return found;
            }

            /// <summary>
            /// Determines if there is any InputColumnDefinition in this List that is using the given SCD Column Type
            /// </summary>
            /// <param name="scdColumnType">The SCD Column Type to look for</param>
            /// <returns>true if this List has an InputColumnDefinition that is using the given SCD Column Type; false otherwise</returns>
            public bool Contains(SCDColumnType scdColumnType)
            {
                bool found = false;
                foreach (InputColumnDefinition icd in this)
                {
                    if (icd.SCDColumnType == scdColumnType)
                    {
                        found = true;
                        break;
                    }
                }
                return found;
            }

            /// <summary>
            /// Gets the first item (there should be at most only one item (if any) for this) from this List with the given existing dimension.
            /// </summary>
            /// <param name="existingDimensionLineageID">The lineage ID of the existing dimension column to find</param>
            /// <returns>The first InputColumnDefinition from this List that is mapped to the given existing dimension; null if no such item exists</returns>
            public InputColumnDefinition GetItemByExistingDimension(int existingDimensionLineageID)
            {
                InputColumnDefinition foundItem = null;
                foreach (InputColumnDefinition icd in this)
                {
                    if (icd.ExistingDimensionLineageID == existingDimensionLineageID)
                    {
                        foundItem = icd;
                        break;
                    }
                }
                return foundItem;
            }

            /// <summary>
            /// Gets the first item (there should be at most only one item (if any) for this) from this List with the given existing dimension.
            /// </summary>
            /// <param name="existingDimensionColumnName">The column name of the existing dimension column to find</param>
            /// <returns>The first InputColumnDefinition from this List that is mapped to the given existing dimension; null if no such item exists</returns>
            public InputColumnDefinition GetItemByExistingDimension(string existingDimensionColumnName)
            {
                InputColumnDefinition foundItem = null;
                foreach (InputColumnDefinition icd in this)
                {
                    if (icd.ExistingDimensionColumnName == existingDimensionColumnName)
                    {
                        foundItem = icd;
                        break;
                    }
                }
                return foundItem;
            }

            /// <summary>
            /// Gets the first item (if any) from this List with the given SCD Column Type
            /// </summary>
            /// <param name="scdColumnType">The SCD Column Type to find</param>
            /// <returns>The first InputColumnDefinition from this List that uses the given SCD Column Type; null if no such item exists</returns>
            public InputColumnDefinition GetItem(SCDColumnType scdColumnType)
            {
                InputColumnDefinition foundItem = null;
                foreach (InputColumnDefinition icd in this)
                {
                    if (icd.SCDColumnType == scdColumnType)
                    {
                        foundItem = icd;
                        break;
                    }
                }
                return foundItem;
            }

            /// <summary>
            /// Gets the first item (there should be at most only one item (if any) for this) from this List with the given source system.
            /// </summary>
            /// <param name="sourceSystemLineageID">The lineage ID of the source system column to find</param>
            /// <returns>The first InputColumnDefinition from this List that is mapped to the given source system; null if no such item exists</returns>
            public InputColumnDefinition GetItemBySourceSystem(int sourceSystemLineageID)
            {
                InputColumnDefinition foundItem = null;
                foreach (InputColumnDefinition icd in this)
                {
                    if (icd.SourceSystemLineageID == sourceSystemLineageID)
                    {
                        foundItem = icd;
                        break;
                    }
                }
                return foundItem;
            }

            /// <summary>
            /// Gets the first item (there should be at most only one item (if any) for this) from this List with the given special members.
            /// </summary>
            /// <param name="specialMembersLineageID">The lineage ID of the special members column to find</param>
            /// <returns>The first InputColumnDefinition from this List that is mapped to the given special members; null if no such item exists</returns>
            public InputColumnDefinition GetItemBySpecialMembers(int specialMembersLineageID)
            {
                InputColumnDefinition foundItem = null;
                foreach (InputColumnDefinition icd in this)
                {
                    if (icd.SpecialMembersLineageID == specialMembersLineageID)
                    {
                        foundItem = icd;
                        break;
                    }
                }
                return foundItem;
            }

            /// <summary>
            /// Gets the first item (there should be at most only one item (if any) for this) from this List with the given source system.
            /// </summary>
            /// <param name="sourceSystemColumnName">The column name of the source system column to find</param>
            /// <returns>The first InputColumnDefinition from this List that is mapped to the given source system; null if no such item exists</returns>
            public InputColumnDefinition GetItemBySourceSystem(string sourceSystemColumnName)
            {
                InputColumnDefinition foundItem = null;
                foreach (InputColumnDefinition icd in this)
                {
                    if (icd.SourceSystemColumnName == sourceSystemColumnName)
                    {
                        foundItem = icd;
                        break;
                    }
                }
                return foundItem;
            }

            /// <summary>
            /// Gets the first item (there should be at most only one item (if any) for this) from this List with the given special members.
            /// </summary>
            /// <param name="specialMembersColumnName">The column name of the special members column to find</param>
            /// <returns>The first InputColumnDefinition from this List that is mapped to the given special members; null if no such item exists</returns>
            public InputColumnDefinition GetItemBySpecialMembers(string specialMembersColumnName)
            {
                InputColumnDefinition foundItem = null;
                foreach (InputColumnDefinition icd in this)
                {
                    if (icd.SpecialMembersColumnName == specialMembersColumnName)
                    {
                        foundItem = icd;
                        break;
                    }
                }
                return foundItem;
            }

            /// <summary>
            /// Keeps the items whose existing dimension lineage ID appears in the given list, in
            /// this list's order. The items themselves are shared with the result, not copied.
            /// </summary>
            public InputColumnDefinitionList Intersection(List<int> existingDimensionLineageID)
            {
                InputColumnDefinitionList newList = new InputColumnDefinitionList();
                foreach (InputColumnDefinition icd in this)
                {
                    if (existingDimensionLineageID.Contains(icd.ExistingDimensionLineageID))
                    {
                        newList.Add(icd);
                    }
                }
                return newList;
            }

            /// <summary>
            /// Appends items from the other list that are not already here. List.Contains checks
            /// with Equals, which for this class is reference equality unless Equals is overridden,
            /// so an equal-looking but separate instance is added again.
            /// </summary>
            public void Union(InputColumnDefinitionList otherInputColumnDefinitionList)
            {
                foreach (InputColumnDefinition icd in otherInputColumnDefinitionList)
                {
                    if (!this.Contains(icd))
                    {
                        this.Add(icd);
                    }
                }
            }

            /// <summary>
            /// Gets all items (if any) from this List with the given SCD Column Type
            /// </summary>
            /// <param name="scdColumnType">The SCD Column Type to find</param>
            /// <returns>A new List containing all InputColumnDefinitions from this List that use the given SCD Column Type</returns>
            public InputColumnDefinitionList GetItems(SCDColumnType scdColumnType)
            {
                InputColumnDefinitionList newList = new InputColumnDefinitionList();
                // Only column types that may be used more than once are accepted here; GetItem
                // returns the single item for the other types.
                if (scdColumnType.MaxUsageCount <= 1)
                {
                    // The text is passed as the parameter name argument, because this
                    // single-argument constructor takes a parameter name, not a message.
                    throw new ArgumentOutOfRangeException("SCD Column Type of " + scdColumnType.Name + " is not a multiple instance type.");
                }
                else
                {
                    foreach (InputColumnDefinition icd in this)
                    {
                        if (icd.SCDColumnType == scdColumnType)
                        {
                            newList.Add(icd);
                        }
                    }
                }
                return newList;
            }

            /// <summary>
            /// Gets all items (if any) for a specific group of SCD Column Types
            /// </summary>
            /// <param name="group">The group of SCD Column Types to find</param>
            /// <returns>A new List containing all InputColumnDefinitions from this List that use any of the SCD Column Types within the given group</returns>
            public InputColumnDefinitionList GetItems(SCDColumnTypeGroup group)
            {
                InputColumnDefinitionList newList = new InputColumnDefinitionList();
                foreach (InputColumnDefinition icd in this)
                {
                    if (icd.SCDColumnType.IsMemberOf(group))
                    {
                        newList.Add(icd);
                    }
                }
                return newList;
            }


            /// <summary>
            /// Gets all items that are mapped to the given input type.
            /// </summary>
            /// <param name="inputType">The input type to search for mappings</param>
            /// <returns>A new List containing all InputColumnDefinitions from this List that are mapped to the given input type</returns>
            public InputColumnDefinitionList GetItemsMappedTo(Input_Type inputType)
            {
                InputColumnDefinitionList newList = new InputColumnDefinitionList();
                foreach (InputColumnDefinition icd in this)
                {
                    if (icd.GetIsMapped(inputType))
                    {
                        newList.Add(icd);
                    }
                }
                return newList;
            }

            /// <summary>
            /// Gets all items that are mapped to a source system column.
            /// </summary>
            /// <returns>A new List containing all InputColumnDefinitions from this List that are mapped to a source system column</returns>
            public InputColumnDefinitionList GetItemsMappedToSourceSystem()
            {
                InputColumnDefinitionList newList = new InputColumnDefinitionList();
                foreach (InputColumnDefinition icd in this)
                {
                    if (icd.SourceSystemIsMapped)
                    {
                        newList.Add(icd);
                    }
                }
                return newList;
            }

            /// <summary>
            /// Gets all items that are mapped to a special members column.
            /// </summary>
            /// <returns>A new List containing all InputColumnDefinitions from this List that are mapped to a special members column</returns>
            public InputColumnDefinitionList GetItemsMappedToSpecialMembers()
            {
                InputColumnDefinitionList newList = new InputColumnDefinitionList();
                foreach (InputColumnDefinition icd in this)
                {
                    if (icd.SpecialMembersIsMapped)
                    {
                        newList.Add(icd);
                    }
                }
                return newList;
            }


            /// <summary>
            /// Gets all items that could be mapped to a source system column.
            /// </summary>
            /// <returns>A new List containing all InputColumnDefinitions from this List that could be mapped to a source system column</returns>
            public InputColumnDefinitionList GetItemsNotMappedToSourceSystem()
            {
                InputColumnDefinitionList newList = new InputColumnDefinitionList();
                foreach (InputColumnDefinition icd in this)
                {
                    if (!icd.SourceSystemIsMapped)
                    {
                        if (icd.SCDColumnType.IsMemberOf(SCDColumnTypeGroup.SourceSystemCanMapTo))
                        {
                            newList.Add(icd);
                        }
                    }
                }
                return newList;
            }

            /// <summary>
            /// Gets all items that could be mapped to a special members column.
            /// </summary>
            /// <returns>A new List containing all InputColumnDefinitions from this List that could be mapped to a special members column</returns>
            public InputColumnDefinitionList GetItemsNotMappedToSpecialMembers()
            {
                InputColumnDefinitionList newList = new InputColumnDefinitionList();
                foreach (InputColumnDefinition icd in this)
                {
                    if (!icd.SpecialMembersIsMapped)
                    {
                        if (icd.SCDColumnType.IsMemberOf(SCDColumnTypeGroup.SpecialMembersCanMapTo))
                        {
                            newList.Add(icd);
                        }
                    }
                }
                return newList;
            }

            /// <summary>
            /// Gets the list of SCD Column Types that are usable in this list given the number of instances that are already used and the given data type
            /// </summary>
            /// <param name="currentlyEditingSCDColumnType">The SCD Column Type of the item this request is for; any usage of this SCD Column Type will not be counted against it</param>
            /// <param name="dataType">The data type to look for</param>
            /// <returns>The usable SCD Column Types given the current List against the given data type</returns>
            public List<SCDColumnType> GetAvailableSCDColumnTypes(SCDColumnType currentlyEditingSCDColumnType, DataType dataType)
            {
                // For each column type, counts how often it is already used and offers it only
                // while that count is below its maximum and the type accepts the given data type.
                List<SCDColumnType> availableColumnTypes = new List<SCDColumnType>();
                foreach (SCDColumnType type in SCDColumnType.GetAll())
                {
                    int timesUsed = 0;
                    // Starts the count at -1 for the type of the item being edited, so the item's
                    // own use is not counted against it. For example, a type with a maximum of 1
                    // that is used only by this item counts 0 and stays available.
                    if (type == currentlyEditingSCDColumnType)
                        timesUsed--;
                    foreach (InputColumnDefinition item in this)
                    {
                        if (item.SCDColumnType == type)
                            timesUsed++;
                    }
                    if (timesUsed < type.MaxUsageCount && type.AllowsDataType(dataType))
                    {
                        availableColumnTypes.Add(type);
                    }
                }
                return availableColumnTypes;
            }

            /// <summary>
            /// Gets the ColumnInformation for the existing dimension columns of all InputColumnDefinitions in this List
            /// </summary>
            /// <returns>A ColumnInformationList containing the existing dimension ColumnInformation for all items in this List</returns>
            public ColumnInformationList GetExistingDimensionColumnInformation()
            {
                ColumnInformationList columnInformation = new ColumnInformationList();
                foreach (InputColumnDefinition icd in this)
                {
                    columnInformation.Add(icd.ExistingDimensionColumnInformation);
                }
                return columnInformation;
            }

            /// <summary>
            /// Built on first access and then cached. It is never reset afterwards, so adding items
            /// or changing TreatGuidsAsSqlGuids later leaves the old map in place.
            /// </summary>
            private TypeHandlerMap _map;

            public bool TreatGuidsAsSqlGuids { get; set; }

            /// <summary>
            /// Gets the TypeHandlerMap for this set of Existing Dimension Columns
            /// </summary>
            public TypeHandlerMap TypeHandlerMap
            {
                get
                {
                    // Each item's buffer data type becomes a managed type, in list order, so map
                    // positions line up with the order of the items.
                    if (_map == null)
                    {
                        // isLong is passed by ref to every item's conversion, and its final value
                        // is not used.
                        bool isLong = false;
                        var managedTypes = this.Select(x => SharedMethods.BufferTypeToDataRecordType(SharedMethods.ConvertBufferDataTypeToFitManaged(x.DataType, ref isLong))).ToArray();

                        for (int index = 0; index < managedTypes.Length; index++)
                        {
                            // Dates and offsets become Int64 because GetValue returns them as
                            // Ticks.
                            if (managedTypes[index] == typeof(DateTime) || managedTypes[index] == typeof(DateTimeOffset))
                                managedTypes[index] = typeof(System.Int64);
                            // GUIDs become SqlGuid when TreatGuidsAsSqlGuids is set, and string
                            // otherwise, which matches the string GetValue returns for them.
                            if (managedTypes[index] == typeof(Guid))
                                managedTypes[index] = TreatGuidsAsSqlGuids ? typeof(System.Data.SqlTypes.SqlGuid) : typeof(string);
                        }

                        _map = new TypeHandlerMap(managedTypes);
                    }
                    return _map;
                }
            }
        }
    }
}
