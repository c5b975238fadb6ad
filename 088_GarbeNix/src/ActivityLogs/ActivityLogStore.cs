using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using System;
using System.IO;
using System.Text;

namespace ActivityLogs
{
    /// <summary>
    /// Defines a static class that provides utilities for reading and writing to an activity log.
    /// </summary>
    internal static class ActivityLogStore
    {
        #region Private Static Fields
        /// <summary>
        /// Defines a lock for protecting the log file writing.
        /// </summary>
        private static readonly object logLock = new object();

        #endregion Private Static Fields

        #region Internal Static Properties

        /// <summary>
        /// Gets or sets the activity log directory.
        /// </summary>
        internal static string LogDirectory { get; set; } = CoreStorageProvider.Path + @"ActivityLogs\";

        #endregion Internal Static Properties

        #region Public Static Methods


        /// <summary>
        /// Loads an activity log from the specified file.
        /// </summary>
        /// <param name="fileName">The file name.</param>
        /// <returns></returns>
        public static ActivityLog LoadActivityLog(string fileName)
        {
            // Loading takes the same lock as recording, so a log is not read while a file is being
            // written in this process.
            lock (logLock)
            {

                ActivityLog log = new ActivityLog();

                log.LoadContentFrom(fileName, true);

                return log;
            }
        }

        /// <summary>
        /// Records the activity log.
        /// </summary>
        /// <param name="log">The log.</param>
        public static void RecordActivityLog(ActivityLog log)
        {
            lock (logLock)
            {
                // Building the name, making it unique and writing all happen inside the lock, so
                // two logs that finish in the same second are given different names.
                string fullyQualifiedPath = BuildFilePath(log);

                fullyQualifiedPath = FileHelper.GetUniqueFileName(fullyQualifiedPath, ".log.gz");

                FileHelper.EnsureDirectoryExistsForFile(fullyQualifiedPath);

                log.SaveContentTo(fullyQualifiedPath, true);
            }
        }

        /// <summary>
        /// Sets the log directory.
        /// </summary>
        /// <param name="path">The path.</param>
        /// <exception cref="System.ArgumentNullException">path</exception>
        public static void SetLogDirectory(string path)
        {
            if (String.IsNullOrEmpty(path))
            {
                throw new ArgumentNullException("path");
            }

            // A trailing backslash is added if missing, because BuildFilePath appends the folder
            // name directly after the directory.
            LogDirectory = ((path.EndsWith(@"\", StringComparison.Ordinal)) ? path : path + @"\");
        }

        #endregion Public Static Methods

        #region Private Static Methods

        /// <summary>
        /// Builds the file path.
        /// </summary>
        /// <param name="log">The log.</param>
        /// <returns></returns>
        private static string BuildFilePath(ActivityLog log)
        {
            StringBuilder pathBuilder = new StringBuilder(128);

            // Files are grouped into one folder per local day, named with the local time and a
            // safe form of the title. For example, a log ending at 14:03:07 goes into a "yyyyMMdd"
            // folder as "140307" plus the title.
            pathBuilder
                .Append(LogDirectory)
                .Append(log.EndDateTimeUtc.ToLocalTime().ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture))
                .Append(@"\\")
                .Append(log.EndDateTimeUtc.ToLocalTime().ToString("HHmmss", System.Globalization.CultureInfo.InvariantCulture))
                .Append(".")
                .Append(log.ActivityTitle.GetSafeFileName('_'));

            return pathBuilder.ToString();
        }

        #endregion Private Static Methods
    }
}
