using System;
using JetBrains.Annotations;

namespace GarbeNix.Common.Helper
{
    /// <summary>
    /// A provider that returns the current path that hosts storage directories.
    /// </summary>
    [PublicAPI]
    public static class CoreStorageProvider
    {
        /// <summary>
        /// The application data path for the current user (%APPDATA%).
        /// </summary>
        private static readonly String _userStoragePath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);

        /// <summary>
        /// The application data path for all users (%ALLUSERSPROFILE%\Application Data).
        /// </summary>
        private static readonly String _sharedStoragePath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);

        /// <summary>
        /// The path that hosts user storage directories.
        /// </summary>
        public static String Path
        {
            get
            {
                // The per-user root ends with a backslash, so callers can append a folder name
                // directly.
                return _userStoragePath + @"\GarbeNix\Core\";
            }
        }

        /// <summary>
        /// The path that hosts shared storage directories.
        /// </summary>
        public static String SharedDataPath
        {
            get
            {
                // Same layout as Path, but under the all-users data folder, so data here is shared
                // by every account on the machine.
                return _sharedStoragePath + @"\GarbeNix\Core\";
            }
        }
    }
}
