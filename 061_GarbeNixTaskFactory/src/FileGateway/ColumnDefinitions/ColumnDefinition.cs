/*
 * Describes one column by name and type, and converts raw values to the .NET type that the column
 * type selects. Setting either property raises PropertyChanged with that property's name, so bound
 * views refresh.
 */
using System;
using System.ComponentModel;

namespace GarbeNix.TaskFactory.FileGateway.ColumnDefinitions
{
    /// <summary>
    /// The definition of a column.
    /// </summary>
    [Serializable]
    public class ColumnDefinition : INotifyPropertyChanged
    {
		#region Fields

        private string _name;
        private ColumnType _type;

        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the destination name.
        /// </summary>
        /// <value>
        /// The destination name.
        /// </value>
        public string Name
        {
            get { return _name; }
            set
            {
                _name = value;
                // The event is raised on every assignment, even when the new value equals the old
                // one.
                OnPropertyChanged("Name");
            }
        }

        /// <summary>
        /// Gets or sets the destination type.
        /// </summary>
        /// <value>
        /// The destination type.
        /// </value>
        public ColumnType Type
        {
            get { return _type; }
            set
            {
                _type = value;
                OnPropertyChanged("Type");
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Converts the data to a type.
        /// </summary>
        /// <param name="data">The data.</param>
        /// <returns></returns>
        public object ConvertDataToType(object data)
        {
            // A null input stays null for every column type, rather than becoming the default that
            // Convert would give, such as 0 for Int32.
            if (data == null)
                return null;

            switch (Type)
            {
                // Any type value without its own case falls back to text, which gives the same
                // result as the String case.
                default:
                    return Convert.ToString(data);

                case ColumnType.Boolean:
                    // Input that cannot be converted throws. For example, "300" with the Byte type
                    // throws OverflowException, and "abc" with Int32 throws FormatException.
                    return Convert.ToBoolean(data);

                case ColumnType.Decimal:
                    return Convert.ToDecimal(data);

                case ColumnType.Int16:
                    return Convert.ToInt16(data);

                case ColumnType.Int32:
                    return Convert.ToInt32(data);

                case ColumnType.Int64:
                    return Convert.ToInt64(data);

                case ColumnType.DateTime:
                    return Convert.ToDateTime(data);

                case ColumnType.Double:
                    return Convert.ToDouble(data);

                case ColumnType.Byte:
                    return Convert.ToByte(data);

                case ColumnType.String:
                    return Convert.ToString(data);

                case ColumnType.Single:
                    return Convert.ToSingle(data);
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected virtual void OnPropertyChanged(string propertyName)
        {
            // The handler is copied to a local first, so a subscriber removed between the null
            // check and the call cannot cause a null invocation.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null) handler(this, new PropertyChangedEventArgs(propertyName));
        }

        #endregion
    }
}
