/*
 * Builds the object-type filter header and appends the number of selected types when the bound
 * value is an ObservableCollection<string>. Any other value, including null, shows the bare
 * header.
 */
namespace GarbeNix.CarbonFramework.UI.Converters
{
    using System;
    using System.Windows.Data;
    using System.Globalization;
    using System.Collections.ObjectModel;

    using GarbeNix.CarbonFramework.UI.Properties;

    public class PathBuilderSelectedObjectTypesHeaderConverter : IValueConverter
    {
        #region IValueConverter Implementation

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            var selectedObjectTypes = value as ObservableCollection<string>;

            if (selectedObjectTypes == null)
            {
                return Strings.PathBuilderDialog_ObjectTypeFiltersHeader;
            }

            // With three selected types the result reads "<header> (3)", with the count formatted
            // in the current culture rather than the binding culture.
            return string.Format(CultureInfo.CurrentCulture, "{0} ({1})", Strings.PathBuilderDialog_ObjectTypeFiltersHeader, selectedObjectTypes.Count);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }

        #endregion ## IValueConverter Implementation ##
    }
}
