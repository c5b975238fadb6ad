/*
 * Finds a named annotation on a model component, parses its content as XML and adds the converted
 * element to a carbon object. ExtractElement returns null when nothing usable is found, and Wrap
 * then adds nothing.
 */
using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using System.Linq;
using System.Xml;
using System.Xml.Linq;

namespace GarbeNix.Common.Providers.Ssas2012.Helpers
{
	internal static class XmlAnnotationExtractor
	{
		public static void Extract(ModelComponent originalObject, ICarbonObject carbonObject, string attributeName)
		{
			var element = ExtractElement(originalObject, attributeName);
			Wrap(carbonObject, element);
		}

		public static void Wrap(ICarbonObject carbonObject, XElement element)
		{
			if (element != null)
			{
				carbonObject.Add(XElementConverter.Convert(element));
			}
		}

		public static XElement ExtractElement(ModelComponent originalObject, string attributeName)
		{
			// Only the first annotation whose Name is exactly equal to attributeName is used.
			Annotation annotation = originalObject.Annotations.OfType<Annotation>().FirstOrDefault(x => x.Name == attributeName);	
			if (annotation != null && annotation.Value != null)
			{
				try
				{
					// The node's text Value is tried first, and OuterXml only when that text is
					// empty. If the Value text is malformed, OuterXml is never tried.
					if (!string.IsNullOrEmpty(annotation.Value.Value))
					{
						return XElement.Parse(annotation.Value.Value);
					}

					if (!string.IsNullOrEmpty(annotation.Value.OuterXml))
					{
						return XElement.Parse(annotation.Value.OuterXml);
					}
				}
				catch (XmlException)
				{
				}
				catch (System.ArgumentException)
				{
				}
			}

			return null;
		}
	}
}
