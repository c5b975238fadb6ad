// Stand-in for SSISUtility (SSIS helper library used by the Dimension Merge SCD code): XML (de)serialization of
// property values and data type descriptions.
using System;
using System.Globalization;
using System.Text;
using System.Xml;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace SSISUtility
{
    public static partial class CustomProperty
    {
        /// <summary>Writes &lt;name&gt;value&lt;/name&gt;; a value equal to its default is left out.</summary>
        public static void SerializeProperty(XmlWriter writer, string name, string value, string defaultValue)
        {
            if (value == defaultValue) return;
            writer.WriteElementString(name, value);
        }

        public static void SerializeProperty(XmlWriter writer, string name, int value, int defaultValue)
        {
            if (value == defaultValue) return;
            writer.WriteElementString(name, value.ToString(CultureInfo.InvariantCulture));
        }

        /// <summary>Reads the text of element <paramref name="name"/> at or after the reader's position;
        /// the default when there is none (or, with emptyIsDefault, when it is empty).</summary>
        public static string DeserializeProperty(XmlReader reader, string name, string defaultValue, bool emptyIsDefault)
        {
            string text = ReadElementText(reader, name);
            if (text == null || (emptyIsDefault && text.Length == 0)) return defaultValue;
            return text;
        }

        /// <summary>Reads an integer element; a leading '#' (lineage reference) is allowed.</summary>
        public static int DeserializeProperty(XmlReader reader, string name, int defaultValue)
        {
            string text = ReadElementText(reader, name);
            if (string.IsNullOrEmpty(text)) return defaultValue;
            int value;
            return int.TryParse(text.TrimStart('#'), NumberStyles.Integer, CultureInfo.InvariantCulture, out value) ? value : defaultValue;
        }

        /// <summary>The text of the element at the reader (an empty name: whichever element it is on) or the next one
        /// of that name; the reader is left on the element's end, so a caller's loop reads on from the next node.</summary>
        internal static string ReadElementText(XmlReader reader, string name)
        {
            reader.MoveToContent();
            if (!(reader.NodeType == XmlNodeType.Element && (name.Length == 0 || reader.LocalName == name))
                && (name.Length == 0 || !reader.ReadToFollowing(name)))
                return null;
            if (reader.IsEmptyElement) return string.Empty;
            var text = new StringBuilder();
            while (reader.Read() && reader.NodeType != XmlNodeType.EndElement)
            {
                if (reader.NodeType == XmlNodeType.Text || reader.NodeType == XmlNodeType.CDATA
                    || reader.NodeType == XmlNodeType.Whitespace || reader.NodeType == XmlNodeType.SignificantWhitespace)
                    text.Append(reader.Value);
            }
            return text.ToString();
        }
    }

    public static class DataTypeInformation
    {
        /// <summary>Describes a column type, e.g. "DT_WSTR, length 50" or "DT_NUMERIC, precision 18, scale 2".</summary>
        public static string BuildDescription(DataType dataType, int length, int scale, int precision, int codePage)
        {
            StringBuilder sb = new StringBuilder(dataType.ToString());
            if (length > 0) sb.Append(", length ").Append(length);
            if (precision > 0) sb.Append(", precision ").Append(precision);
            if (scale > 0) sb.Append(", scale ").Append(scale);
            if (codePage > 0) sb.Append(", code page ").Append(codePage);
            return sb.ToString();
        }
    }
}
