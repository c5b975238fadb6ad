/*
 * Describes one column by name and type, and raises PropertyChanged on every assignment to either
 * property, even when the value is unchanged. ConvertDataToType passes null through and otherwise
 * sends the value to the Convert method that the current Type selects.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;

namespace GarbeNix.TaskFactory.FileGateway.ColumnDefinitions
{
    [Serializable]
    public class ColumnDefinition : INotifyPropertyChanged
    {
        private string _name;

        private ColumnType _type;

        public ColumnDefinition()
        {

        }

        public string Name
        {
            get { return _name; }
            set
            {
                _name = value;
                OnPropertyChanged("Name");
            }
        }

        public ColumnType Type
        {
            get { return _type; }
            set
            {
                _type = value;
                OnPropertyChanged("Type");
            }
        }


        /// <summary>
        /// Helper method to handle conversion of data read from a file to the column definition type
        /// </summary>
        public object ConvertDataToType(object data)
        {
            // Without this check, Convert.ToInt32(null) would give 0, so missing data would look
            // the same as a real zero.
            if (data == null)
                return null;

            switch (Type)
            {
                case ColumnType.Boolean:
                    // A string converts only if it reads "true" or "false", ignoring case; "1"
                    // throws a FormatException.
                    return Convert.ToBoolean(data);

                // Strings are parsed with the current culture, so "1,5" may read as 1.5 or 15.
                case ColumnType.Decimal:
                    return Convert.ToDecimal(data);
                case ColumnType.Int16:
                    // Values out of range throw an OverflowException; "40000" fails for Int16.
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

                // Any ColumnType not listed falls back to a string, the same as String.
                default:
                    return Convert.ToString(data);
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected virtual void OnPropertyChanged(string propertyName)
        {
            // The local copy stops a subscriber that removes itself after the null check from
            // causing a NullReferenceException.
            var handler = PropertyChanged;
            if (handler != null)
                handler(this, new PropertyChangedEventArgs(propertyName));
        }

    }
}
