/*
 * Turns a path string into a display name taken from the WellKnownRegister path list. An empty or
 * null value shows the localized "none" string. A path that is not in the list is returned
 * unchanged.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using GarbeNix.CarbonFramework.UI.Properties;
using System.Windows.Data;

namespace GarbeNix.CarbonFramework.UI.Converters
{
    public class WellKnownPathConverter : IValueConverter
    {
        /// <summary>
        /// Built once per type, keyed case-insensitively. Paths that repeat exactly, or that differ
        /// only in case, make this initializer throw.
        /// </summary>
        private static readonly Dictionary<string, string> PathNames = new Dictionary<string, string>(WellKnownRegister.Paths.For(null).ToDictionary(value=>value.Path,value=>value.FullName), StringComparer.OrdinalIgnoreCase);

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            var v = value as String;
            if (string.IsNullOrEmpty(v))
            {
                return Strings.WellKnownPathConverter_None;
            }

            string name;
            // On a miss the original value is returned, so unknown paths are displayed as they
            // are.
            return PathNames.TryGetValue(v, out name) ? name : value;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
