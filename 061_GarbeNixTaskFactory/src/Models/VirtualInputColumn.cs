/*
 * Plain copy of the name, data type, length, lineage ID and usage type of an SSIS virtual input
 * column, sortable by name.
 */
using System;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.Models
{
    public class VirtualInputColumn : IComparable<VirtualInputColumn>
    {
        public string Name { get; set; }
        public DataType DataType { get; set; }
        public int Length { get; set; }
        public int LineageID { get; set; }
        public VirtualInput ParentInput { get; set; }
        public DTSUsageType UsageType { get; set; }


        public VirtualInputColumn()
        {

        }

        public VirtualInputColumn(IDTSVirtualInputColumn100 input)
        {
            Name = input.Name;
            DataType = input.DataType;
            LineageID = input.LineageID;
            Length = input.Length;
            UsageType = input.UsageType;

        }

        /// <summary>
        /// Compares Name ordinally and case-sensitively, so sorting puts "Zeta" before "alpha"
        /// because 'Z' (90) comes before 'a' (97). A null Name sorts before any other.
        /// </summary>
        public int CompareTo(VirtualInputColumn other)
        {
            return string.Compare(Name, other.Name, StringComparison.Ordinal);
        }
    }
}
