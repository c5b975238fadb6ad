namespace GarbeNix.Common.Providers.Ssis2017.Parser
{
    using System;
    using System.Globalization;
    using System.Linq;
    using System.Xml.Linq;
    using System.Drawing;

    using GarbeNix.Common.Enums;

    /// <summary>
    /// Helpers for parsing a SSIS package
    /// </summary>
    internal static class SsisPackageParserHelpers
    {
        /// <summary>
        /// Parses a SizeF from an XAttribute of the form "x,y"
        /// </summary>
        /// <param name="element">The element to parse a Size from</param>
        /// <param name="attributeName">The name of the attribute to check</param>
        /// <returns>An empty size if none on the attribute, otherwise a size</returns>
        public static SizeF ParseSizeF(this XElement element, string attributeName)
        {
            // A missing or empty attribute yields SizeF.Empty; malformed text yields 0,0.
            return element.ParseCoordinate(attributeName, (x, y) => new SizeF(x, y), SizeF.Empty);
        }

        /// <summary>
        /// Parses a PointF from an XAttribute of the form "x,y"
        /// </summary>
        /// <param name="element">The element to parse a Point from</param>
        /// <param name="attributeName">The name of the attribute to check</param>
        /// <param name="xDelta">The delta to change between x values</param>
        /// <param name="yDelta">The delta to change between y values</param>
        /// <returns>An empty point if none on the attribute, otherwise a Point</returns>
        public static PointF ParsePointF(this XElement element, string attributeName, float xDelta = 0.0f, float yDelta = 0.0f)
        {
            // Offsets are added only to parsed values. A missing attribute returns PointF.Empty
            // without the deltas, while malformed text returns the deltas alone.
            return element.ParseCoordinate(attributeName, (x, y) => new PointF(x + xDelta, y + yDelta), PointF.Empty);
        }

        /// <summary>
        /// Parses a generic XElement coordinate
        /// </summary>
        /// <typeparam name="T">The type to create</typeparam>
        /// <param name="element">The element to parse</param>
        /// <param name="attributeName">The attribute to parse from the element</param>
        /// <param name="creator">The function to create the element</param>
        /// <param name="defaultValue">The default value to return if the attribute is null</param>
        /// <returns>An instance of T parsed from XML</returns>
        private static T ParseCoordinate<T>(this XElement element, string attributeName, Func<float, float, T> creator, T defaultValue)
        {
            XAttribute attribute = element.Attribute(attributeName);

            if (attribute == null || string.IsNullOrEmpty(attribute.Value))
            {
                return defaultValue;
            }

            // Example: "12.5,40" gives 12.5 and 40; text after a second comma is ignored.
            string[] coordinates = attribute.Value.Split(',');

            float value1, value2;
            // InvariantCulture keeps the dot as the decimal separator whatever the machine locale
            // is.
            if (coordinates.Length > 1 && float.TryParse(coordinates[0], NumberStyles.Float, CultureInfo.InvariantCulture, out value1) && float.TryParse(coordinates[1], NumberStyles.Float, CultureInfo.InvariantCulture, out value2))
            {
                // NaN becomes 0 so layout maths cannot spread NaN; infinities pass through.
                value1 = float.IsNaN(value1) ? 0 : value1;
                value2 = float.IsNaN(value2) ? 0 : value2;

                return creator(value1, value2);
            }

            // Fewer than two parts or unparsable numbers fall back to the origin rather than
            // defaultValue.
            return creator(0, 0);
        }
    }
}
