/*
 * Turns the rows of a pipeline buffer into CSV text encoded as UTF-8 bytes, with columns in
 * SortKeyPosition order. One writer is used across all buffers of a run and remembers whether it
 * has already written the header, so only the first Write call can produce it. String-typed values
 * are quoted with embedded quotes doubled, other values are formatted with invariant culture, and
 * nulls become empty fields.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Globalization;

namespace GarbeNix.TaskFactory.Components.Destinations.AzureMLStorage.Writers
{
    public class BufferToCsvWriter
    {
        private readonly bool _includeHeader;
        /// <summary>
        /// Changes only once, on the first Write call when headers are enabled; it is what keeps
        /// later chunks from repeating the header.
        /// </summary>
        private bool _hasWrittenHeader = false;

        private readonly List<ColumnInfo> _columns;

        public BufferToCsvWriter(List<ColumnInfo> columns, bool includeHeader)
        {
            _includeHeader = includeHeader;
            // Sorted once into a new list. OrderBy is stable, so columns with equal positions keep
            // the order the caller gave them.
            _columns = columns.OrderBy(x => x.SortKeyPosition).ToList();
        }

        /// <summary>
        /// Reads the buffer by calling NextRow until it returns false, writing one line per row
        /// that ends in Environment.NewLine. For example, with columns Name (DT_WSTR) and Score
        /// (DT_R8) and the row A"b, 1.5, the line is "A""b""",1.5.
        /// </summary>
        public byte[] Write(IPipelineBufferWrapper buffer)
        {
            var sb = new StringBuilder(1000);

            if (_includeHeader && !_hasWrittenHeader)
            {
                _hasWrittenHeader = true;
                sb.Append(BuildHeader());
            }

            while (buffer.NextRow())
            {
                // True after the first column; it controls writing the comma separator.
                bool needsSeparator = false;
                foreach (var column in _columns)
                {
                    if (needsSeparator)
                    {
                        sb.Append(",");
                    }
                    needsSeparator = true;

                    // A null still gets its separator, so every line has the same number of
                    // fields.
                    if (buffer.IsNull(column.BufferIndex))
                    {
                        sb.Append("");
                        continue;
                    }
                    // Only these four string types are quoted; every other type, dates included,
                    // is written unquoted.
                    if (column.DataType == Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT
                        || column.DataType == Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_TEXT
                        || column.DataType == Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR
                        || column.DataType == Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_STR)
                    {
                        sb.AppendFormat("\"{0}\"", Convert.ToString(buffer[column.BufferIndex]).Replace("\"", "\"\""));
                    }
                    else
                    {
                        // Non-string values are written with invariant culture formatting, so
                        // decimal separators do not depend on the machine's culture.
                        sb.Append(Convert.ToString(buffer[column.BufferIndex], CultureInfo.InvariantCulture));
                    }
                }                
                sb.Append(Environment.NewLine);
            }

            return Encoding.UTF8.GetBytes(sb.ToString());
        }

        /// <summary>
        /// The header contains each column's Name in the same sorted order as the data fields, each
        /// quoted and separated by commas, and ends with the same newline as the data rows.
        /// </summary>
        private string BuildHeader()
        {
            var sb = new StringBuilder(100);
            foreach (var columnInfo in _columns)
            {
                if (sb.Length > 0)
                    sb.Append(",");

                sb.AppendFormat("\"{0}\"", columnInfo.Name);
            }
            sb.Append(Environment.NewLine);
            return sb.ToString();
        }
    }
}
