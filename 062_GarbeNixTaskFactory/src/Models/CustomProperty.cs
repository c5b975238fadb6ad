namespace GarbeNix.TaskFactory.Models
{
    /// <summary>
    /// Custom Property
    /// </summary>
    public class CustomProperty
    {

        string _name;
        /// <summary>
        /// Value is an untyped object, so callers must know the type the property holds before
        /// casting it.
        /// </summary>
        object _value;
        /// <summary>
        /// ID, IdentificationString and ContainsID are never filled by the shown code; a property
        /// copied from an input column leaves them at zero, null and false.
        /// </summary>
        int _id;
        string _idStr;
        bool _containsID;
        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>
        /// The name.
        /// </value>
        public string Name { get { return _name; } set { _name = value;} }
        /// <summary>
        /// Gets or sets the value.
        /// </summary>
        /// <value>
        /// The value.
        /// </value>
        public object Value { get { return _value; } set { _value = value; } }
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
        /// Gets or sets the identification string.
        /// </summary>
        /// <value>
        /// The identification string.
        /// </value>
        public string IdentificationString
        {
            get { return _idStr; }
            set { _idStr = value; }
        }
        /// <summary>
        /// Gets or sets a value indicating whether [contains identifier].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [contains identifier]; otherwise, <c>false</c>.
        /// </value>
        public bool ContainsID
        {
            get { return _containsID; }
            set { _containsID = value; }
        }
    }
}
