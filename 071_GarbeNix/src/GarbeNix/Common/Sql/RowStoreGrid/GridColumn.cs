/*
 * Describes one column by position, name and type name, and turns that description into an XML
 * element and back.
 */
using System;
using System.Globalization;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.Sql.RowStoreGrid
{
    [Serializable]
    public class GridColumn : IXElementSerializable
    {
        private const string ColumnNameKey = "columnName";
        private const string IndexKey = "index";
        private const string TypeNameKey = "typeName";

        public GridColumn()
        {
        }

        public GridColumn(int index, string columnName, string typeName)
        {
            Index = index;
            ColumnName = columnName;
            TypeName = typeName;
        }

        public string ColumnName { get; set; }

        public int Index { get; set; }

        /// <summary>
        /// Builds a display label. For example, index 2 with an empty name and type name
        /// System.Int32 gives "2 - Unnamed Column (Int32)". A type name that cannot be resolved
        /// shows Unknown type instead of throwing.
        /// </summary>
        public string Text
        {
            get
            {
                var columnType = Type.GetType(TypeName, throwOnError: false);
                return string.Format(CultureInfo.InvariantCulture,
                                     "{0} - {1} ({2})",
                                     Index,
                                     string.IsNullOrWhiteSpace(ColumnName) ? "Unnamed Column" : ColumnName,
                                     columnType == null ? "Unknown type" : columnType.Name);
            }
        }

        public string TypeName { get; set; }

        public void FromXElement(XElement element)
        {
            // Reads the values under the same key names that ToXElement writes. Index is set only
            // through the parser callback.
            element.ParseChildAttribute(IndexKey, XAttributeParsers.Int32(x => Index = x));
            ColumnName = element.GetChildAttributeValue(ColumnNameKey);
            TypeName = element.GetChildAttributeValue(TypeNameKey);
        }

        #region Overrides

        /// <summary>Returns a <see cref="System.String">String</see> that represents this instance.</summary>
        public override string ToString()
        {
            // Returns only the name, which may be null or empty; Text gives the fuller label.
            return ColumnName;
        }

        #endregion

        public XElement ToXElement()
        {
            // Writes the index, name and type name under the key constants that FromXElement reads
            // back.
            return new XElement("Column",
                                Index.ToXAttribute(IndexKey),
                                ColumnName.ToXAttribute(ColumnNameKey),
                                TypeName.ToXAttribute(TypeNameKey));
        }
    }
}
