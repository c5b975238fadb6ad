using System;
using System.Globalization;
using System.IO;

namespace GarbeNix.Common.Helper
{
    /// <summary>
    /// File and folder name helpers.
    /// </summary>
    public static class FileHelper
    {
        /// <summary>Creates the folder that is to hold the file, when it does not exist yet.</summary>
        public static void EnsureDirectoryExistsForFile(this string fileName)
        {
            if (string.IsNullOrEmpty(fileName))
            {
                throw new ArgumentNullException("fileName");
            }

            var directory = Path.GetDirectoryName(Path.GetFullPath(fileName));
            if (!string.IsNullOrEmpty(directory) && !Directory.Exists(directory))
            {
                Directory.CreateDirectory(directory);
            }
        }

        /// <summary>
        /// Returns <paramref name="path"/> + <paramref name="extension"/>, or, when that file exists,
        /// the first free name of the form path (n) + extension.
        /// </summary>
        public static string GetUniqueFileName(string path, string extension)
        {
            if (string.IsNullOrEmpty(path))
            {
                throw new ArgumentNullException("path");
            }

            extension = extension ?? string.Empty;
            var candidate = path + extension;
            for (var counter = 1; File.Exists(candidate); counter++)
            {
                candidate = string.Format(CultureInfo.InvariantCulture, "{0} ({1}){2}", path, counter, extension);
            }

            return candidate;
        }

        /// <summary>True when the name is not empty and holds no character that is invalid in a path.</summary>
        public static bool IsValidFolderName(string folderName)
        {
            return !string.IsNullOrWhiteSpace(folderName) && folderName.IndexOfAny(Path.GetInvalidPathChars()) < 0;
        }

        /// <summary>True when the path is valid and its file name part holds no invalid character.</summary>
        public static bool IsValidFileName(string fileName)
        {
            if (!IsValidFolderName(fileName))
            {
                return false;
            }

            var name = Path.GetFileName(fileName);
            return !string.IsNullOrEmpty(name) && name.IndexOfAny(Path.GetInvalidFileNameChars()) < 0;
        }
    }
}
