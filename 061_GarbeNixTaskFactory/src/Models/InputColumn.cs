/*
 * Snapshot of one pipeline input column: its name, type, length, lineage ID, link to an external
 * metadata column and custom properties. It also has selection, index, input flag, sort and parent
 * fields that callers fill in themselves.
 */
using System.Collections.Generic;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.Models
{
    public class InputColumn
    {
        public string Name { get; set; }

        public DataType DataType { get; set; }

        public int Length { get; set; }

        public int LineageID { get; set; }

        public int ExternalMetadataColumnID { get; set; }

        public int ColumnIndex { get; set; }

        public bool IsSelected { get; set; }

        public bool IsInputColumn { get; set; }

        public int SortKeyPosition { get; set; }

        public Input ParentInput { get; set; }

        public IList<CustomProperty> Properties { get; set; }

        public InputColumn()
        {
            Properties = new List<CustomProperty>();
        }

        /// <summary>
        /// Copies only the name and value of each custom property, so ID and IdentificationString
        /// stay at their defaults. MetaDataWrapper.BuildInputs replaces this list afterwards with a
        /// full copy.
        /// </summary>
        public InputColumn(IDTSInputColumn100 input)
        {
            Properties = new List<CustomProperty>();

            Name = input.Name;
            DataType = input.DataType;
            LineageID = input.LineageID;
            Length = input.Length;
            ExternalMetadataColumnID = input.ExternalMetadataColumnID;
            foreach (IDTSCustomProperty100 prop in input.CustomPropertyCollection)
            {
                Properties.Add(new CustomProperty() { Name = prop.Name, Value = prop.Value });
            }
        }
    }
}
