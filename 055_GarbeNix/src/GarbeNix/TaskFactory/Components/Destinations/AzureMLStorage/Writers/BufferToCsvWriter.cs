/*
 * Turns the rows of an SSIS pipeline buffer into UTF-8 CSV bytes. Each Write call drains the
 * buffer's remaining rows, writing the quoted header only on the first call when headers are
 * enabled. Text columns are quoted with inner quotes doubled, other values use invariant
 * formatting, and nulls become empty fields.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Globalization;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.Components.Destinations.AzureMLStorage.Writers
{
    public class BufferToCsvWriter
    {
        private readonly bool _includeHeader;
        private readonly List<ColumnInfo> _columns;
        private bool _wroteHeader = false;

        public BufferToCsvWriter(List<ColumnInfo> columns, bool includeHeader)
        {
            _includeHeader = includeHeader;
            // OrderBy is stable, so columns with equal SortKeyPosition keep their passed order;
            // ToList copies, so later edits to the caller's list do not change the output.
            _columns = columns.OrderBy(c => c.SortKeyPosition).ToList();
        }

        public byte[] Write(IPipelineBufferWrapper buffer)
        {
            StringBuilder sb = new StringBuilder(1000);
            // The flag lives on the instance, so the header appears once across all Write calls.
            if (_includeHeader && _wroteHeader == false)
            {
                _wroteHeader = true;
                sb.Append(CreateHeaderRow());
            }

            while (buffer.NextRow())
            {
                // Set after the first column, so a comma precedes every column but the first;
                // reset for each row.
                var isFirst = false;
                foreach (var column in _columns)
                {
                    if (isFirst)
                    {
                        sb.Append(",");
                    }
                    
                    isFirst = true;

                    // A null adds nothing, leaving an empty field: 1, null, x gives 1,,x.
                    if (buffer.IsNull(column.BufferIndex))
                    {
                        sb.Append("");
                        continue;
                    }

                    // Only the four text types are wrapped in quotes. Quote characters inside the
                    // value are doubled.
                    if (column.DataType == DataType.DT_WSTR
                        || column.DataType == DataType.DT_STR
                        || column.DataType == DataType.DT_TEXT
                        || column.DataType == DataType.DT_NTEXT)
                    {
                        // Example: He said "hi" is written as "He said ""hi""".
                        sb.AppendFormat("\"{0}\"", Convert.ToString(buffer[column.BufferIndex]).Replace("\"", "\"\""));
                        continue;
                    }

                    // Other values are written with invariant culture formatting, so decimal
                    // separators do not depend on the machine's culture.
                    sb.Append(Convert.ToString(buffer[column.BufferIndex], CultureInfo.InvariantCulture));
                }

                sb.Append(Environment.NewLine);
            }

            // GetBytes adds no byte order mark.
            return Encoding.UTF8.GetBytes(sb.ToString());

        }

        private string CreateHeaderRow()
        {
            StringBuilder sb = new StringBuilder(100);
            foreach (var column in _columns)
            {
                if (sb.Length > 0)
                {
                    sb.Append(",");
                }

                sb.AppendFormat("\"{0}\"", column.Name);
            }

            sb.Append(Environment.NewLine);

            return sb.ToString();
        }
    }
}
