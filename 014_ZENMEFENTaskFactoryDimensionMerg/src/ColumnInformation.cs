/*
 * ColumnInformation holds a pipeline column's name, lineage ID and type details (data type,
 * length, precision, scale, code page), copied out of the SSIS column objects, plus a BufferIndex
 * slot that is set separately. It can be built from output, input or virtual input columns, or
 * empty with lineage -1 to mark it invalid. It serializes through IXmlSerializable, writing each
 * field via SSISUtility.CustomProperty and reading it back either per element (ReadXml) or from an
 * older layout (LoadFromXmlForUpgrade). ColumnInformationList adds name and lineage lookups over a
 * List and builds lists from virtual input or external metadata collections.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Xml;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

using DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    public class ColumnInformation : IXmlSerializable
    {
        /// <summary>
        /// These are the fallbacks handed to the XML reader and writer for each type field. ReadXml
        /// also resets the fields to them before reading, while the parameterless constructor
        /// leaves the fields at plain type defaults.
        /// </summary>
        private const DataType DEFAULT_DATATYPE = DataType.DT_I4;
        private const int DEFAULT_FIELDLENGTH = 0;
        private const int DEFAULT_PRECISION = 0;
        private const int DEFAULT_SCALE = 0;
        private const int DEFAULT_CODEPAGE = 0;

        private string _name;
        private int _lineageID;
        private DataType _dataType;
        private int _length;
        private int _precision;
        private int _scale;
        private int _codePage;

        /// <summary>
        /// No constructor sets this field and the XML methods neither write nor read it, so it is 0
        /// until assigned and does not survive a save and load.
        /// </summary>
        private int _bufferIndex;

        public ColumnInformation(string name, int lineageID, DataType dataType, int length, int precision, int scale, int codePage)
        {
            _name = name;
            _lineageID = lineageID;
            _dataType = dataType;
            _length = length;
            _precision = precision;
            _scale = scale;
            _codePage = codePage;
        }

        /// <summary>
        /// Copies all seven serialized fields from the column; the input and virtual input
        /// constructors below do the same from their types, and BufferIndex stays 0.
        /// </summary>
        public ColumnInformation(IDTSOutputColumn100 outputColumn)
        {
            _name = outputColumn.Name;
            _lineageID = outputColumn.LineageID;
            _dataType = outputColumn.DataType;
            _length = outputColumn.Length;
            _precision = outputColumn.Precision;
            _scale = outputColumn.Scale;
            _codePage = outputColumn.CodePage;
        }

        public ColumnInformation(IDTSInputColumn100 inputColumn)
        {
            _name = inputColumn.Name;
            _lineageID = inputColumn.LineageID;
            _dataType = inputColumn.DataType;
            _length = inputColumn.Length;
            _precision = inputColumn.Precision;
            _scale = inputColumn.Scale;
            _codePage = inputColumn.CodePage;
        }

        public ColumnInformation(IDTSVirtualInputColumn100 vInputColumn)
        {
            _name = vInputColumn.Name;
            _lineageID = vInputColumn.LineageID;
            _dataType = vInputColumn.DataType;
            _length = vInputColumn.Length;
            _precision = vInputColumn.Precision;
            _scale = vInputColumn.Scale;
            _codePage = vInputColumn.CodePage;
        }

        /// <summary>
        /// Lineage -1 makes IsValid false; the name stays null and the type fields keep their type
        /// defaults rather than the DEFAULT_ constants.
        /// </summary>
        public ColumnInformation()
        {
            _lineageID = -1;
        }
        
        public bool IsValid
        {
            get
            {
                // Zero counts as valid, while any negative lineage does not, such as the -1 from
                // the parameterless constructor or the -1 fallback used when the XML lacks a
                // LineageID.
                return (_lineageID >= 0);
            }
        }
        
        public string Name
        {
            get
            {
                return _name;
            }
            set
            {
                _name = value;
            }
        }

        public int LineageID
        {
            get
            {
                return _lineageID;
            }
            set
            {
                _lineageID = value;
            }
        }

        public DataType DataType
        {
            get
            {
                return _dataType;
            }
            set
            {
                _dataType = value;
            }
        }

        public int Length
        {
            get
            {
                return _length;
            }
            set
            {
                _length = value;
            }
        }

        public int Precision
        {
            get
            {
                return _precision;
            }
            set
            {
                _precision = value;
            }
        }

        public int Scale
        {
            get
            {
                return _scale;
            }
            set
            {
                _scale = value;
            }
        }

        public int CodePage
        {
            get
            {
                return _codePage;
            }
            set
            {
                _codePage = value;
            }
        }

        public int BufferIndex
        {
            get
            {
                return _bufferIndex;
            }
            set
            {
                _bufferIndex = value;
            }
        }

        /// <summary>
        /// Replaces all five type fields at once and leaves the name, lineage and BufferIndex
        /// untouched.
        /// </summary>
        public void SetDataType(DataType dataType, int length, int precision, int scale, int codePage)
        {
            _dataType = dataType;
            _length = length;
            _precision = precision;
            _scale = scale;
            _codePage = codePage;
        }
        
        public XmlSchema GetSchema()
        {
            return null;
        }

        /// <summary>
        /// Reads an older layout in which an element named after the runtime type
        /// (ColumnInformation, or a subclass's name) holds all seven properties. Each matching
        /// element triggers reads in the fixed order Name, LineageID, DataType, Length, Precision,
        /// Scale, CodePage, each with its fallback, so a later matching element overwrites earlier
        /// values.
        /// </summary>
        public void LoadFromXmlForUpgrade(XmlReader reader)
        {
            using (XmlReader subreader = reader.ReadSubtree())
            {
                // Read comes before MoveToContent, so the first pass steps onto the subtree's
                // root, and the loop ends when the subtree reader reaches end of file.
                while (subreader.ReadState != System.Xml.ReadState.EndOfFile)
                {
                    subreader.Read();
                    if (subreader.MoveToContent() == XmlNodeType.Element && subreader.LocalName == this.GetType().Name)
                    {
                        _name = SSISUtility.CustomProperty.DeserializeProperty(subreader, "Name", (string)null, true);
                        _lineageID = SSISUtility.CustomProperty.DeserializeProperty(subreader, "LineageID", -1);
                        _dataType = (DataType)SSISUtility.CustomProperty.DeserializeProperty(subreader, "DataType", (int)ColumnInformation.DEFAULT_DATATYPE);
                        _length = SSISUtility.CustomProperty.DeserializeProperty(subreader, "Length", ColumnInformation.DEFAULT_FIELDLENGTH);
                        _precision = SSISUtility.CustomProperty.DeserializeProperty(subreader, "Precision", ColumnInformation.DEFAULT_PRECISION);
                        _scale = SSISUtility.CustomProperty.DeserializeProperty(subreader, "Scale", ColumnInformation.DEFAULT_SCALE);
                        _codePage = SSISUtility.CustomProperty.DeserializeProperty(subreader, "CodePage", ColumnInformation.DEFAULT_CODEPAGE);
                    }
                }
            }
            // Disposing the subtree reader leaves the outer reader on the subtree's last node;
            // this Read steps past it so the caller continues at the next node.
            reader.Read();
        }
        
        public void ReadXml(XmlReader reader)
        {
            // The type fields are reset so that any property missing from the XML ends up at its
            // default. For example, XML holding only Name and Length yields DT_I4 with precision,
            // scale and code page 0. The name and lineage are not reset and keep their earlier
            // values when absent.
            _dataType = ColumnInformation.DEFAULT_DATATYPE;
            _length = ColumnInformation.DEFAULT_FIELDLENGTH;
            _precision = ColumnInformation.DEFAULT_PRECISION;
            _scale = ColumnInformation.DEFAULT_SCALE;
            _codePage = ColumnInformation.DEFAULT_CODEPAGE;

            using (XmlReader subreader = reader.ReadSubtree())
            {
                // Each start element in the subtree is matched by its name, so the properties may
                // come in any order. Text, end tags and elements with other names are ignored.
                while (subreader.Read())
                {
                    subreader.MoveToContent();
                    if (!subreader.IsStartElement())
                        continue;

                    switch (reader.Name)
                    {
                        case "Name":
                            _name = SSISUtility.CustomProperty.DeserializeProperty(subreader, "Name", (string)null, true);
                            break;
                        case "LineageID":
                            _lineageID = SSISUtility.CustomProperty.DeserializeProperty(subreader, "LineageID", -1);
                            break;
                        case "DataType":
                            _dataType = (DataType)SSISUtility.CustomProperty.DeserializeProperty(subreader, "DataType", (int)ColumnInformation.DEFAULT_DATATYPE);
                            break;
                        case "Length":
                            _length = SSISUtility.CustomProperty.DeserializeProperty(subreader, "Length", ColumnInformation.DEFAULT_FIELDLENGTH);
                            break;
                        case "Precision":
                            _precision = SSISUtility.CustomProperty.DeserializeProperty(subreader, "Precision", ColumnInformation.DEFAULT_PRECISION);
                            break;
                        case "Scale":
                            _scale = SSISUtility.CustomProperty.DeserializeProperty(subreader, "Scale", ColumnInformation.DEFAULT_SCALE);
                            break;
                        case "CodePage":
                            _codePage = SSISUtility.CustomProperty.DeserializeProperty(subreader, "CodePage", ColumnInformation.DEFAULT_CODEPAGE);
                            break;
                    }
                }
            }
            // get the ending element tag.
            reader.Read();
        }
        
        /// <summary>
        /// Writes the seven properties under the same names that ReadXml matches, each with its
        /// current value and its default; BufferIndex is not written.
        /// </summary>
        public void WriteXml(XmlWriter writer)
        {
            SSISUtility.CustomProperty.SerializeProperty(writer, "Name", _name, (string)null);
            // The lineage is written as text with a leading '#', so 42 becomes "#42", and the
            // default is the text "-1".
            SSISUtility.CustomProperty.SerializeProperty(writer, "LineageID", string.Format("#{0}", _lineageID), (-1).ToString());
            SSISUtility.CustomProperty.SerializeProperty(writer, "DataType", (int)_dataType, (int)ColumnInformation.DEFAULT_DATATYPE);
            SSISUtility.CustomProperty.SerializeProperty(writer, "Length", _length, ColumnInformation.DEFAULT_FIELDLENGTH);
            SSISUtility.CustomProperty.SerializeProperty(writer, "Precision", _precision, ColumnInformation.DEFAULT_PRECISION);
            SSISUtility.CustomProperty.SerializeProperty(writer, "Scale", _scale, ColumnInformation.DEFAULT_SCALE);
            SSISUtility.CustomProperty.SerializeProperty(writer, "CodePage", _codePage, ColumnInformation.DEFAULT_CODEPAGE);
        }

        public override string ToString()
        {
            // Yields, for example, "CustomerKey (17)"; a null name gives " (17)".
            return _name + " (" + _lineageID.ToString() + ")";
        }
    }

    /// <summary>
    /// Entries keep insertion order and duplicates are not prevented, so name and lineage lookups
    /// return the first match.
    /// </summary>
    public class ColumnInformationList : System.Collections.Generic.List<ColumnInformation>
    {
        public ColumnInformationList()
        {
        }

        public ColumnInformation this[string columnName]
        {
            get
            {
                // Linear, case-sensitive scan that returns the first column whose Name equals
                // columnName; with duplicates, the earlier entry wins.
                foreach (ColumnInformation col in this)
                {
                    if (col.Name == columnName)
                        return (col);
                }

                // When no column matches, this throws instead of returning null.
                throw new ArgumentOutOfRangeException("columnName", "Column '" + columnName + "' was not in the list.");
            }
        }
        
        /// <summary>
        /// This overload matches by lineage ID rather than by ColumnInformation reference, using a
        /// linear scan.
        /// </summary>
        public bool Contains(int lineageID)
        {
            foreach (ColumnInformation col in this)
            {
                if (col.LineageID == lineageID)
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Returns the position of the first match or -1; for example, lineages [5, 9, 9] give 1
        /// for 9 and -1 for 4.
        /// </summary>
        public int IndexOf(int lineageID)
        {
            for (int i = 0; i < this.Count; i++)
            {
                if (this[i].LineageID == lineageID)
                    return i;
            }
            return -1;
        }
        
        // Convenience conversions
        public ColumnInformationList(IDTSVirtualInputColumnCollection100 virtualColumns)
        {
            // Copies each virtual input column's seven fields in collection order.
            foreach (IDTSVirtualInputColumn100 vInput in virtualColumns)
            {
                ColumnInformation newCol = new ColumnInformation(vInput.Name, vInput.LineageID, vInput.DataType, vInput.Length, vInput.Precision, vInput.Scale, vInput.CodePage);
                this.Add(newCol);
            }
        }

        public ColumnInformationList(IDTSExternalMetadataColumnCollection100 virtualColumns)
        {
            foreach (IDTSExternalMetadataColumn100 metaColumn in virtualColumns)
            {
                // External metadata columns supply an ID here, which is stored in LineageID, so
                // lineage lookups on this list match those IDs.
                ColumnInformation newCol = new ColumnInformation(metaColumn.Name, metaColumn.ID, metaColumn.DataType, metaColumn.Length, metaColumn.Precision, metaColumn.Scale, metaColumn.CodePage);
                this.Add(newCol);
            }
        }
    }
}
