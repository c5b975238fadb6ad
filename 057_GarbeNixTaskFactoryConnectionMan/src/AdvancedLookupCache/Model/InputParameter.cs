/*
 * Holds a named input parameter with an error text; Clone copies only the name, so a cloned
 * parameter starts without error text.
 */
using System;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.Model
{
    public class InputParameter : IErrorText, ICloneable
    {
        public string ParameterName { get; set; }
        public string ErrorText { get; set; }
        public object Clone()
        {
            return new InputParameter
            {
                ParameterName = ParameterName
            };
        }
    }
}
