using System;
using System.IO;
using GarbeNix.Common.Collections.Generic;

namespace GarbeNix.Common.Helper
{
    /// <summary>
    /// File forms of <see cref="IPersistableCollection"/>'s stream methods (recent files, options).
    /// </summary>
    public static class PersistableCollectionExtensions
    {
        /// <summary>Writes the collection to the file, replacing it; missing folders are created.</summary>
        public static void SaveContentTo(this IPersistableCollection collection, string fileName)
        {
            if (collection == null)
            {
                throw new ArgumentNullException("collection");
            }

            if (string.IsNullOrEmpty(fileName))
            {
                throw new ArgumentNullException("fileName");
            }

            FileHelper.EnsureDirectoryExistsForFile(fileName);
            using (var stream = new FileStream(fileName, FileMode.Create, FileAccess.Write))
            {
                collection.SaveContentTo(stream);
            }
        }

        /// <summary>Reads the collection from an existing file.</summary>
        public static void LoadContentFrom(this IPersistableCollection collection, string fileName)
        {
            if (collection == null)
            {
                throw new ArgumentNullException("collection");
            }

            if (string.IsNullOrEmpty(fileName))
            {
                throw new ArgumentNullException("fileName");
            }

            using (var stream = new FileStream(fileName, FileMode.Open, FileAccess.Read))
            {
                collection.LoadContentFrom(stream);
            }
        }
    }
}
