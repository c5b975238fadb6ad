/*
 * Load warning for a theme that was skipped because a theme with the same name was already loaded.
 * It keeps the theme name and the file name, and ToString turns them into readable text.
 */
namespace GarbeNix.Common.Options
{
    using System;
    using System.Globalization;

    public class ThemeLoadWarning : LoadWarning
    {
        public ThemeLoadWarning(string themeName, string fileName)
        {
            // A null or empty file name is refused with ArgumentNullException, while themeName is
            // accepted even when null or empty.
            if (string.IsNullOrEmpty(fileName))
            {
                throw new ArgumentNullException("fileName");
            }

            ThemeName = themeName;
            FileName = fileName;
        }

        public string ThemeName
        {
            get;
            private set;
        }

        public string FileName
        {
            get;
            private set;
        }

        /// <summary>
        /// Formats with the current culture; a null ThemeName or FileName shows as nothing between
        /// its quotes.
        /// </summary>
        public override string ToString()
        {
            return string.Format(
                CultureInfo.CurrentCulture, 
                "Could not load the theme '{0}' from file '{1}' because there was already a theme loaded with the same name.", 
                this.ThemeName, 
                this.FileName);
        }
    }
}
