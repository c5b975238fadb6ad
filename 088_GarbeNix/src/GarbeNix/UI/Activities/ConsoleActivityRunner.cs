/*
 * Runs one activity at the console, echoing its title, status lines and progress, and records an
 * ActivityLog when it ends. An exception from the activity becomes an error root message instead
 * of escaping, so the log is written after success and failure alike.
 */
#define CODE_ANALYSIS

using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using ActivityLogs;
using GarbeNix.Common;
using GarbeNix.Common.Events;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Messages;

namespace GarbeNix.UI.Activities
{
    public class ConsoleActivityRunner : IActivityRunner
    {
        private const int ProgressReportInterval = 5;
        private readonly IActivity _activity;
        private Action<ActivityLog> _recordActivityLog;
        /// <summary>
        /// The next percentage that triggers a progress line; it only rises, by one interval for
        /// each line printed.
        /// </summary>
        private int _nextProgressReportPercentage = ProgressReportInterval;

        public ConsoleActivityRunner(IActivity activity)
        {
            if (activity == null)
            {
                throw new ArgumentNullException("activity");
            }

            _activity = activity;
            // Logs go to ActivityLogStore unless the internal RecordActivityLog property is set to
            // another sink.
            RecordActivityLog = ActivityLogStore.RecordActivityLog;
        }

        internal Action<ActivityLog> RecordActivityLog
        {
            get { return _recordActivityLog; }
            set { _recordActivityLog = value; }
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Supposed to catch all errors")]
        public void Run()
        {
            _activity.StatusUpdated += ActivityStatusUpdated;
            _activity.ProgressUpdated += ActivityProgressUpdated;

            Console.WriteLine(_activity.Title);

            // Taken before the try so the finally block can pair it with the end time.
            DateTime startTime = DateTime.UtcNow;
            try
            {
                _activity.Run();
            }
            catch (Exception e)
            {
                _activity.AddRootMessage(string.Format(CultureInfo.CurrentCulture, ActivityMessages.ActivityManager_ActivityFailed, e.Message), StatusMessageType.Error).Add(e);
            }
            finally
            {
                DateTime endTime = DateTime.UtcNow;
                // This runs in finally, so a log whose message tree holds any error added above is
                // recorded after success or failure.
                RecordActivityLog.Raise(new ActivityLog(startTime, endTime, _activity.Title, _activity.RootMessageNode));
            }

            _activity.StatusUpdated -= ActivityStatusUpdated;
            _activity.ProgressUpdated -= ActivityProgressUpdated;
        }

        private void ActivityProgressUpdated(object sender, ProgressEventArgs progressEventArgs)
        {
            // The threshold moves by only 5 per line. With it at 5, an event at 12 prints and
            // moves it to 10, so an event at 13 prints as well.
            if (progressEventArgs.PercentComplete >= _nextProgressReportPercentage)
            {
                _nextProgressReportPercentage += ProgressReportInterval;
                Console.WriteLine(new string(' ', 2) + ImageResources.ConsoleActivityRunner_PercentComplete, progressEventArgs.PercentComplete);
            }
        }

        private void ActivityStatusUpdated(object sender, EventArgs eventArgs)
        {
            int level = _activity.LastStatusMessageLevel;
            string message = _activity.LastStatusMessage;
            // Indents two spaces per level, so level 2 gives four spaces.
            Console.WriteLine(new string(' ', level * 2) + message);
        }
    }
}
