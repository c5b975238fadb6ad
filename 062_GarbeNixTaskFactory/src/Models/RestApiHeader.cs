/*
 * Holds one header as a name and value pair. Both start null and the setters accept any value,
 * including null or empty strings.
 */
using System.Threading.Tasks;

namespace GarbeNix.TaskFactory.Models
{
    public class RestApiHeader
    {
        private string _name;
        private string _value;

        public RestApiHeader()
        {
        }

        public string Name 
        { 
            get { return this._name;  }
            set { this._name = value; }
        }

        public string Value 
        { 
            get { return this._value;  } 
            set { this._value = value; }
        }
    }
}
