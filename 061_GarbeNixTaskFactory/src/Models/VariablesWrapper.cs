/*
 * Copies the variables of an SSIS Variables collection into plain VariableWrapper objects, keeping
 * each one's qualified name, type code, value and read-only flag. VariablesWrapper builds this
 * list once, in its constructor, by enumerating the collection.
 */
using System;
using System.Collections.Generic;
using Microsoft.SqlServer.Dts.Runtime;

namespace GarbeNix.TaskFactory.Models
{
    public class VariableWrapper
    {
        private string _name;
        private TypeCode _dataType;
        private object _value;
        private readonly bool _isReadOnly;
        /// <summary>
        /// A null or empty name throws ArgumentNullException. Name, DataType and ReadOnly are fixed
        /// after construction; only Value can change.
        /// </summary>
        public VariableWrapper(string name, TypeCode dataType, object value, bool isReadOnly)
        {
            if (string.IsNullOrEmpty(name))
            {
                throw new ArgumentNullException(nameof(name));
            }
        _name = name;
            _dataType = dataType;
            _value = value;
            _isReadOnly = isReadOnly;
        }

        public bool ReadOnly => _isReadOnly;

        public string Name => _name;

        public TypeCode DataType => _dataType;

        public object Value
        {
            get { return _value; }
            set { _value = value; }
        }
    }




    public class VariablesWrapper : IVariablesWrapper
    {
        /// <summary>
        /// Leaves Variables null until a caller assigns it.
        /// </summary>
        public VariablesWrapper()
        {
            
        }

        public VariablesWrapper(Variables variables)
        {
            BuildVariablesList(variables);
        }


        private void BuildVariablesList(Variables variables)
        {
            Variables = new List<VariableWrapper>();
           VariableEnumerator enumerator = variables.GetEnumerator();

            while (enumerator.MoveNext())
            {
                var variable = enumerator.Current;

                // Reading Value can throw DtsRuntimeException. When the message contains the code
                // checked below, the value is read with GetSensitiveValue instead. Any other
                // DtsRuntimeException leaves that variable out, so the list can be shorter than
                // the collection.
                try
                {
                    Variables.Add(new VariableWrapper(variable.QualifiedName, variable.DataType,variable.Value,variable.ReadOnly));    
                }
                catch (DtsRuntimeException ex)
                {
                    if (ex.Message.Contains("0xC0017011"))
                    {
                        Variables.Add(new VariableWrapper(variable.QualifiedName, variable.DataType, variable.GetSensitiveValue(), variable.ReadOnly));
                    }
                }
            }
        }

        public IList<VariableWrapper> Variables { get; set; }
    }
}
