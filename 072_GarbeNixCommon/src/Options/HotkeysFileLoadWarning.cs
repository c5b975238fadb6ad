/*
 * Load warning reporting that a hotkeys file could not be read. It uses the parameterless base
 * constructor, so only FileName is set and the base element, type and value properties stay null.
 */
namespace GarbeNix.Common.Options
{
    using System;
    using System.Globalization;

    public class HotkeysFileLoadWarning : LoadWarning
    {
        public HotkeysFileLoadWarning(string fileName)
        {  
            if (string.IsNullOrEmpty(fileName))
            {
                throw new ArgumentNullException("fileName");
            }

            FileName = fileName;
        }

        public string FileName { get; private set; }

        public override string ToString()
        {
            return string.Format(CultureInfo.CurrentCulture, Resources.HotKeysFileLoadWarning_FileCorrupt, FileName);
        }
    }
}
