/*
 * A load warning for a hotkeys file that could not be found, carrying only the file name and
 * formatting its own message.
 */
using System;
using System.Globalization;

namespace GarbeNix.Common.Options
{
    public class HotkeysFileLoadWarning : LoadWarning
    {
        public HotkeysFileLoadWarning(string fileName)
        {
            if (string.IsNullOrEmpty(fileName))
            {
                // Empty names are refused as well, with the same exception type.
                throw new ArgumentNullException("fileName");
            }

            FileName = fileName;
        }

        public string FileName { get; private set; }

        public override string ToString()
        {
            return String.Format(CultureInfo.CurrentCulture, Strings.HotkeysFile_CouldNotBeFound, FileName);
        }
    }
}
