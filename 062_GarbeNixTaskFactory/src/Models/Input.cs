using System.Collections.Generic;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace GarbeNix.TaskFactory.Models
{
    /// <summary>
    /// Input Metadata
    /// </summary>
    public class Input
    {
        string _name;
        int _id;
        /// <summary>
        /// IsSorted is never set from the pipeline input, so it stays false until a caller sets it.
        /// </summary>
        bool _isSorted;
        IList<CustomProperty> _props;
        IList<InputColumn> _inputColumns;
        IList<ExternalMetadataColumn> _extCols;
        /// <summary>
        /// VirtualInput is not filled by either constructor and is null until assigned.
        /// </summary>
        VirtualInput _virtualInput;
        DTSRowDisposition _errorRowDisposition;
        /// <summary>
        /// Initializes a new instance of the <see cref="Input"/> class.
        /// </summary>
        public Input()
        {
            // The collections are created here so a new input never has null lists; the setters
            // can still replace them with null.
            Properties = new List<CustomProperty>();
            InputColumns = new List<InputColumn>();
            ExternalMetadataColumns = new List<ExternalMetadataColumn>();
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="Input"/> class.
        /// </summary>
        /// <param name="input">The input.</param>
        public Input(IDTSInput100 input)
            : this()
        {
            Name = input.Name;
            ID = input.ID;
            ErrorRowDisposition = input.ErrorRowDisposition;
        }
        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>
        /// The name.
        /// </value>
        public string Name { get { return _name; } set { _name = value; } }
        /// <summary>
        /// Gets or sets the identifier.
        /// </summary>
        /// <value>
        /// The identifier.
        /// </value>
        public int ID { get { return _id; } set { _id = value; } }
        /// <summary>
        /// Gets or sets a value indicating whether this instance is sorted.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance is sorted; otherwise, <c>false</c>.
        /// </value>
        public bool IsSorted { get { return _isSorted; } set { _isSorted = value; } }


        /// <summary>
        /// Gets or sets the properties.
        /// </summary>
        /// <value>
        /// The properties.
        /// </value>
        public IList<CustomProperty> Properties { get { return _props; } set { _props = value; } }
        /// <summary>
        /// Gets or sets the input columns.
        /// </summary>
        /// <value>
        /// The input columns.
        /// </value>
        public IList<InputColumn> InputColumns { get { return _inputColumns; } set { _inputColumns = value; } }
        /// <summary>
        /// Gets or sets the external metadata columns.
        /// </summary>
        /// <value>
        /// The external metadata columns.
        /// </value>
        public IList<ExternalMetadataColumn> ExternalMetadataColumns { get { return _extCols; } set { _extCols = value; } }
        /// <summary>
        /// Gets or sets the virtual input.
        /// </summary>
        /// <value>
        /// The virtual input.
        /// </value>
        public VirtualInput VirtualInput { get { return _virtualInput; } set { _virtualInput = value; } }
        /// <summary>
        /// Gets or sets the error row disposition.
        /// </summary>
        /// <value>
        /// The error row disposition.
        /// </value>
        public DTSRowDisposition ErrorRowDisposition { get { return _errorRowDisposition; } set { _errorRowDisposition = value; } }
    }
}
