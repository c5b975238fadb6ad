using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using GarbeNix.Common.Interfaces;

namespace GarbeNix.Common.Helper
{
    /// <summary>
    /// File name helpers that the feature tabs and the usage report queue call.
    /// </summary>
    public static class FileNameExtensions
    {
        /// <summary>The extension (without a dot) of the first file type, or an empty string.</summary>
        public static string GetDefaultExtension(this IEnumerable<IFileType> fileTypes)
        {
            if (fileTypes == null)
            {
                throw new ArgumentNullException("fileTypes");
            }

            var first = fileTypes.FirstOrDefault();
            return first == null ? string.Empty : first.Extension;
        }

        /// <summary>
        /// The file name itself when no such file exists, else the first free name of the form
        /// "name (n).ext" in the same folder, so that the extension stays last.
        /// </summary>
        public static string GetUniqueFileName(this string fileName)
        {
            if (string.IsNullOrEmpty(fileName))
            {
                throw new ArgumentNullException("fileName");
            }

            var extension = Path.GetExtension(fileName);
            var stem = fileName.Substring(0, fileName.Length - extension.Length);
            var candidate = fileName;
            for (var counter = 1; File.Exists(candidate); counter++)
            {
                candidate = string.Format(CultureInfo.InvariantCulture, "{0} ({1}){2}", stem, counter, extension);
            }

            return candidate;
        }
    }
}
