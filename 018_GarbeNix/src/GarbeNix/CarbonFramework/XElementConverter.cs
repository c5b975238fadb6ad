using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;

namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Provides a method to convert a XML element and its descendants to carbon objects.
    /// </summary>
    public static class XElementConverter
    {
        /// <summary>
        /// Converts an XML element and its descendants to carbon objects.
        /// </summary>
        /// <param name="element">The element to convert.</param>
        /// <returns>A new carbon object reflecting the XML element.</returns>
        public static ICarbonObject Convert(XElement element)
        {
            return Convert(element, false);
        }

        /// <summary>
        /// Converts an XML element and its descendants to carbon objects.
        /// </summary>
        /// <param name="element">The element to convert.</param>
        /// <param name="useNameCollisionProtection">If set to true, will ensure that there are no colliding names.</param>
        /// <returns>A new carbon object reflecting the XML element.</returns>
        public static ICarbonObject Convert(XElement element, bool useNameCollisionProtection)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // Name of the current element might be an invalid xml name (such as a number), in which case we need to look for something better.
            var elementName = element.Name.LocalName;
            // An attribute called "name" in any letter case replaces the element name outright,
            // with or without collision protection.
            var nameAttribute = element.Attributes().FirstOrDefault(x => x.Name.LocalName.Equals("name", StringComparison.OrdinalIgnoreCase));
            if (nameAttribute != null)
            {
                elementName = nameAttribute.Value;
            }
            else if (useNameCollisionProtection)
            {
                // Only reached when the parent saw duplicate child names; any attribute ending in
                // "name", such as "typeName", is used as a suffix to tell siblings apart.
                nameAttribute = element.Attributes().FirstOrDefault(x => x.Name.LocalName.EndsWith("name", StringComparison.OrdinalIgnoreCase));
                if (nameAttribute != null)
                {
                    elementName = elementName + "_" + nameAttribute.Value;
                }
                else if (element.Parent != null)
                {
                    // Without a name attribute, the element's position among all of its parent's
                    // child elements (counting every name) is appended, so repeated siblings like
                    // "item" become "item_0", "item_1" and so on.
                    elementName = elementName + "_" + element.Parent.Elements().ToList().IndexOf(element);
                }
            }

            // Initialize the result as a carbon object.

            var carbonObject = new CarbonObject(elementName, typeof(XElement));

            // If the element doesn't have children (meaning the element is probably a text-leaf), then set the leaf value.
            if (!element.HasElements)
            {
                // Text of a leaf is stored only when non-empty, so an empty element gets no
                // ElementValue property at all.
                if (!string.IsNullOrEmpty(element.Value))
                {
                    carbonObject.Properties.Set("ElementValue", element.Value);
                }
            }

            // Copy the attributes to the carbon object's properties.
            element.Attributes().Where(x => !string.Equals(x.Name.NamespaceName, XNamespace.Xmlns.NamespaceName, StringComparison.OrdinalIgnoreCase)).Each(x => carbonObject.Properties.Set(x.Name.LocalName, x.Value));

            // If we have duplicate children names, we must have this set to true.
            var duplicateFound = false;
            // Case-insensitive, so "Item" and "item" count as a duplicate; the first repeat ends
            // the scan because one is enough to switch protection on for every child.
            var set = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            foreach (var name in element.Elements().Select(x => x.Name.LocalName))
            {
                if (set.Contains(name))
                {
                    duplicateFound = true;
                    break;
                }

                set.Add(name);
            }

            // For each child in the current element, convert it to a child object and add it to the larger carbon object, then return the result.
            element.Elements().Each(x => carbonObject.Add(Convert(x, duplicateFound)));
            // Names can still clash after the suffixes, for example when two siblings share the
            // same "name" value, so indexing runs afterwards as a last step.
            carbonObject.UniqueifyChildObjectNamesByIndex();

            return carbonObject;
        }
    }
}
