/*
 * Pairs an XML namespace prefix with its URI, the item type of an endpoint's XmlNamespaces list.
 * Both start null and the setters accept any value unchecked.
 */
using System;
using System.Threading.Tasks;

namespace GarbeNix.TaskFactory.Models
{
    public class RestApiXmlNamespace
    {
        private string _prefix;
        private string _uri;

        public RestApiXmlNamespace()
        {
        }

        public string Prefix 
        { 
            get { return this._prefix;  }
            set { this._prefix = value; }
        }

        public string Uri 
        { 
            get { return this._uri;  }
            set { this._uri = value; }
        }
    }
}
