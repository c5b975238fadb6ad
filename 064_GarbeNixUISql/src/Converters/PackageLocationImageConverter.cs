/*
 * Maps a PackageLocation enum value to a 48x48 white icon for use as an ImageSource in a binding.
 * Each image is loaded through ResourceImageHelper, which builds a new BitmapImage on every call.
 */
using System;
using System.Windows.Data;
using System.Windows.Media;
using GarbeNix.Common.Enums;

namespace GarbeNix.UI.Sql.Converters
{
    public class PackageLocationImageConverter : IValueConverter
    {
        /// <summary>
        /// Convert a PackageLocation Type to an image source
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Any other value type or target type yields null, so the image shows nothing.
            if (!(value is PackageLocation) || targetType != typeof(ImageSource))
            {
                return null;
            }

            switch ((PackageLocation)value)
            {
                case PackageLocation.FileSystem:
                    return ResourceImageHelper.GetImageSource("Computer_White_48x48.png");
                case PackageLocation.SsisProject:
                // SSIS projects and compiled projects share the same project icon.
                case PackageLocation.CompiledProject:
                    return ResourceImageHelper.GetImageSource("Project_White_48x48.png");
                case PackageLocation.SsisSolution:
                    return ResourceImageHelper.GetImageSource("VisualStudio_White_48x48.png");
                case PackageLocation.SqlServer:
                    return ResourceImageHelper.GetImageSource("Database_White_48x48.png");
                case PackageLocation.SsisServer:
                    return ResourceImageHelper.GetImageSource("Server_White_48x48.png");
                case PackageLocation.SsisCatalog:
                    return ResourceImageHelper.GetImageSource("Catalog_White_48x48.png");
            }
            // PackageLocation values without a case above also get null.
            return null;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
