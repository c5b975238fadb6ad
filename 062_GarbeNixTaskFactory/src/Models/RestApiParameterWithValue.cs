/*
 * Extends an endpoint parameter with a Value string, which starts null, so a parameter definition
 * can carry the value supplied for it.
 */
using System;
using System.Threading.Tasks;

namespace GarbeNix.TaskFactory.Models
{
    public class RestApiParameterWithValue : RestApiEndPointParameter
    {
        private string mValue;

        /// <summary>
        /// Copies each field through the setters after the implicit base parameterless constructor,
        /// so base validation is skipped. A null param throws NullReferenceException on the first
        /// read.
        /// </summary>
        public RestApiParameterWithValue(RestApiEndPointParameter param)
        {
            this.Name = param.Name;
            this.Type = param.Type;
            this.Description = param.Description;
            this.Required = param.Required;
            this.Key = param.Key;
        }

        public string Value
        {
            get { return this.mValue;  }
            set { this.mValue = value; }
        }
    }
}
