using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace GarbeNix.TaskFactory.Models
{
    /// <summary>
    /// External Metadata Column
    /// </summary>
    public class ExternalMetadataColumn
    {
        string _name;
        int _id;
        /// <summary>
        /// The data type uses the runtime wrapper enumeration, the same one InputColumn uses, so
        /// the two can be compared directly.
        /// </summary>
        Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType _dataType;
        int _length;
        int _precision;
        int _scale;
        int _code;
        /// <summary>
        /// Initializes a new instance of the <see cref="ExternalMetadataColumn"/> class.
        /// </summary>
        public ExternalMetadataColumn() { }
        /// <summary>
        /// Initializes a new instance of the <see cref="ExternalMetadataColumn"/> class.
        /// </summary>
        /// <param name="column">The column.</param>
        public ExternalMetadataColumn(IDTSExternalMetadataColumn100 column)
        {
            // Copies a snapshot of the column; later changes to the pipeline column are not
            // reflected here.
            Name = column.Name;
            ID = column.ID;
            DataType = column.DataType;
            Length = column.Length;
            // Precision and Scale are copied whatever the data type, so they may hold values that
            // only mean something for numeric types.
            Precision = column.Precision;
            Scale = column.Scale;
            // The code page is kept so string columns can be matched on encoding as well as
            // length.
            CodePage = column.CodePage;
        }
        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>
        /// The name.
        /// </value>
        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }
        /// <summary>
        /// Gets or sets the identifier.
        /// </summary>
        /// <value>
        /// The identifier.
        /// </value>
        public int ID
        {
            get { return _id; }
            set { _id = value; }
        }
        /// <summary>
        /// Gets or sets the type of the data.
        /// </summary>
        /// <value>
        /// The type of the data.
        /// </value>
        public Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType DataType
        {
            get { return _dataType; }
            set { _dataType = value; }
        }
        /// <summary>
        /// Gets or sets the length.
        /// </summary>
        /// <value>
        /// The length.
        /// </value>
        public int Length
        {
            get { return _length; }
            set { _length = value; }
        }
        /// <summary>
        /// Gets or sets the precision.
        /// </summary>
        /// <value>
        /// The precision.
        /// </value>
        public int Precision
        {
            get { return _precision; }
            set { _precision = value; }
        }
        /// <summary>
        /// Gets or sets the scale.
        /// </summary>
        /// <value>
        /// The scale.
        /// </value>
        public int Scale
        {
            get { return _scale; }
            set { _scale = value; }
        }
        /// <summary>
        /// Gets or sets the code page.
        /// </summary>
        /// <value>
        /// The code page.
        /// </value>
        public int CodePage
        {
            get { return _code; }
            set { _code = value; }
        }
    }
}
