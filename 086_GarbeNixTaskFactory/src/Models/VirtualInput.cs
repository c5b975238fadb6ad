/*
 * Copies an SSIS pipeline virtual input and its columns into plain objects. The input's name and
 * ID, and each column's name, type, length, lineage ID and usage, are read once in the
 * constructors, so later changes to the source are not reflected. Columns can be sorted by name.
 */
using System;
using System.Collections.Generic;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using System.Collections;

namespace GarbeNix.TaskFactory.Models
{
    public class VirtualInput
    {
        public VirtualInput()
        {
            VirtualInputColumns = new List<VirtualInputColumn>();
        }

        public VirtualInput(IDTSVirtualInput100 input) {
            this.Name = input.Name;
            this.ID = input.ID;

            VirtualInputColumns = new List<VirtualInputColumn>();
            // Columns are added in the order the source collection enumerates them.
            foreach (IDTSVirtualInputColumn100 virtualInputColumn in input.VirtualInputColumnCollection) {
                VirtualInputColumns.Add(new VirtualInputColumn(virtualInputColumn));
            }
        }

        public string Name { get; set; }
        public int ID { get; set; }
        public IList<VirtualInputColumn> VirtualInputColumns { get; set; }
    }

    public class VirtualInputColumn : IComparable<VirtualInputColumn>
    {
        public VirtualInputColumn()
        {
        }

        public VirtualInputColumn(IDTSVirtualInputColumn100 input) {
            Name = input.Name;
            DataType = input.DataType;
            LineageID = input.LineageID;
            Length = input.Length;
            UsageType = input.UsageType;
        }

        public string Name { get; set; }
        public Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType DataType { get; set; }
        public int Length { get; set; }
		public int LineageID{ get; set; }
        public VirtualInput ParentInput { get; set; }
        public DTSUsageType UsageType
        {
            get;
            set;
        }


        #region Implementation of IComparable<in VirtualInputColumn>

        /// <summary>
        /// Ordinal comparison is case-sensitive and culture-independent, so "a" (97) sorts after
        /// "B" (66). A null Name sorts before any string, and a null other throws
        /// NullReferenceException.
        /// </summary>
        public int CompareTo(VirtualInputColumn other) {
            return String.Compare(Name, other.Name, StringComparison.Ordinal);
        }

        #endregion
    }
}
