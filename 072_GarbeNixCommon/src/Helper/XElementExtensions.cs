using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Xml.Linq;
using System.Xml.XPath;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.Helper
{
	/// <summary>
	/// Offers static helpers for parsing <see cref="XAttribute"/>s.
	/// </summary>
	public static class XElementExtensions
	{
		/// <summary>
		/// Attempts to parse a 
		/// child <see cref="XAttribute"/> that is named by <paramref name="elementName"/>.
		/// If the child exists, <paramref name="parser"/> is called with its 
		/// <see cref="XAttribute.Value"/> property.
		/// </summary>
		/// <param name="element">The the <see cref="XElement"/> instance to retrieve the 
		/// child <see cref="XAttribute"/> from.</param>
		/// <param name="elementName">The name of the <see cref="XAttribute"/> to retrieve.</param>
		/// <param name="parser">An 'AttributeParser' that takes a string and distributes it to
		/// some destination only if it can convert it from a string to some other type correctly.</param>
		/// <returns>True if <paramref name="parser"/> succeeded, otherwise false,
		/// including when <paramref name="element"/> is null
		/// or there is no named attribute in <paramref name="element"/>.</returns>
		public static bool ParseChildAttribute(this XElement element, [Localizable(false)]string elementName, Func<string, bool> parser)
		{
			// A null element counts as "attribute not found", so callers can chain on optional
			// elements without checking. A bad name or parser still throws.
			if (element == null)
				return false;
			if (string.IsNullOrEmpty(elementName))
				throw new ArgumentNullException("elementName");
			if (parser == null)
				throw new ArgumentNullException("parser");
			// Only the first attribute with this name is used.
			var attribute = element.Attributes(elementName).FirstOrDefault();
			// False covers both a missing attribute and a value the parser rejected. Callers
			// cannot tell the two apart.
			return attribute != null && parser(attribute.Value);
		}

		public static T DeserializeChild<T>(this XElement element, [Localizable(false)]string elementName, T child)
			where T : IXElementSerializable
		{
			// When the container or its inner element is missing, the caller gets default(T)
			// instead of the instance it passed in.
			return DeserializeChildElement(element, elementName, child) ? child : default(T);
		}

		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters", Justification = "In keeping with other methods.")]
		public static bool DeserializeChildElement(this XElement element, string elementName, IXElementSerializable child)
		{
			if (element == null)
				throw new ArgumentNullException("element");
			if (string.IsNullOrEmpty(elementName))
				throw new ArgumentNullException("elementName");
			if (child == null)
				throw new ArgumentNullException("child");
			// The named element is a wrapper. The serialized object is its first child element, so
			// other children and text are ignored.
			var container = element.Elements(elementName).FirstOrDefault();
			if (container == null)
				return false;
			var childElement = container.Elements().FirstOrDefault();
			if (childElement == null)
				return false;
			child.FromXElement(childElement);
			return true;
		}

		public static void DeserializeChildElements<T>(this XElement element, [Localizable(false)]string elementName, ICollection<T> children)
			where T : IXElementSerializable, new()
		{
			DeserializeChildElements(element, elementName, children, e => new T());
		}

		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters", Justification = "In keeping with other methods.")]
		public static void DeserializeChildElements<T>(this XElement element, [Localizable(false)]string elementName, ICollection<T> children, Func<XElement, T> factory)
			where T : IXElementSerializable
		{
			if (element == null)
				throw new ArgumentNullException("element");
			if (string.IsNullOrEmpty(elementName))
				throw new ArgumentNullException("elementName");
			if (children == null)
				throw new ArgumentNullException("children");
			if (factory == null)
				throw new ArgumentNullException("factory");
			// Every container with the matching name is read in order, and every child element of
			// each one is added. Existing items in the collection are kept.
			foreach (var container in element.Elements(elementName))
			{
				foreach (var childElement in from childElement in container.Elements()
				                             where childElement != null
				                             select childElement)
				{
					// The factory receives the element before FromXElement runs, so it can pick
					// the concrete type from the element itself.
					var child = factory(childElement);
					child.FromXElement(childElement);
					children.Add(child);
				}
			}
		}
        
        /// <summary>
        /// The raw attribute text is handed over unparsed, including an empty string.
        /// </summary>
        public static bool StoreChildAttribute(this XElement element, [Localizable(false)]string elementName, Action<string> store)
        {
            if ( element == null)
                return false;
            if (string.IsNullOrEmpty(elementName))
				throw new ArgumentNullException("elementName");
            if (store == null)
				throw new ArgumentNullException("store");
			var attribute = element.Attributes(elementName).FirstOrDefault();
            if (attribute != null)
            {
                store(attribute.Value);
                return true;
            }
            return false;
        }
        
        public static string GetChildAttributeValue(this XElement element, [Localizable(false)]string elementName)
        {
            if (element == null)
				return null;
			if (string.IsNullOrEmpty(elementName))
				throw new ArgumentNullException("elementName");
			var attribute = element.Attributes(elementName).FirstOrDefault();
            // Null means the element or attribute is absent. An empty attribute yields an empty
            // string.
            return attribute == null ? null : attribute.Value;
        }
	}
}
