/*
 * Converts carbon object trees to and from XML elements. FromXElement needs a providerSetUniqueId
 * attribute on the root element and passes a factory that captures that id to a generic
 * FromXElement overload. ToXElement looks up the root of the object's tree for its id and writes
 * it on the top "Object" element. It then adds optional Properties and References children and
 * recurses through GetCarbonObjectElement, which writes the same layout for nested objects but
 * without the id. The reader helpers expect the same attribute names the writer helpers emit.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;

namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Provides methods to convert an object to and from an XElement and to and from a string.
    /// </summary>
    public static partial class XmlCarbonObjectPersister
    {
        /// <summary>
        /// Accepts an XElement and returns an object representing its contents.
        /// </summary>
        /// <param name="element">The element to load.</param>
        /// <returns>An object representing the contents of the element.</returns>
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "providerSetUniqueId", Justification = "Is correct.")]
        public static ICarbonObjectRoot FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // Guid.Empty is only a starting value; the parser callback overwrites it when the
            // attribute parses, and the helper returning false throws instead.
            Guid providerSetUniqueId = Guid.Empty;
            if (!element.ParseChildAttribute("providerSetUniqueId", XAttributeParsers.Guid(x => providerSetUniqueId = x)))
            {
                throw new InvalidDataException("Root object element did not have providerSetUniqueId attribute, or the attribute value was invalid.");
            }

            // The lambda captures the parsed id, so every CarbonObjectRoot the factory builds
            // carries the id read from this element.
            return FromXElement<CarbonObjectRoot>(element, (name, type) => new CarbonObjectRoot(name, type, providerSetUniqueId));
        }

        /// <summary>
        /// Accepts a carbon object and returns an element representing its contents.
        /// </summary>
        /// <param name="object">The object to convert.</param>
        /// <returns>An element representing the contents of the object.</returns>
        public static XElement ToXElement(ICarbonObject @object)
        {
            if (@object == null)
            {
                throw new ArgumentNullException("object");
            }

            // Only the top element gets providerSetUniqueId, so the result carries the attribute
            // that FromXElement demands.
            return GetRootObjectElement(@object);
        }

        /// <summary>
        /// Loads the properties from the element.
        /// </summary>
        /// <param name="element">The element containing the properties.</param>
        /// <returns>A list of properties.</returns>
        private static IEnumerable<ICarbonProperty> GetPropertiesFromElement(XContainer element)
        {
            // Select is lazy, so an InvalidDataException for a malformed Property element appears
            // only when the sequence is enumerated, not when this method returns.
            return element.Elements().Select(x => GetPropertyFromElement(x));
        }

        private static ICarbonProperty GetPropertyFromElement(XElement element)
        {
            string key = null, type = null, value = null;
            // Each of key, type and value must be present; the first one missing throws
            // InvalidDataException and the rest are not read.
            if (!element.StoreChildAttribute("key", x => key = x))
            {
                throw new InvalidDataException("Property element did not have key attribute.");
            }

            if (!element.StoreChildAttribute("type", x => type = x))
            {
                throw new InvalidDataException("Property element did not have type attribute.");
            }

            if (!element.StoreChildAttribute("value", x => value = x))
            {
                throw new InvalidDataException("Property element did not have value attribute.");
            }

            return new CarbonProperty(key, type, value);
        }

        private static ICarbonObjectReference GetCarbonObjectReferenceFromElement(XElement element)
        {
            string key = null, type = null, path = null;
            if (!element.StoreChildAttribute("key", x => key = x))
            {
                throw new InvalidDataException("Reference element did not have key attribute.");
            }

            if (!element.StoreChildAttribute("type", x => type = x))
            {
                throw new InvalidDataException("Reference element did not have type attribute.");
            }

            if (!element.StoreChildAttribute("path", x => path = x))
            {
                throw new InvalidDataException("Reference element did not have value attribute.");
            }

            // The constructor takes path before type, unlike the order the attributes are read in.
            return new CarbonObjectReference(key, path, type);
        }

        private static IEnumerable<ICarbonObjectReference> GetCarbonObjectReferencesFromElement(XContainer element)
        {
            // Lazy like GetPropertiesFromElement, so malformed Reference elements throw only on
            // enumeration.
            return element.Elements().Select(x => GetCarbonObjectReferenceFromElement(x));
        }

        private static XElement GetCarbonObjectElement(ICarbonObject carbonObject)
        {
            // Nested objects get name and type but no providerSetUniqueId; only
            // GetRootObjectElement writes that attribute.
            var element = new XElement("Object", carbonObject.ObjectName.ToXAttribute("name"), carbonObject.ObjectType.ToXAttribute("type"));

            // A null result means the object has no properties, so no empty Properties element is
            // written.
            var propertiesElement = GetPropertiesElementFromProperties(carbonObject.Properties);
            if (propertiesElement != null)
            {
                element.Add(propertiesElement);
            }

            // Same rule as properties: an object without references gets no References element.
            var referencesElement = GetReferencesElement(carbonObject);
            if (referencesElement != null)
            {
                element.Add(referencesElement);
            }

            // Recursion follows the children in their enumeration order, one nested "Object"
            // element per child, to the full depth of the tree.
            carbonObject.Each(x => element.Add(GetCarbonObjectElement(x)));

            return element;
        }

        private static XElement GetPropertiesElementFromProperties(ICarbonPropertySet properties)
        {
            // Zero properties returns null rather than an empty element, and callers check for
            // that null.
            if (properties.Count == 0)
            {
                return null;
            }

            var element = new XElement("Properties");
            properties.Each(x => element.Add(x.GetElement()));

            return element;
        }

        private static XElement GetElement(this ICarbonProperty property)
        {
            // The attribute names key, type and value match the ones GetPropertyFromElement reads
            // back.
            return new XElement("Property", property.PropertyKey.ToXAttribute("key"),
                                    property.TypeName.ToXAttribute("type"),
                                    property.Value.ToXAttribute("value"));
        }

        private static XElement GetElement(this ICarbonObjectReference reference)
        {
            // Attributes are read back by name, so writing path before type here does not affect
            // loading.
            return new XElement("Reference", reference.ReferenceKey.ToXAttribute("key"),
                                    reference.Path.ToXAttribute("path"),
                                    reference.ReferenceType.ToXAttribute("type"));
        }

        private static XElement GetReferencesElement(ICarbonObject carbonObject)
        {
            // Any() makes an empty reference list return null, in line with the properties check.
            if (!carbonObject.References.Any())
            {
                return null;
            }

            var element = new XElement("References");
            carbonObject.References.Each(x => element.Add(x.GetElement()));

            return element;
        }

        private static XElement GetRootObjectElement(ICarbonObject carbonObject)
        {
            // The id comes from the tree's root even when a nested object is passed in; with no
            // root found, InvalidOperationException is thrown before any XML is built.
            ICarbonObjectRoot root = carbonObject.FindRoot();

            if (root == null)
            {
                throw new InvalidOperationException("Could not find root element for the provided object.");
            }

            // Name and type come from the passed object, not from the root. A subtree saved this
            // way therefore keeps its own name but takes the root's providerSetUniqueId.
            var element = new XElement("Object", carbonObject.ObjectName.ToXAttribute("name"), carbonObject.ObjectType.ToXAttribute("type"), root.OriginalProviderSetUniqueId.ToXAttribute("providerSetUniqueId"));

            var propertiesElement = GetPropertiesElementFromProperties(carbonObject.Properties);
            if (propertiesElement != null)
            {
                element.Add(propertiesElement);
            }

            var referencesElement = GetReferencesElement(carbonObject);
            if (referencesElement != null)
            {
                element.Add(referencesElement);
            }

            // Children go through GetCarbonObjectElement, so none of them repeat the
            // providerSetUniqueId attribute.
            carbonObject.Each(x => element.Add(GetCarbonObjectElement(x)));

            return element;
        }
    }
}
