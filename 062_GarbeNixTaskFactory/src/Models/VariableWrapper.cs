/*
 * Holds one package variable's name, type code, value and read-only flag as a standalone object.
 * Name, type and flag are fixed at construction. Value has a setter that replaces only this
 * object's field.
 */
using System;
using Microsoft.SqlServer.Dts.Runtime;

namespace GarbeNix.TaskFactory.Models
{
    public class VariableWrapper
    {
        private readonly bool _readOnly;
        private TypeCode _dataType;
        private string _name;
        private object _value;

        public VariableWrapper(string name, TypeCode dataType, object value, bool isReadOnly)
        {
            // Only name is checked; a null value is accepted and stored as given.
            if (name == null) throw new ArgumentNullException("name");
            _name = name;
            _dataType = dataType;
            _value = value;
            _readOnly = isReadOnly;
        }

        public TypeCode DataType
        {
            get { return _dataType; }
        }

        public string Name
        {
            get { return _name; }
        }

        public bool ReadOnly
        {
            get { return _readOnly; }
        }

        public object Value
        {
            get { return _value; }
            set { _value = value; }
        }      
    }
}
