/*
 * Holds the settings of one output column as plain get/set state: the source address column, its
 * behavior, name, length, code page, SSIS data type and id. The full constructor fills every field
 * at once, while the empty one keeps the defaults below and leaves the data type at the enum's
 * default value.
 */
namespace GarbeNix.TaskFactory.Components.Transforms.AddressVerification
{
    using System;

    using Microsoft.SqlServer.Dts.Runtime.Wrapper;

    /// <summary>
    /// Marked serializable so that runtime serialization copies the private fields below along with
    /// the object.
    /// </summary>
    [Serializable]
    public class OutputColumn
    {
        private int _codePage = 0;

        private DataType _columnDataType;

        private int _columnLength = 0;

        private string _addressColumnName = string.Empty;

        private ColumnBehavior _behavior = ColumnBehavior.AddNewColumn;

        /// <summary>
        /// Stays at -1 until the full constructor or the Id setter supplies a value.
        /// </summary>
        private int _id = -1;

        private string _outputColumnName = string.Empty;

        public OutputColumn()
        {
        }

        /// <summary>
        /// Stores each argument as given, with no checks, so null names pass through unchanged.
        /// </summary>
        public OutputColumn(string addressColumnName, ColumnBehavior behavior, string outputColumnName, int columnLength, int codePage, DataType columnDataType, int columnID)
        {
            _addressColumnName = addressColumnName;
            _behavior = behavior;
            _outputColumnName = outputColumnName;
            _columnLength = columnLength;
            _codePage = codePage;
            _columnDataType = columnDataType;
            _id = columnID;
        }

        public string AddressColumnName
        {
            get { return _addressColumnName; }
            set { _addressColumnName = value; }
        }

        public ColumnBehavior Behavior
        {
            get { return _behavior; }
            set { _behavior = value; }
        }

        public int CodePage
        {
            get { return _codePage; }
            set { _codePage = value; }
        }

        public DataType ColumnDataType
        {
            get { return _columnDataType; }
            set { _columnDataType = value; }
        }

        public int ColumnLength
        {
            get { return _columnLength; }
            set { _columnLength = value; }
        }

        public int Id
        {
            get { return _id; }
            set { _id = value; }
        }

        public string OutputColumnName
        {
            get { return _outputColumnName; }
            set { _outputColumnName = value; }
        }
    }
}
