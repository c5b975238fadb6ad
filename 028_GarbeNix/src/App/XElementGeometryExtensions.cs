/*
 * Reads an XML attribute holding "x,y" as two invariant-culture floats and builds a SizeF or
 * PointF from them through a factory lambda. A missing or empty attribute returns the type's Empty
 * value. Malformed text still goes through the factory with zeros.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Xml.Linq;

namespace App
{
    internal static class XElementGeometryExtensions
    {
        public static SizeF ParseSizeF(this XElement element, string attributeName)
        {
            return GetFloatValue(element, attributeName, (x, y) => new SizeF(x, y), SizeF.Empty);
        }

        public static PointF ParsePointF(this XElement element, string attributeName, float xDelta = 0, float yDelta = 0)
        {
            return GetFloatValue(element, attributeName, (x, y) => new PointF(x + xDelta, y + yDelta), PointF.Empty);
        }

        private static T GetFloatValue<T>(XElement element, string attributeName, Func<float, float, T> factory, T defaultValue)
        {
            var attr = element.Attribute(attributeName);
            if (attr == null || string.IsNullOrEmpty(attr.Value))
                return defaultValue;

            // Splitting only on commas means "1,2,3" yields (1, 2) with the extra part ignored. A
            // single value such as "5" skips parsing and falls through to factory(0, 0).
            var vals = attr.Value.Split(new[] { ',' });
            if (vals.Length > 1)
            {
                float x;
                if (float.TryParse(vals[0], NumberStyles.Float, CultureInfo.InvariantCulture, out x))
                {
                    float y;
                    if (float.TryParse(vals[1], NumberStyles.Float, CultureInfo.InvariantCulture, out y))
                    {
                        // A parsed NaN becomes 0 before the value is built.
                        x = float.IsNaN(x) ? 0 : x;
                        y = float.IsNaN(y) ? 0 : y;
                        return factory(x, y);
                    }
                }
            }

            // This path still runs the factory, so ParsePointF with deltas (5, 3) on "abc" returns
            // (5, 3) rather than PointF.Empty.
            return factory(0, 0);
        }
    }
}
