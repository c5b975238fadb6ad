/*
 * Snapshot of one pipeline output column's name, type, length, precision, scale, lineage ID and
 * code page. It also carries custom properties and an untyped ColumnMetadata slot for the caller.
 * It derives from the WPF DependencyObject, but all its values live in ordinary auto-properties
 * rather than dependency properties.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.Models
{
    public class OutputColumn : DependencyObject, IOutputColumn
    {
        public string Name { get; set; }

        public DataType DataType { get; set; }

        public int Length { get; set; }

        public int Precision { get; set; }

        public int Scale { get; set; }

        public int LineageID { get; set; }

        public object ColumnMetadata { get; set; }

        public int CodePage { get; set; }

        public IList<CustomProperty> Properties { get; set; }

        public OutputColumn()
        {
            Properties = new List<CustomProperty>();
        }

        /// <summary>
        /// Rejects a null column up front. Custom properties start empty instead of being copied
        /// from the column, and ColumnMetadata stays null.
        /// </summary>
        public OutputColumn(IDTSOutputColumn100 column)
        {
            if (column == null)
            {
                throw new ArgumentNullException("column");
            }
            Name = column.Name;
            DataType = column.DataType;
            Length = column.Length;
            Precision = column.Precision;
            Scale = column.Scale;
            LineageID = column.LineageID;
            CodePage = column.CodePage;
            Properties = new List<CustomProperty>();
        }
    }
}
