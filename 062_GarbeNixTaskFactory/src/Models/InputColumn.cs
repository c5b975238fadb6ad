using System.Collections.Generic;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace GarbeNix.TaskFactory.Models
{
    /// <summary>
    /// Input Column
    /// </summary>
    public class InputColumn
    {
        string _name;
        Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType _dataType;
        int _length;
        int _lineageId;
        int _externalMetadataColumnId;
        /// <summary>
        /// ColumnIndex, IsSelected, IsInputColumn, SortKeyPosition and ParentInput are not set by
        /// either constructor; they start as zero, false and null until a caller assigns them.
        /// </summary>
        int _colIndex;
        bool _isSelected;
        bool _isInputColumn;
        int _sortKeyPosition;
        /// <summary>
        /// ParentInput points back at the owning input, but adding a column to Input.InputColumns
        /// does not set it.
        /// </summary>
        Input _parentInput;
        IList<CustomProperty> _props;
        /// <summary>
        /// Initializes a new instance of the <see cref="InputColumn"/> class.
        /// </summary>
        public InputColumn() { Properties = new List<CustomProperty>(); }
        /// <summary>
        /// Initializes a new instance of the <see cref="InputColumn"/> class.
        /// </summary>
        /// <param name="input">The input.</param>
        public InputColumn(IDTSInputColumn100 input)
        {
            // The list is created before the loop below adds to it; without this the first Add
            // would throw.
            Properties = new List<CustomProperty>();
            Name = input.Name;
            DataType = input.DataType;
            LineageID = input.LineageID;
            Length = input.Length;
            // External metadata column ID is copied as it stands; no lookup checks that such a
            // column exists on the input.
            ExternalMetadataColumnID = input.ExternalMetadataColumnID;
            // Only the name and value of each custom property are copied; ID, IdentificationString
            // and ContainsID stay at their defaults.
            foreach (IDTSCustomProperty100 prop in input.CustomPropertyCollection)
            {
                Properties.Add(new CustomProperty { Name = prop.Name, Value = prop.Value });
            }
        }
     
        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>
        /// The name.
        /// </value>
        public string Name { get { return _name; } set { _name = value; } }
        /// <summary>
        /// Gets or sets the type of the data.
        /// </summary>
        /// <value>
        /// The type of the data.
        /// </value>
        public Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType DataType { get { return _dataType; } set { _dataType = value; } }
        /// <summary>
        /// Gets or sets the length.
        /// </summary>
        /// <value>
        /// The length.
        /// </value>
        public int Length { get { return _length; } set { _length = value; } }
        /// <summary>
        /// Gets or sets the lineage identifier.
        /// </summary>
        /// <value>
        /// The lineage identifier.
        /// </value>
        public int LineageID { get { return _lineageId; } set { _lineageId = value; } }
        /// <summary>
        /// Gets or sets the external metadata column identifier.
        /// </summary>
        /// <value>
        /// The external metadata column identifier.
        /// </value>
        public int ExternalMetadataColumnID { get { return _externalMetadataColumnId; } set { _externalMetadataColumnId = value; } }
        /// <summary>
        /// Gets or sets the index of the column.
        /// </summary>
        /// <value>
        /// The index of the column.
        /// </value>
        public int ColumnIndex { get { return _colIndex; } set { _colIndex = value; } }
        /// <summary>
        /// Gets or sets a value indicating whether this instance is selected column.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance is selected; otherwise, <c>false</c>.
        /// </value>
        public bool IsSelected { get { return _isSelected; } set { _isSelected = value; } }
        /// <summary>
        /// Gets or sets a value indicating whether this instance is input column.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is input column; otherwise, <c>false</c>.
        /// </value>
        public bool IsInputColumn { get { return _isInputColumn; } set { _isInputColumn = value; } }
        /// <summary>
        /// Gets or sets the sort key position.
        /// </summary>
        /// <value>
        /// The sort key position.
        /// </value>
        public int SortKeyPosition { get { return _sortKeyPosition; }set { _sortKeyPosition = value; } }
        /// <summary>
        /// Gets or sets the parent input.
        /// </summary>
        /// <value>
        /// The parent input.
        /// </value>
        public Input ParentInput { get { return _parentInput; } set { _parentInput = value; } }
        /// <summary>
        /// Gets or sets the properties.
        /// </summary>
        /// <value>
        /// The properties.
        /// </value>
        public IList<CustomProperty> Properties { get { return _props; } set { _props = value; } }
    }
}
