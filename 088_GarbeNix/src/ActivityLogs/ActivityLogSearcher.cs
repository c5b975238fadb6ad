/*
 * Searches the activity log store on a background thread and reports each log that matches the
 * search parameters. Day directories whose numeric names fall in the requested local date range
 * are picked, each of their files is loaded and filtered, and ActivityFound is raised for every
 * match. StartSearch swaps the running thread under a lock, and Search releases that field when it
 * ends, then raises SearchCompleted. A file that fails to load is reported through LoadFailed and
 * skipped, while any other error ends the search with SearchFailed.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Activities;

namespace ActivityLogs
{
	internal class ActivityLogSearcher
	{
		/// <summary>
		/// Thread of the current search, or null once it has finished; read and replaced only under
		/// lockerSearchThreadProperty.
		/// </summary>
		private Thread searchThread;

		public ActivityLogSearcher()
		{
			// A missing log directory yields no directories instead of an exception, so the search
			// finds nothing and simply completes.
			this.GetDirectories = path =>
			{
				if (!Directory.Exists(path))
				{
					return Enumerable.Empty<string>();
				}

				return Directory.GetDirectories(path, "*.*");
			};
			this.GetDirectoryFiles = path => Directory.GetFiles(path, "*.*");
			this.LoadActivityLog = path => ActivityLogStore.LoadActivityLog(path);
		}

		public event EventHandler<ActivityStateEventArgs> ActivityFound;

		public event EventHandler<ErrorEventArgs> LoadFailed;

		public event EventHandler<ErrorEventArgs> SearchFailed;

		public event EventHandler<EventArgs> SearchCompleted;

		internal Func<string, IEnumerable<string>> GetDirectories { get; set; }

		internal Func<string, IEnumerable<string>> GetDirectoryFiles { get; set; }

		internal Func<string, ActivityLog> LoadActivityLog { get; set; }

		private readonly object lockerSearchThreadProperty = new object();

		/// <summary>
		/// Cancels the search.
		/// </summary>
		public void CancelSearch()
		{
			lock (this.lockerSearchThreadProperty)
			{
				this.searchThread.SafeAbort();
			}
		}

		/// <summary>
		/// An earlier search is aborted before the new thread starts, and all events of the new
		/// search are raised on that thread, not on the caller's.
		/// </summary>
		public void StartSearch(ActivityLogSearchParameters searchParameters)
		{
			lock (this.lockerSearchThreadProperty)
			{
				this.searchThread.SafeAbort();
				this.searchThread = new Thread(() => this.Search(searchParameters));
				this.searchThread.Start();
			}
		}

		private static int GetDateNumber(DateTime dateTime)
		{
			// Month is at most 12 and day at most 31, so they add at most 1231, below 10000; month
			// 3 day 7 adds 307 to year times 10000, and integer order then equals calendar order.
			return (dateTime.Year * 10000) + (dateTime.Month * 100) + dateTime.Day;
		}

		private static Predicate<int> CreateDateNumberMatcher(DateTime? startDateTimeUtc, DateTime? endDateTimeUtc)
		{
			// Miss any directories outside the date range.
			var startDateTimeLocal = startDateTimeUtc == null ? null : (int?)GetDateNumber(startDateTimeUtc.Value.ToLocalTime());
			// Bounds are moved to local time before packing because the day directories carry
			// local dates; a null bound leaves that side open.
			var endDateTimeLocal = endDateTimeUtc == null ? null : (int?)GetDateNumber(endDateTimeUtc.Value.ToLocalTime());

			Predicate<int> dateNumberPredicate;

			if (startDateTimeLocal.HasValue && endDateTimeLocal.HasValue)
			{
				dateNumberPredicate = dateNumber => dateNumber >= startDateTimeLocal.Value && dateNumber <= endDateTimeLocal.Value;
			}
			else if (startDateTimeLocal.HasValue)
			{
				dateNumberPredicate = dateNumber => dateNumber >= startDateTimeLocal.Value;
			}
			else if (endDateTimeLocal.HasValue)
			{
				dateNumberPredicate = dateNumber => dateNumber <= endDateTimeLocal.Value;
			}
			else
			{
				dateNumberPredicate = dateNumber => true;
			}

			return dateNumberPredicate;
		}

		private IEnumerable<string> GetApplicableActivityLogFilePaths(DateTime? startDateTimeUtc, DateTime? endDateTimeUtc)
		{
			var dateNumberPredicate = CreateDateNumberMatcher(startDateTimeUtc, endDateTimeUtc);

			// Note, directories are in the local date time zone.
			foreach (var directory in this.GetDirectories(ActivityLogStore.LogDirectory))
			{
				int dateNumber;

				// Directories whose names are not numbers are skipped, and the range test works on
				// whole days, inclusive at both ends.
				if (!int.TryParse(Path.GetFileName(directory), NumberStyles.Number, CultureInfo.InvariantCulture, out dateNumber)
					|| !dateNumberPredicate(dateNumber))
				{
					continue;
				}

				foreach (var filePath in this.GetDirectoryFiles(directory))
				{
					yield return filePath;
				}
			}
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "The point here is to catch any error while loading a log.")]
		private ActivityLog SafeLoadActivityLog(string filePath)
		{
			try
			{
				return this.LoadActivityLog(filePath);
			}
			catch (Exception exception)
			{
				// Keep any error from a file from stopping the loading process.
				this.LoadFailed.Raise(this, new ErrorEventArgs(new InvalidOperationException(string.Format(CultureInfo.CurrentCulture, ActivityMessages.ActivityLogSearcher_CouldNotLoadData, filePath, exception.Message), exception)));
				// Null marks an unreadable file; Search drops nulls, so one bad file does not end
				// the search.
				return null;
			}
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "The point here is to catch unforseen exceptions.")]
		private void Search(ActivityLogSearchParameters searchParameters)
		{
			try
			{
				// The chain is lazy: directories are listed and each file is loaded, matched and
				// reported one at a time, all inside this try.
				GetApplicableActivityLogFilePaths(searchParameters.StartDate, searchParameters.EndDate)
					.Select(this.SafeLoadActivityLog)
					.Where(log => log != null && searchParameters.Match(log))
					.Select(x => new ActivityStateEventArgs(new ActivityState(x)))
					.Each(@event => this.ActivityFound.Raise(this, @event));
			}
			catch (ThreadAbortException)
			{
			}
			catch (Exception exception)
			{
				this.SearchFailed.Raise(this, new ErrorEventArgs(exception));
			}
			finally
			{
				lock (this.lockerSearchThreadProperty)
				{
					// A newer StartSearch may already have stored another thread here, so only the
					// thread that still owns the field clears it.
					if (this.searchThread == Thread.CurrentThread)
					{
						this.searchThread = null;
					}
				}

				// Raised on every exit path, including abort and failure.
				this.SearchCompleted.Raise(this);
			}
		}
	}
}
