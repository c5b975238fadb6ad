using System;
using System.ComponentModel;
using System.Linq;
using System.Xml;

namespace GarbeNix.UI
{
    /// <summary>
    /// Provides a standard converter for string values inside of the PropertyGrid control.
    /// </summary>
    public class UnmaskConverter : StringConverter
    {
        /// <summary>
        /// Convert property value to string
        /// </summary>
        /// <param name="context">ITypeDescriptorContext</param>
        /// <param name="culture">CultureInfo</param>
        /// <param name="value">Value to convert</param>
        /// <param name="destinationType">Type of destination</param>
        /// <returns>Converted value</returns>
        public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType)
        {
            // If string, then see if there is XML that needs additional parsing
            if (destinationType == typeof(string))
            {
                // Text that is not well-formed XML, including the empty string that
                // Convert.ToString gives for null, goes to the base conversion.
                XmlDocument doc = new XmlDocument();
                try
                {
                    doc.LoadXml(Convert.ToString(value));
                }
                catch (XmlException)
                {
                    return base.ConvertTo(context, culture, value, destinationType);
                }
                // Only the first child's inner text is shown, so "<v><a>x</a><b>y</b></v>"
                // displays "x".
                if (doc.DocumentElement.HasChildNodes)
                {
                    string text = doc.DocumentElement.ChildNodes[0].InnerText;
                    // Empty text falls through to the base conversion, which shows the raw string.
                    if (!string.IsNullOrEmpty(text))
                    {
                        return text;
                    }
                }
            }
            return base.ConvertTo(context, culture, value, destinationType);
        }

        /// <summary>
        /// Convert string value to property type
        /// </summary>
        /// <param name="context">ITypeDescriptorContext</param>
        /// <param name="culture">CultureInfo</param>
        /// <param name="value">Value to convert</param>
        /// <returns>Converted value</returns>
        public override object ConvertFrom(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
        {
            // If we are converting from a base string value to XML then see if we already have a value, if so, then do not write it out
            if (value is XmlDocument)
            {
                XmlDocument doc = (XmlDocument)value;
                // Only a document whose text is exactly "Connection Error" goes on to the base
                // conversion. Any other document is returned unchanged.
                if (doc.InnerText != "Connection Error")
                {
                    return value;
                }
            }
            return base.ConvertFrom(context, culture, value);
        }
    }
}
