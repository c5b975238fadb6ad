/*
 * Turns a value, typically an enum, into display text by looking up its ToString() as a key in the
 * Strings resources. It falls back to the raw text when there is no entry or when the lookup
 * throws one of the caught exceptions.
 */
using System;
using System.Resources;
using System.Windows.Data;
using GarbeNix.UI.Sql.Properties;

namespace GarbeNix.UI.Sql.Converters
{
    public class FriendlyEnumConverter : IValueConverter
    {
        /// <summary>
        /// Attempt to get the string representation of an enum value
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (value == null)
            {
                return null;
            }
            var valueOf = value.ToString();
            try
            {
                // The ?? keeps the raw name when the resource key does not exist, so a value Foo
                // with no entry displays as "Foo".
                string returnValue = Strings.ResourceManager.GetString(valueOf) ?? valueOf;

                // With the parameter "RemoveUnknown" in any case, text equal to the localized
                // Strings.Unknown becomes an empty string, which hides unknown values.
                return parameter != null &&
                       String.Compare(parameter.ToString(), "RemoveUnknown", StringComparison.OrdinalIgnoreCase) == 0 &&
                       String.Compare(returnValue, Strings.Unknown, StringComparison.OrdinalIgnoreCase) == 0
                           ? string.Empty
                           : returnValue;

            }
            catch (ArgumentNullException)
            {
                return valueOf;
            }
            catch (InvalidOperationException)
            {
                return valueOf;
            }
            catch (MissingManifestResourceException)
            {
                return valueOf;
            }
            catch (MissingSatelliteAssemblyException)
            {
                return valueOf;
            }
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
