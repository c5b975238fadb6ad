/*
 * Matching activity logs are searched on a background thread and reported through events.
 * StartSearch replaces any earlier search thread with a new one that runs Search. Search lists the
 * day folders under ActivityLogManager.LogDirectory, keeps those whose numeric names fall within
 * the date bounds, and loads each file in them. It keeps only the logs that searchParameters.Match
 * accepts, and raises ActivityLogFound for each one. A log that fails to load raises SearchError
 * and is skipped, any other exception raises SearchFailed, and SearchFinished is raised at the end
 * in every case. The _lock field guards _searchThread across the caller's thread and the search
 * thread.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Properties;

namespace GarbeNix.UI.Activities
{
    internal class ActivityLogSearcher
    {
        public event EventHandler<ActivityLogFoundEventArgs> ActivityLogFound;
        public event EventHandler<EventArgs> SearchFinished;
        public event EventHandler<ErrorEventArgs> SearchFailed;
        public event EventHandler<ErrorEventArgs> SearchError;

        /// <summary>
        /// These three delegates do the directory listing and log loading. The constructor points
        /// them at the file system and at ActivityLogManager.LoadActivityLog, and they can be
        /// replaced internally.
        /// </summary>
        internal Func<string, IEnumerable<string>> GetDirectories { get; set; }
        internal Func<string, IEnumerable<string>> GetDirectoryFiles { get; set; }
        internal Func<string, ActivityLog> LoadActivityLog { get; set; }

        private Thread _searchThread;
        private readonly object _lock = new object();

        public ActivityLogSearcher()
        {
            GetDirectories = path =>
            {
                if (!Directory.Exists(path)) return Enumerable.Empty<string>();

                return Directory.GetDirectories(path, "*.*");
            };

            GetDirectoryFiles = path => Directory.GetFiles(path, "*.*");

            LoadActivityLog = ActivityLogManager.LoadActivityLog;
        }

        public void StartSearch(ActivityLogSearchParameters searchParameters)
        {
            lock (_lock)
            {
                // The old thread is handed to SafeAbort before the field is reassigned. Once the
                // field is reassigned, the old search's finally block sees a different thread and
                // leaves the field alone.
                _searchThread.SafeAbort();
                _searchThread = new Thread(() => Search(searchParameters));
                _searchThread.Start();
            }
        }

        private static int GetDateNumber(DateTime dateTime)
        {
            // This packs a date as YYYYMMDD. Because month*100 stays below 10000 and day stays
            // below 100, a later day always gives a larger number, and the result matches the
            // yyyyMMdd folder names.
            return dateTime.Year*10000 + dateTime.Month*100 + dateTime.Day;
        }

        private static Predicate<int> GetDateNumberMatcher(DateTime? startDateTimeUtc, DateTime? endDateTimeUtc)
        {
            // The bounds are converted to local time first, because the day folders are named from
            // local end times.
            int? startDateTimeLocal = startDateTimeUtc.HasValue ? GetDateNumber(startDateTimeUtc.Value.ToLocalTime()) : (int?) null;
            int? endDateTimeLocal = endDateTimeUtc.HasValue ? GetDateNumber(endDateTimeUtc.Value.ToLocalTime()) : (int?)null;

            Predicate<int> predicate;
            if (startDateTimeLocal.HasValue && endDateTimeLocal.HasValue)
            {
                // Both ends are inclusive and the check works on whole days. A folder passes if
                // its day touches the range, whatever the time of day in the bounds.
                predicate = dateNumber => (dateNumber >= startDateTimeLocal.Value && dateNumber <= endDateTimeLocal.Value);
            }
            else if (startDateTimeLocal.HasValue)
            {
                predicate = dateNumber => (dateNumber >= startDateTimeLocal.Value);
            }
            else if (endDateTimeLocal.HasValue)
            {
                predicate = dateNumber => (dateNumber <= endDateTimeLocal.Value);
            }
            else
            {
                // With neither bound given, every numeric folder passes.
                predicate = _ => true;
            }

            return predicate;
        }
        
        private IEnumerable<string> GetMatchingFiles(DateTime? startDateTimeUtc, DateTime? endDateTimeUtc)
        {
           var matcher = GetDateNumberMatcher(startDateTimeUtc, endDateTimeUtc);

           var dateDirectories = GetDirectories(ActivityLogManager.LogDirectory);
           foreach (var directory in dateDirectories)
           {
               int directoryNumber;
               // Folders whose names do not parse as integers are skipped.
               if (int.TryParse(Path.GetFileName(directory), NumberStyles.Number, CultureInfo.InvariantCulture, out directoryNumber) && matcher(directoryNumber))
               {
                   // Because the method is an iterator, folders and files are only listed as the
                   // query in Search consumes them.
                   foreach (var file in GetDirectoryFiles(directory))
                   {
                       yield return file;
                   }
               }
           }
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "The point here is to catch any error while loading a log.")]
        private ActivityLog LoadActivityLogWithErrorRedirection(string fileName)
        {
            try
            {
                return LoadActivityLog(fileName);
            }
            catch (Exception ex)
            {
                SearchError.Raise(this, new ErrorEventArgs(new InvalidOperationException(
                    string.Format(CultureInfo.CurrentCulture, StringsExtended.ActivityLogSearcher_CouldNotLoadData, fileName, ex.Message), ex)));
                // Returning null here lets the where clause in Search drop a log that failed to
                // load, so one bad file does not end the search.
                return null;
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "The point here is to catch unforseen exceptions.")]
        private void Search(ActivityLogSearchParameters searchParameters)
        {
            try
            {
                // The query is lazy. Each file is loaded only when Each reaches it, so each
                // ActivityLogFound event fires as soon as its log has loaded.
                var logs = from log in GetMatchingFiles(searchParameters.StartDate, searchParameters.EndDate).Select(LoadActivityLogWithErrorRedirection)
                           where log != null && searchParameters.Match(log)
                           select log;

                var events = from log in logs
                             select new ActivityLogFoundEventArgs(new ActivityState(log));

                // Handlers are invoked on the search thread, not on the thread that called
                // StartSearch.
                events.Each(@event => ActivityLogFound.Raise(this, @event));
            }
            catch (ThreadAbortException) { /* We cancelled the thread */ }
            catch (Exception ex) { SearchFailed.Raise(this, new ErrorEventArgs(ex)); }
            finally
            {
                // The field is cleared only if this thread still owns it, so a newer search
                // started meanwhile keeps its reference. SearchFinished is raised after a cancel
                // or failure as well.
                lock (_lock) if (_searchThread == Thread.CurrentThread) _searchThread = null;
                SearchFinished.Raise(this);
            }
        }

        public void CancelSearch()
        {
            // The field is not cleared here; the finally block in Search clears it.
            lock (_lock) _searchThread.SafeAbort();
        }
    }
}
