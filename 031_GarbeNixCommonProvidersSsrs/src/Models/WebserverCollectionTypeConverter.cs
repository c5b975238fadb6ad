using System;
using System.ComponentModel;
using System.Globalization;
using System.Xml.Linq;
namespace GarbeNix.Common.Providers.Ssrs.Models {
    /// <summary>
    ///     Encapsulates the conversion of a webserver collection to and from a string.
    /// </summary>
    [Serializable]
    public class WebserverCollectionTypeConverter : TypeConverter {
        /// <summary>
        ///     Indicates whether this converter can convert from a object of type string to a webserver collection type.
        /// </summary>
        /// <returns>
        ///     Returns <see langword="true"/> if the type is a string; otherwise, <see langword="false"/>.
        /// </returns>
        /// <param name="context">An <see cref="T:System.ComponentModel.ITypeDescriptorContext"/> that provides a format context.</param>
        /// <param name="sourceType">A <see cref="T:System.Type"/> that represents the type you wish to convert from.</param>
        public override Boolean CanConvertFrom(ITypeDescriptorContext context, Type sourceType) {
            // We can only handle converting from strings.
            return (sourceType == typeof(String)) || base.CanConvertFrom(context, sourceType);
        }

        /// <summary>
        ///     Indicates whether this converter can convert from a webserver collection type to a string.
        /// </summary>
        /// <returns>
        ///     Returns <see langword="true"/> if the type is a string; otherwise, <see langword="false"/>.
        /// </returns>
        /// <param name="context">An <see cref="T:System.ComponentModel.ITypeDescriptorContext"/> that provides a format context.</param>
        /// <param name="destinationType">A <see cref="T:System.Type"/> that represents the type you wish to convert to.</param>
        public override Boolean CanConvertTo(ITypeDescriptorContext context, Type destinationType) {
            // We can only handle converting to strings.
            return (destinationType == typeof(String)) || base.CanConvertTo(context, destinationType);
        }

        /// <summary>
        ///     Converts the given value to the webserver collection type using the specified context and culture information.
        /// </summary>
        /// <returns>
        ///     Returns the webserver collection <paramref name="value"/> that was converted if the value is a valid string; otherwise, throws an <see cref="T:System.NotSupportedException"/>.
        /// </returns>
        /// <param name="context">An <see cref="T:System.ComponentModel.ITypeDescriptorContext"/> that provides a format context.</param>
        /// <param name="culture">The <see cref="T:System.Globalization.CultureInfo"/> to use as the current culture.</param>
        /// <param name="value">The <see cref="T:System.Object"/> to convert.</param>
        public override Object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, Object value) {
            // Check the value was specified or not.
            String text = value as String;
            // A null or non-string value falls through to the base converter, which throws
            // NotSupportedException; an empty or malformed string still reaches XElement.Parse and
            // throws XmlException.
            if(text != null) {
                // Parse the XML
                var webservers = XElement.Parse(text).Elements("WebServer");

                // Extract the values
                var results =  new WebserverCollection();
                // Only direct WebServer children of the root are read, and the root's own name is
                // never checked, so any root element is accepted.
                foreach(var item in webservers) {
                    // Grab the various bits of information.
                    var aliasAttribute = item.Attribute("Alias");
                    // A missing attribute yields null rather than an exception, so each value is
                    // null-checked before use.
                    var webserverUri = item.Attribute("WebServerUri");
                    var username = item.Attribute("UserName");
                    var password = item.Attribute("Password");
                    var alias = aliasAttribute != null ? aliasAttribute.Value : null;
                    // A blank WebServerUri becomes null and drops the entry; a non-blank but
                    // malformed value throws UriFormatException and aborts the whole parse.
                    var uri = ((webserverUri != null) && !String.IsNullOrWhiteSpace(webserverUri.Value)) ? new Uri(webserverUri.Value) : null;
                    var user = username != null ? username.Value : null;
                    // Credentials must be both blank or both present. For example, a UserName with
                    // an empty Password is skipped silently, not partly added.
                    var pass = password != null ? password.Value : null;

                    // Alias and WebserverUri are required, but UserName and Password can both be there or not.
                    if((uri != null) && !String.IsNullOrWhiteSpace(alias) && (String.IsNullOrWhiteSpace(user) == String.IsNullOrWhiteSpace(pass)))
                        results.Add(new Webserver { Alias = alias, WebserverUri = uri, UserName = user, Password = pass });
                }

                // Return the set of converted values.
                return results;
            }

            // Default operation if it fails to find a supported type.
            return base.ConvertFrom(context, culture, value);
        }

        /// <summary>
        ///     Converts the given string to the webserver collection type using the culture information for the current thread.
        /// </summary>
        /// <returns>
        ///     The webserver collection represented by <paramref name="text"/>.
        /// </returns>
        /// <param name="text">String representing the value to convert.</param>
        public Object ConvertFromString(String text) {
            // Passes a null context, which this override never reads.
            return this.ConvertFrom(null, CultureInfo.CurrentCulture, text);
        }

        /// <summary>
        ///     Converts the given string to the webserver collection type using the culture information for the current thread and the specified context.
        /// </summary>
        /// <returns>
        ///     The webserver collection represented by <paramref name="text"/>.
        /// </returns>
        /// <param name="context">An <see cref="T:System.ComponentModel.ITypeDescriptorContext"/> that provides a format context.</param>
        /// <param name="text">String representing the value to convert.</param>
        public Object ConvertFromString(ITypeDescriptorContext context, String text) {
            // Culture is taken from the current thread but is not used by the XML parse.
            return this.ConvertFrom(context, CultureInfo.CurrentCulture, text);
        }

        /// <summary>
        ///     Converts the given string to the webserver collection type using the specified context and culture information.
        /// </summary>
        /// <returns>
        ///     The webserver collection represented by <paramref name="text"/>.
        /// </returns>
        /// <param name="context">An <see cref="T:System.ComponentModel.ITypeDescriptorContext"/> that provides a format context.</param>
        /// <param name="culture">The <see cref="T:System.Globalization.CultureInfo"/> to use as the current culture.</param>
        /// <param name="text">String representing the value to convert.</param>
        public Object ConvertFromString(ITypeDescriptorContext context, CultureInfo culture, String text) {
            // All string overloads end in ConvertFrom, so the validation rules above apply to
            // every entry point.
            return this.ConvertFrom(context, culture, text);
        }

        /// <summary>
        ///     Converts the given value to the specified type using the specified context and culture information.
        /// </summary>
        /// <returns>
        ///     Returns an Object that represents the converted value.
        /// </returns>
        /// <param name="context">An <see cref="T:System.ComponentModel.ITypeDescriptorContext"/> that provides a format context.</param>
        /// <param name="culture">The <see cref="T:System.Globalization.CultureInfo"/> to use as the current culture.</param>
        /// <param name="value">The <see cref="T:System.Object"/> to convert.</param>
        /// <param name="destinationType">The <see cref="T:System.Type"/> to convert the <paramref name="value"/> parameter to.</param>
        public override Object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, Object value, Type destinationType) {
            // Check the value was specified or not.
            if(destinationType == typeof(String)) {
                // A value that is not a WebserverCollection, including null, is handed to the base
                // converter, which formats it with ToString or an empty string.
                WebserverCollection settings = value as WebserverCollection;
                if(settings != null) {
                    // The root is named WebServerCollection, but ConvertFrom ignores the root name
                    // and reads only the WebServer children.
                    var element = new XElement("WebServerCollection");
                    foreach(var item in settings) {
                        // Grab the various bits of information.
                        var alias = new XAttribute("Alias", item.Alias ?? String.Empty);
                        // Nulls are written as empty strings, and ConvertFrom treats a blank alias
                        // or URI as invalid, so such entries are dropped on a round trip.
                        var location = new XAttribute("WebServerUri", item.WebserverUri != null ? item.WebserverUri.ToString() : String.Empty);
                        var username = new XAttribute("UserName", item.UserName ?? String.Empty);
                        // The password is written as plain attribute text, just as it was read.
                        var password = new XAttribute("Password", item.Password ?? String.Empty);

                        var data = new XElement("WebServer");
                        data.Add(alias);
                        data.Add(location);
                        data.Add(username);
                        data.Add(password);

                        // Entries keep collection order, so a round trip preserves order for
                        // entries that pass validation.
                        element.Add(data);
                    }

                    // Return the set of converted values.
                    return element.ToString(SaveOptions.DisableFormatting);
                }
            }
            
            // Default operation if it fails to find a supported type.
            return base.ConvertTo(context, culture, value, destinationType);
        }

        /// <summary>
        ///     Converts the given value object to a string representation.
        /// </summary>
        /// <returns>
        ///     Returns the string serialized data of the webserver collection.
        /// </returns>
        /// <param name="value">The object to convert to a string.</param>
        public String ConvertToString(Object value) {
            // The cast to TypeConverter sends the call to the virtual ConvertTo, so this overload
            // always uses the override above.
            return (this as TypeConverter).ConvertTo(null, CultureInfo.CurrentCulture, value, typeof(String)) as String;
        }

        /// <summary>
        ///     Converts the given value object to a string representation.
        /// </summary>
        /// <returns>
        ///     A string representation of the value.
        /// </returns>
        /// <param name="context">An <see cref="T:System.ComponentModel.ITypeDescriptorContext"/> that provides the context.</param>
        /// <param name="value">The object to convert to a string.</param>
        public String ConvertToString(ITypeDescriptorContext context, Object value) {
            return (this as TypeConverter).ConvertTo(context, CultureInfo.CurrentCulture, value, typeof(String)) as String;
        }

        /// <summary>
        ///     Converts the given value object to a string representation.
        /// </summary>
        /// <returns>
        ///     A string representation of the value.
        /// </returns>
        /// <param name="context">An <see cref="T:System.ComponentModel.ITypeDescriptorContext"/> that provides the context.</param>
        /// <param name="culture">The <see cref="T:System.Globalization.CultureInfo"/> to use as the current culture.</param>
        /// <param name="value">The object to convert to a string.</param>
        public String ConvertToString(ITypeDescriptorContext context, CultureInfo culture, Object value) {
            return (this as TypeConverter).ConvertTo(context, culture, value, typeof(String)) as String;
        }
    }
}
