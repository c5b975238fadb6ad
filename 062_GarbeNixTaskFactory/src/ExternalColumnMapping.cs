/*
 * Holds one pairing between an input column and an external column as a plain mutable record: an
 * id, a name and an identifier object for each side, plus the input side's data type, length and
 * precision. Each property reads and writes its backing field directly with no validation, so
 * callers fill a mapping field by field and read it back later.
 */
namespace GarbeNix.TaskFactory
{
    public class ExternalColumnMapping
    {
        string _inputDataType;
         int _inputLength;
         int _inputPrecision;
         /// <summary>
         /// The identifier fields are typed object and start as the empty string rather than null,
         /// so an unset mapping still returns a non-null identifier.
         /// </summary>
         object _externalColumnIdentifer = string.Empty;
         object _inputColumnIdentifier = string.Empty;
         int _externalColumnID;
       int _inputColumnID;
         /// <summary>
         /// Both names also default to the empty string, while _inputDataType has no initializer
         /// and stays null until InputDataType is assigned.
         /// </summary>
         string _externalColumnName= string.Empty;
         string _inputColumnName= string.Empty;
        public ExternalColumnMapping()
        {
        }
        public string InputDataType
        {
            get
            {
                return _inputDataType;
            }
            set
            {
                _inputDataType = value;
            }
        }
        public int InputLength
        {
            get
            {
                return _inputLength;
            }
            set
            {
                _inputLength = value;
            }
        }
        public int InputPrecision
        {
            get
            {
                return _inputPrecision;
            }
            set
            {
                _inputPrecision = value;
            }
        }
        public object ExternalColumnIdentifer
        {
            get
            {
                return _externalColumnIdentifer;
            }
            set
            {
                _externalColumnIdentifer = value;
            }
        }
        public object InputColumnIdentifier
        {
            get
            {
                return _inputColumnIdentifier;
            }
            set
            {
                _inputColumnIdentifier = value;
            }
        }
        /// <summary>
        /// The ID properties are plain ints with no range check and read 0 until assigned, so
        /// through this class an unset id cannot be told apart from a real id of 0.
        /// </summary>
        public int ExternalColumnID
        {
            get
            {
                return _externalColumnID;
            }
            set
            {
                _externalColumnID = value;
            }
        }
        public int InputColumnID
        {
            get
            {
                return _inputColumnID;
            }
            set
            {
                _inputColumnID = value;
            }
        }
        public string ExternalColumnName
        {
            get
            {
                return _externalColumnName;
            }
            set
            {
                _externalColumnName = value;
            }
        }
        public string InputColumnName
        {
            get
            {
                return _inputColumnName;
            }
            set
            {
                _inputColumnName = value;
            }
        }
    }
}
