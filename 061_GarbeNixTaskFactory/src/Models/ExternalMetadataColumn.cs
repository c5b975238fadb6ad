/*
 * Holds a detached copy of one pipeline external metadata column's name, ID, data type, length,
 * precision, scale and code page.
 */
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.Models
{
    public class ExternalMetadataColumn
    {
        public string Name { get; set; }

        public int ID { get; set; }

        public DataType DataType { get; set; }

        public int Length { get; set; }

        public int Precision { get; set; }

        public int Scale { get; set; }

        public int CodePage { get; set; }

        public ExternalMetadataColumn()
        {
        }

        /// <summary>
        /// Copies every value at construction, so later changes to the pipeline column do not show
        /// up here. The parameterless constructor leaves all fields at their defaults for manual
        /// filling.
        /// </summary>
        public ExternalMetadataColumn(IDTSExternalMetadataColumn100 column)
        {
            Name = column.Name;
            ID = column.ID;
            DataType = column.DataType;
            Length = column.Length;
            Precision = column.Precision;
            Scale = column.Scale;
            CodePage = column.CodePage;
        }
    }
}
