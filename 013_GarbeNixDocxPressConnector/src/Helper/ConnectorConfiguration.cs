/*
 * Holds the connector's host and data services URIs plus four search option flags, and converts
 * them to and from one XML element. ToXElement always writes the four flags as attributes but
 * writes a URI attribute only when that URI is set. FromXElement looks up each value by the same
 * attribute name and hands it to a parser callback that assigns the matching property. IsValid is
 * a separate check that both URIs are present and non-empty.
 */
using System;
using System.Xml.Linq;

using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.DocxPressConnector.Helper
{
    public class ConnectorConfiguration : IXElementSerializable
    {
        public Uri HostUri { get; set; }

        public Uri DataServicesUri { get; set; }

        public Boolean KeepSearchFilterIfNoResultsMatch { get; set; }

        public Boolean UseRegex { get; set; }

        public Boolean MatchWords { get; set; }

        public Boolean MatchCase { get; set; }

        /// <summary>
        /// Only presence is checked: neither URI is contacted or re-validated here, so a
        /// configuration loaded from file can be valid without a working server.
        /// </summary>
        public Boolean IsValid
        {
            get
            {
                return
                    this.HostUri != null &&
                    this.DataServicesUri != null &&
                    !String.IsNullOrEmpty(this.HostUri.OriginalString) &&
                    !String.IsNullOrEmpty(this.DataServicesUri.OriginalString);
            }
        }

        #region IXElementSerializable

        public XElement ToXElement()
        {
            var result = new XElement(
                "ConnectorConfiguration",
                XAttributeProducers.ToXAttribute(this.KeepSearchFilterIfNoResultsMatch, "keepSearchFilterIfNoResultsMatch"),
                XAttributeProducers.ToXAttribute(this.UseRegex, "useRegex"),
                XAttributeProducers.ToXAttribute(this.MatchWords, "matchWords"),
                XAttributeProducers.ToXAttribute(this.MatchCase, "matchCase"));

            // Null URIs are omitted rather than written as empty attributes, so the element for a
            // fresh configuration carries only the four flags.
            if (this.HostUri != null)
            {
                result.Add(XAttributeProducers.ToXAttribute(this.HostUri, "hostUri"));
            }

            if (this.DataServicesUri != null)
            {
                result.Add(XAttributeProducers.ToXAttribute(this.DataServicesUri, "dataServicesUri"));
            }

            return result;
        }

        /// <summary>
        /// Throws on a null element; each of the six names read here must match the name ToXElement
        /// writes, or that value is lost when the file is reloaded.
        /// </summary>
        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            element.
                ParseChildAttribute(
                    "hostUri",
                    XAttributeParsers.Uri(
                        uri =>
                        {
                            this.HostUri = uri;
                        }));

            element.
                ParseChildAttribute(
                    "dataServicesUri",
                    XAttributeParsers.Uri(
                        uri =>
                        {
                            this.DataServicesUri = uri;
                        }));

            // The four flag parsers follow one pattern, each writing one Boolean property from its
            // attribute.
            element.
                ParseChildAttribute(
                    "keepSearchFilterIfNoResultsMatch",
                    XAttributeParsers.Boolean(
                        uri =>
                        {
                            this.KeepSearchFilterIfNoResultsMatch = uri;
                        }));

            element.
                ParseChildAttribute(
                    "useRegex",
                    XAttributeParsers.Boolean(
                        uri =>
                        {
                            this.UseRegex = uri;
                        }));

            element.
                ParseChildAttribute(
                    "matchWords",
                    XAttributeParsers.Boolean(
                        uri =>
                        {
                            this.MatchWords = uri;
                        }));

            element.
                ParseChildAttribute(
                    "matchCase",
                    XAttributeParsers.Boolean(
                        uri =>
                        {
                            this.MatchCase = uri;
                        }));
        }

        #endregion IXElementSerializable
    }
}
