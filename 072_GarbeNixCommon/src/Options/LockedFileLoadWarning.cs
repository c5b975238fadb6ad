/*
 * Load warning saying that a file, described by ContentDescription, was locked when it was to be
 * read. It bypasses the element-based base constructor, so the base element, type and value
 * properties stay null.
 */
namespace GarbeNix.Common.Options
{
    using System;
    using System.Globalization;

    public class LockedFileLoadWarning : LoadWarning
    {
        public LockedFileLoadWarning(string contentDescription, string fileName)
        {
            // Both arguments must be non-empty; an empty string also raises ArgumentNullException.
            if (string.IsNullOrEmpty(contentDescription))
            {
                throw new ArgumentNullException("contentDescription");
            }

            if (string.IsNullOrEmpty(fileName))
            {
                throw new ArgumentNullException("fileName");
            }
            ContentDescription = contentDescription;
            FileName = fileName;
        }

        public string ContentDescription { get; set; }

        /// <summary>
        /// Unlike ContentDescription, the file name can be set only through the constructor.
        /// </summary>
        public string FileName { get; private set; }

        public override string ToString()
        {
            return string.Format(CultureInfo.CurrentCulture, Resources.LockedFileLoadWarning_FileLocked, ContentDescription, FileName);
        }
    }
}
