/*
 * Finds direct child elements by local name, ignoring namespace and letter case.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace GarbeNix.SqlEditor.Helper
{
    internal static class XElementExtensions
    {
        public static XElement GetChild(this XElement element, string elementName)
        {
            // Returns null when no child matches, and the first match in document order otherwise.
            return element.Elements().FirstOrDefault(
                x => string.Equals(x.Name.LocalName, elementName, System.StringComparison.OrdinalIgnoreCase));
        }

        public static IEnumerable<XElement> GetChildren(this XElement element, string elementName)
        {
            // The lazy query searches direct children only, not deeper descendants.
            return element.Elements().Where(
                x => string.Equals(x.Name.LocalName, elementName, System.StringComparison.OrdinalIgnoreCase));
        }
    }
}
