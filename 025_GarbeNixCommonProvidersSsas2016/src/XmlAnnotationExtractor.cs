namespace GarbeNix.Common.Providers.Ssas2016 {
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Xml;
    using System.Xml.Linq;

    using CarbonFramework;

    using Microsoft.AnalysisServices;

    // ReSharper disable UnusedMember.Global
    // ReSharper disable MemberCanBeMadeStatic.Global

    /// <summary>
    /// The ssas annotation extractor.
    /// </summary>
    internal static class XmlAnnotationExtractor {
        /// <summary>
        /// The extract.
        /// </summary>
        /// <param name="originalObject">
        /// The original object.
        /// </param>
        /// <param name="carbonObject">
        /// The carbon model object.
        /// </param>
        /// <param name="attributeName">
        /// The name.
        /// </param>
        public static void Extract(ModelComponent originalObject, ICarbonObject carbonObject, string attributeName) {
            XElement element = ExtractElement(originalObject, attributeName);

            Wrap(carbonObject, element);
        }

        /// <summary>
        /// The wrap.
        /// </summary>
        /// <param name="carbonObject">
        /// The carbon object.
        /// </param>
        /// <param name="element">
        /// The element.
        /// </param>
        public static void Wrap(ICarbonObject carbonObject, XElement element) {
            if(element != null) ((ICollection<ICarbonObject>)carbonObject).Add(XElementConverter.Convert(element));
        }

        /// <summary>
        /// The extract element.
        /// </summary>
        /// <param name="originalObject">
        /// The original object.
        /// </param>
        /// <param name="attributeName">
        /// The attribute name.
        /// </param>
        /// <returns>
        /// The <see cref="XElement"/>.
        /// </returns>
        public static XElement ExtractElement(ModelComponent originalObject, string attributeName) {
            // Only the first annotation with this name is used. Both the name comparison and the
            // lookup are exact.
            Annotation annotation = originalObject.Annotations.OfType<Annotation>().FirstOrDefault(x => x.Name == attributeName);

            if(annotation != null && annotation.Value != null) {
                try {
                    // The annotation's text content is tried first, then its full outer XML.
                    if(!string.IsNullOrEmpty(annotation.Value.Value)) {
                        return ParseElement(annotation.Value.Value);
                    }

                    if(!string.IsNullOrEmpty(annotation.Value.OuterXml)) {
                        return ParseElement(annotation.Value.OuterXml);
                    }
                } catch(XmlException) { } catch(ArgumentException) { }
            }

            return null;
        }

        private static XElement ParseElement(string xml) {
            // DTDs are rejected and no resolver is set, so parsing never fetches external
            // entities.
            var settings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null };

            using(var stringReader = new StringReader(xml))
            using(XmlReader reader = XmlReader.Create(stringReader, settings)) {
                return XElement.Load(reader);
            }
        }
    }
}
