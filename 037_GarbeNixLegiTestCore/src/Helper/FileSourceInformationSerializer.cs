/*
 * Holds the binary helpers shared by the file source serializers: one writes a nullable string as
 * a presence flag plus value, the others write and read a list of flat file columns. Column lists
 * carry their own header marker and version. ReadColumnList also accepts older lists that start
 * directly with the column count, so it must consume exactly what WriteColumnList wrote.
 */
using System.Collections.Generic;
using System.Data.SqlTypes;
using System.IO;
using System.Linq;
using GarbeNix.Common.FileHandling;
using GarbeNix.Common.Helper;


namespace GarbeNix.LegiTest.Core.Helper
{
    public static class FileSourceInformationSerializer
    {
        /// <summary>
        /// The column list format version that WriteColumnList writes.
        /// </summary>
        private const int ColumnSerializationVersion = 2;
        private const int ColumnsHeader = 43295234;

        /// <summary>
        /// A null string is written as a single false flag. Any other string is written as true
        /// followed by the length-prefixed string, which callers read with ReadBoolean then
        /// ReadString.
        /// </summary>
        public static void WriteString(System.IO.BinaryWriter writer, string fileContent)
        {
            if (writer == null) throw new System.ArgumentNullException("writer");
            var hasContent = fileContent != null;
            writer.Write(hasContent);
            if (hasContent)
            {
                writer.Write(fileContent);
            }
        }

        public static void WriteColumnList(System.Collections.Generic.IList<FlatFileColumn> columns, System.IO.BinaryWriter writer)
        {
            if (columns == null) throw new System.ArgumentNullException("columns");
            if (writer == null) throw new System.ArgumentNullException("writer");

            writer.Write(ColumnsHeader);
            writer.Write(ColumnSerializationVersion);
            writer.Write(columns.Count);
            foreach (var c in columns)
            {
                writer.Write(c.ColumnName);
                var hasSelType = c.SelectedType != null;
                writer.Write(hasSelType);
                if (hasSelType)
                {
                    // Types are stored as assembly-qualified names with the version stripped by
                    // TypeHelper, and read back with Type.GetType.
                    writer.Write(TypeHelper.StripVersionFromAssemblyQualifiedName(c.SelectedType.AssemblyQualifiedName));
                }

                writer.Write(c.ParseableTypes.Count);
                foreach (var t in c.ParseableTypes)
                {
                    writer.Write(TypeHelper.StripVersionFromAssemblyQualifiedName(t.AssemblyQualifiedName));
                }
                writer.Write(c.Width);
            }
        }

        public static void ReadColumnList(System.IO.BinaryReader reader, System.Collections.Generic.IList<FlatFileColumn> columns)
        {
            if (reader == null) throw new System.ArgumentNullException("reader");
            if (columns == null) throw new System.ArgumentNullException("columns");

            var version = 1;
            int cols;
            // The first int is either ColumnsHeader, followed by the version and count, or, in
            // older streams, the count itself with version 1. For example, a stream starting with
            // 3 yields three columns read without widths.
            var headerOrCount = reader.ReadInt32();
            if (headerOrCount == ColumnsHeader)
            {
                version = reader.ReadInt32();
                cols = reader.ReadInt32();
            }
            else
                cols = headerOrCount;

            if (version > 0)
            {
                for (var c = 0; c < cols; c++)
                {
                    var name = reader.ReadString();
                    System.Type selType = null;
                    if (reader.ReadBoolean())
                    {
                        // GetType is called without throwing, so a selected type that cannot be
                        // resolved leaves SelectedType unset, and unresolvable parseable types are
                        // dropped.
                        selType = System.Type.GetType(reader.ReadString(), false);
                    }
                    var parseCount = reader.ReadInt32();
                    var parseable = new System.Collections.Generic.List<System.Type>(parseCount);
                    for (var p = 0; p < parseCount; p++)
                    {
                        var t = System.Type.GetType(reader.ReadString(), false);
                        if (t != null)
                            parseable.Add(t);
                    }
                    var flatFileColumn = new FlatFileColumn(name, parseable);
                    if (selType != null)
                    {
                        flatFileColumn.SelectedType = selType;
                    }
                    // Width exists only from column version 2.
                    if (version > 1)
                    {
                        flatFileColumn.Width = reader.ReadInt32();
                    }
                    // Columns are appended to the given list, which is not cleared first.
                    columns.Add(flatFileColumn);
                }
            }
        }
    }
}
