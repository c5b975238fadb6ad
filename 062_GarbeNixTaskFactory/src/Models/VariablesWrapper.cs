/*
 * Copies the variables of an SSIS Variables collection into a list of VariableWrapper objects
 * exposed through IVariablesWrapper. The constructor that takes Variables runs PopulateVariables
 * once. The parameterless one leaves Variables null until a caller assigns a list.
 */
using System.Collections.Generic;
using Microsoft.SqlServer.Dts.Runtime;

namespace GarbeNix.TaskFactory.Models
{
    public class VariablesWrapper : IVariablesWrapper
    {
        private IList<VariableWrapper> _variables;

        public VariablesWrapper()
        {
        }

        public VariablesWrapper(Variables variables)
        {
            PopulateVariables(variables);
        }      

        private void PopulateVariables(Variables variables)
        {
            // Replaces any existing list, so each call starts from an empty one.
            Variables = new List<VariableWrapper>();
            var e = variables.GetEnumerator();
            while (e.MoveNext())
            {
                var variable = e.Current;                
                // Reading Value can throw DtsRuntimeException. When the message contains
                // 0xC0017011, the value is read again through GetSensitiveValue. Any other
                // DtsRuntimeException is caught without rethrow, so that variable is left out of
                // the list.
                try
                {
                    Variables.Add(new VariableWrapper(variable.QualifiedName, variable.DataType, variable.Value, variable.ReadOnly));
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

        #region IVariablesWrapper Members

        public IList<VariableWrapper> Variables
        {
            get { return _variables; }
            set { _variables = value; }
        }

        #endregion
    }
}
