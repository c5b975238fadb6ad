#region Imports

using System;
using System.IO;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Interfaces;

#endregion

namespace GarbeNix.Common.FileTypes {
    /// <summary>
    ///   Describes a file type.
    /// </summary>
    public class FileType : IFileType {
        /// <summary>
        ///   Initializes a new instance of the <see cref = "GarbeNix.Common.FileTypes.FileType" /> class.
        /// </summary>
        /// <param name = "title">The friendly name.</param>
        /// <param name = "extension">The extension.</param>
        /// <exception cref = "ArgumentNullException">Thrown when extension has no value</exception>
        public FileType(string title, string extension) {
            // Both values are required, and an empty string is rejected with the same exception as
            // null.
            if (string.IsNullOrEmpty(title)) {
                throw new ArgumentNullException("title");
            }

            if (string.IsNullOrEmpty(extension)) {
                throw new ArgumentNullException("extension");
            }

            Title = title;
            Extension = extension;
        }

        /// <summary>
        ///   Determines whether the provided file meets the extension required tp
        ///   be of this type.
        /// </summary>
        /// <param name = "fileName">Name of the file.</param>
        /// <returns>
        ///   <c>true</c> if the extension is the same as this file type
        /// </returns>
        public bool Matches(string fileName) {
            // The dot is added here, so Extension must be stored without one. Case is ignored:
            // "a.DTSX" matches "dtsx". Only the last extension counts, so "a.dtsx.bak" does not
            // match.
            return string.Equals(Path.GetExtension(fileName), "." + Extension, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        ///   Gets the title.
        /// </summary>
        /// <value>
        ///   The title.
        /// </value>
        public string Title { get; private set; }

        /// <summary>
        ///   Gets the extension.
        /// </summary>
        /// <value>
        ///   The extension.
        /// </value>
        public string Extension { get; private set; }

        /// <summary>
        ///   Gets the filter.
        /// </summary>
        public string Filter {
            // Wraps this single type in an array so it can reuse the shared filter builder that
            // handles a list of types.
            get { return new[] { this }.GetFilter(); }
        }
    }
}
