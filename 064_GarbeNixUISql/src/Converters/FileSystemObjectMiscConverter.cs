/*
 * Decides whether a size display is shown for a FileSystemObject. It returns Collapsed only when
 * the target is Visibility, the parameter is exactly the string "size", and the object is a SQL
 * Server instance, a folder, a catalog folder or a catalog. Every other input, including a null
 * value or a null parameter, gives Visible.
 */
using System;
using System.Windows;
using System.Windows.Data;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.UI.Sql.Converters
{
    public class FileSystemObjectMiscConverter : IValueConverter
    {
        /// <summary>
        /// Various information regarding File System Objects
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            var fsObject = value as FileSystemObject;
            if (fsObject == null)
            {
                return Visibility.Visible;
            }

            if (parameter == null)
            {
                return Visibility.Visible;
            }

            if (targetType == typeof(Visibility))
            {
                var checkThis = parameter as string;
                // The comparison is case-sensitive, so "Size" or any parameter that is not a
                // string leaves the element visible.
                if (string.IsNullOrEmpty(checkThis) || checkThis != "size")
                {
                    return Visibility.Visible;
                }
                switch (fsObject.SsisLocationType)
                {
                    case FileSystemObjectType.SqlServerInstance:
                    case FileSystemObjectType.Folder:
                    case FileSystemObjectType.SsisCatalogFolder:
                    case FileSystemObjectType.SsisCatalog:
                        return Visibility.Collapsed;
                }
            }

            return Visibility.Visible;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
