/*
 * Activity logs are stored as files under a configurable root directory, one subfolder per local
 * calendar day of the log's end time. RecordActivityLog builds the target name, makes it unique,
 * creates the folder and saves the log. LoadActivityLog reads a log back from a given file. Both
 * share one lock, so a save and a load never run at the same time.
 */
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Text;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.UI.Properties;

namespace GarbeNix.UI.Activities
{
    internal static class ActivityLogManager
    {
        private static string logDirectory = CoreStorageProvider.Path + @"ActivityLogs\";
        internal static string LogDirectory
        {
            get { return logDirectory; }
            set
            {
                logDirectory = value;
            }
        }
        private static readonly object Lock = new object();

        /// <summary>
        /// A null or empty path is rejected. A trailing backslash is added when missing, so
        /// "C:\Logs" becomes "C:\Logs\", because GetArchiveFileName appends the day folder directly
        /// after it.
        /// </summary>
        public static void SetLogDirectory(string path)
        {
            if (string.IsNullOrEmpty(path)) throw new System.ArgumentNullException("path");
            LogDirectory = path.EndsWith(@"\", System.StringComparison.Ordinal) ? path : path + @"\";
        }

        public static void RecordActivityLog(ActivityLog log)
        {
            lock (Lock)
            {
                var archiveFileName = GetArchiveFileName(log);

                // Ensure unique, so we append the .gz extension to avoid the unique suffix ordering overlap .gz then .1.log and I can't set the search order.
                archiveFileName = archiveFileName.GetUniqueFileName(@".log.gz");
                archiveFileName.EnsureDirectoryExistsForFile();

                log.SaveContentTo(archiveFileName, true);
            }
        }

        public static ActivityLog LoadActivityLog(string fileName)
        {
            lock (Lock)
            {
                var log = new ActivityLog();
                log.LoadContentFrom(fileName, true);
                return log;
            }
        }

        /// <summary>
        /// The path is built from the log's end time converted to local time. The day folder uses
        /// yyyyMMdd, which ActivityLogSearcher parses as an integer. The file name starts with
        /// HHmmss, so a log that ended at 14:05:09 gets a name beginning with "140509.", followed
        /// by the title.
        /// </summary>
        private static string GetArchiveFileName(ActivityLog log)
        {
            StringBuilder builder = new StringBuilder(128);

            builder.Append(LogDirectory);
            builder.Append(log.EndDateTimeUtc.ToLocalTime().ToString("yyyyMMdd", CultureInfo.InvariantCulture));

            builder.Append(@"\");
            builder.Append(@"\");
            builder.Append(log.EndDateTimeUtc.ToLocalTime().ToString("HHmmss", CultureInfo.InvariantCulture));
            builder.Append(@".");
            // The title is passed through GetSafeFileName with '_' as the replacement character
            // before it becomes part of the file name.
            builder.Append(log.ActivityTitle.GetSafeFileName('_'));

            return builder.ToString();
        }
    }
}
