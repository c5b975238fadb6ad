/*
 * Copies one virtual input column's name, data type, length, lineage ID and usage type from the
 * pipeline interface into settable properties. Columns compare by name, so a list of them can be
 * sorted.
 */
using System;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.Models
{
    /// <summary>
    /// A runtime wrapper for the transformation virtual input columns
    /// </summary>
    public class VirtualInputColumn : IComparable<VirtualInputColumn>
    {
        #region fields

        private string _name;
        private DataType _dataType;
        private int _length;
        private int _lineageId;
        /// <summary>
        /// Back-reference to the owning input; neither constructor sets it, so it stays null until
        /// assigned.
        /// </summary>
        private VirtualInput _parentInput;
        private DTSUsageType _usageType;

        #endregion

        #region ctors

        /// <summary>
        /// Leaves every field at its default: null name, zero length and lineage ID, default enum
        /// values.
        /// </summary>
        public VirtualInputColumn()
        {
        }

        /// <summary>
        /// Copies only the values the pipeline column exposes; a null input throws
        /// NullReferenceException on the first read.
        /// </summary>
        public VirtualInputColumn(IDTSVirtualInputColumn100 input)
        {
            Name = input.Name;
            DataType = input.DataType;
            LineageID = input.LineageID;
            Length = input.Length;
            UsageType = input.UsageType;
        }

        #endregion

        #region properties       

        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        public DataType DataType
        {
            get { return _dataType; }
            set { _dataType = value; }
        }    

        public int Length
        {
            get { return _length; }
            set { _length = value; }
        }

        public int LineageID
        {
            get { return _lineageId; }
            set { _lineageId = value; }
        }

        public VirtualInput ParentInput
        {
            get { return _parentInput; }
            set { _parentInput = value; }
        }      

        public DTSUsageType UsageType
        {
            get { return _usageType; }
            set { _usageType = value; }
        }

        #endregion

        #region IComparable<VirtualInputColumn> Members

        /// <summary>
        /// Ordinal comparison is case-sensitive by character code, so "Zip" sorts before "amount"
        /// because 'Z' (90) is below 'a' (97). A null Name sorts before any non-null one, and a
        /// null other throws NullReferenceException.
        /// </summary>
        public int CompareTo(VirtualInputColumn other)
        {
            return string.Compare(Name, other.Name, StringComparison.Ordinal);
        }

        #endregion
    }
}
