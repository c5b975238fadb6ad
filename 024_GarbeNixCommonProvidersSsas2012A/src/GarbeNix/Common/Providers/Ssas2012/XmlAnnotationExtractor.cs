/*
 * Reads an XML annotation from an Analysis Services model component and adds it to a carbon object
 * as a child converted by XElementConverter. ExtractElement finds the first annotation with the
 * given name and parses its node's Value text, falling back to its OuterXml. Extract chains that
 * to Wrap, which adds nothing when no element came back.
 */
using System;
using System.Linq;
using System.Text;
using System.Xml;
using GarbeNix.CarbonFramework;
using System.Xml.Linq;
using Microsoft.AnalysisServices;

namespace GarbeNix.Common.Providers.Ssas2012
{
    internal static class XmlAnnotationExtractor
    {
        public static void Extract(ModelComponent originalObject, ICarbonObject carbonObject, string attributeName)
        {
            XElement innerElement = ExtractElement(originalObject, attributeName);

            Wrap(carbonObject, innerElement);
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
            var annotation = originalObject.Annotations.OfType<Annotation>().FirstOrDefault(x => x.Name == attributeName);

            if (annotation != null && annotation.Value != null)
            {
                try
                {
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
                catch (ArgumentException)
                {
                } 
            }

            // Also reached when the annotation is missing or empty, or when parsing threw an
            // XmlException or ArgumentException.
            return null;
        }
    }
}
