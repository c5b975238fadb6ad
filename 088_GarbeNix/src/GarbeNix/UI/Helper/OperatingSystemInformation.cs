using System;

namespace GarbeNix.UI.Helper
{
    /// <summary>
    /// Describes the operating system for usage reports.
    /// </summary>
    public static class OperatingSystemInformation
    {
        /// <summary>The operating system's name and version, as one line ended by a line break.</summary>
        public static string Name
        {
            get { return Environment.OSVersion.VersionString + Environment.NewLine; }
        }
    }
}
