/*
 * Builds WPF images from files under the Resources folder of the assembly that contains this
 * class, using a pack URI. The path comes in as the converter parameter. The static GetImageSource
 * wraps that conversion so that code can load an image without XAML.
 */
using System;
using System.Reflection;
using System.Windows.Data;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace GarbeNix.UI.Sql.Converters
{
    public class ResourceImageHelper : IValueConverter
    {
        public static ImageSource GetImageSource(string pathInImagesDirectory)
        {
            return new ResourceImageHelper().Convert(null,
                                                     typeof (ImageSource),
                                                     pathInImagesDirectory,
                                                     null) as ImageSource;
        }

        /// <summary>
        /// Convert a file path into an image source
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            var pathInImagesDir = parameter as string;
            if (pathInImagesDir == null)
            {
                return null;
            }

            if (!string.IsNullOrEmpty(pathInImagesDir) && pathInImagesDir[0] == '/')
            {
                pathInImagesDir = pathInImagesDir.Substring(1);
            }
            // GetExecutingAssembly is the assembly holding this code, so the images must be
            // resources of that same assembly.
            string assemblyName = Assembly.GetExecutingAssembly().GetName().Name;
            var uri =
                new Uri("pack://application:,,,/" + assemblyName + ";component/Resources/" + pathInImagesDir,
                        UriKind.Absolute);

            return new BitmapImage(uri);
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
