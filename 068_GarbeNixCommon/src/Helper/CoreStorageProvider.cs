/*
 * Supplies the per-user roaming application data folder and the machine-wide common application
 * data folder, each with a GarbeNix subfolder joined by a backslash.
 */
namespace GarbeNix.Common.Helper
{
    using System;

    /// <summary>
    /// This class provides the folders used for storing data.
    /// </summary>
    public static class CoreStorageProvider
    {
        #region Properties

        public static string Path
        {
            get { return UserStoragePath + @"\GarbeNix"; }
        }

        public static string SharedDataPath
        {
            get { return AllUsersAppDataPath + @"\GarbeNix"; }
        }

        #endregion

        #region Fields
        
        /// <summary>
        /// Resolved once during type initialization, before either property is first read.
        /// </summary>
        private static readonly string UserStoragePath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData); 

        private static readonly string AllUsersAppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);

        #endregion Fields
    }
}
