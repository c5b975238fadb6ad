/*
 * Groups an XNamespace with attribute-name and namespace-name strings; nothing keeps the three
 * consistent.
 */
using System;
using System.Xml.Linq;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.Xml
{
  internal class XmlNamespace
  {
    public XNamespace Namespace { get; set; }
    public String AttributeName { get; set; }
    public String NamespaceName { get; set; }
  }
}
