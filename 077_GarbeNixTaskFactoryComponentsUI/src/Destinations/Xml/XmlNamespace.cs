/*
 * Holds an XNamespace alongside an attribute name and a namespace name string. Nothing keeps the
 * three values consistent with each other.
 */
using xl = System.Xml.Linq;


namespace GarbeNix.TaskFactory.Components.UI.Destinations.Xml
{
    class XmlNamespace
    {
        public xl.XNamespace Namespace
        {
            get;
            set;
        }

        public string AttributeName
        {
            get;
            set;
        }

        public string NamespaceName
        {
            get;
            set;
        }
    }
}
