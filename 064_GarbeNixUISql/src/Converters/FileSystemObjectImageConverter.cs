/*
 * Picks a 24x24 icon for a FileSystemObject in a WPF binding. The object's location type decides
 * the icon for folders, projects, instances, catalogs, solutions and drives. Only files are looked
 * at further, where the upper-cased extension of the name or full path selects a package, project,
 * solution or unit-test icon. Every image comes from ResourceImageHelper.GetImageSource, and any
 * unmatched case gets the generic file icon.
 */
using System;
using System.IO;
using System.Windows;
using System.Windows.Data;
using System.Windows.Media;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.UI.Sql.Converters
{
    public class FileSystemObjectImageConverter : IValueConverter
    {
        /// <summary>
        /// Convert a file system object to a foldery image source
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            var fsObject = value as FileSystemObject;
            if (fsObject == null)
            {
                // UnsetValue rather than null lets the binding fall back to its FallbackValue or
                // default when the value is not a FileSystemObject or the target is not an
                // ImageSource.
                return DependencyProperty.UnsetValue;
            }

            if (targetType != typeof(ImageSource))
            {
                return DependencyProperty.UnsetValue;
            }

            switch (fsObject.SsisLocationType)
            {
                case FileSystemObjectType.Folder:
                case FileSystemObjectType.SsisCatalogFolder:
                    return ResourceImageHelper.GetImageSource("FolderOpen_24x24.png");
                case FileSystemObjectType.File:
                case FileSystemObjectType.SsisCatalogFile:
                    // Plain and catalog files leave the switch here so that the extension can pick
                    // the icon below; every other case returns directly.
                    break;
                case FileSystemObjectType.SsisProject:
                case FileSystemObjectType.SsisCatalogProject:
                    return ResourceImageHelper.GetImageSource("Project_24x24.png");
                case FileSystemObjectType.SqlServerInstance:
                    return ResourceImageHelper.GetImageSource("Database_24x24.png");
                case FileSystemObjectType.SsisCatalog:
                    return ResourceImageHelper.GetImageSource("Catalog_24x24.png");
                case FileSystemObjectType.SsisSolution:
                    return ResourceImageHelper.GetImageSource("VisualStudio_24x24.png");
                case FileSystemObjectType.Drive:
                    return ResourceImageHelper.GetImageSource("Drive_24x24.png");
                default:
                    return ResourceImageHelper.GetImageSource("File_24x24.png");
            }

            try
            {
                // Objects stored in the SSIS catalog are judged by Name and all others by
                // FullPath; e.g. a FullPath ending in "Load.dtsx" gives ".dtsx", which is
                // upper-cased to ".DTSX" and selects the package icon.
                string extension = Path.GetExtension(fsObject.Location == PackageLocation.SsisCatalog
                                                         ? fsObject.Name
                                                         : fsObject.FullPath);

                extension = extension == null ? String.Empty : extension.ToUpperInvariant();

                switch (extension)
                {
                    case ".DTSX":
                        return ResourceImageHelper.GetImageSource("Package_24x24.png");
                    case ".DTPROJ":
                        return ResourceImageHelper.GetImageSource("Project_24x24.png");
                    case ".SLN":
                        return ResourceImageHelper.GetImageSource("VisualStudio_24x24.png");
                    case ".SSISUNIT":
                        return ResourceImageHelper.GetImageSource("SsisUnitTest_24x24.png");
                    default:
                        return ResourceImageHelper.GetImageSource("File_24x24.png");
                }
            }
            catch (ArgumentException)
            {
                // Path.GetExtension can throw ArgumentException for a path with invalid
                // characters; such objects still get the generic file icon.
                return ResourceImageHelper.GetImageSource("File_24x24.png");
            }
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
