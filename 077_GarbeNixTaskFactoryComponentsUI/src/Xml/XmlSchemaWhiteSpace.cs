/*
 * Lists the three XML Schema whiteSpace facet modes: preserve, replace and collapse.
 */
using System.Xml;
using System.Xml.Schema;
using System.Xml.XPath;
using System.Xml.Serialization;
using System.Runtime.CompilerServices;

namespace GarbeNix.TaskFactory.Components.UI.Xml
{
    internal enum XmlSchemaWhiteSpace
    {
        Preserve,
        Replace,
        Collapse
    }
}
