using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Threading;
using GarbeNix.Common.Helper;

namespace GarbeNix.UI.Extensibility.Reporting
{
	/// <summary>
	/// Implements the logic to enqueue reports and dequeue them for submission.
	/// </summary>
	public static class UsageReportQueueManager
	{
		/// <summary>
		/// Queue files live in one folder and are named by the report end time in yyyyMMddHHmmss;
		/// GetUniqueFileName separates reports sharing a second.
		/// </summary>
		private static readonly string s_ReportsQueuePath = string.Concat(CoreStorageProvider.Path, "\\\\QueuedUsageReports");
		private static bool dequeueInProcess;

		/// <summary>
		/// Adds a report to the queue.
		/// </summary>
		/// <param name="report">The report.</param>
		[System.ComponentModel.Localizable(false)]
		public static void AddToQueue(UsageReport report)
		{
			if (report == null)
			{
				throw new ArgumentNullException("report");
			}
			// ToString on the report here does not move EndDateUtc, but SaveContentTo may,
			// depending on which ToXElement it calls.
			var fileName = s_ReportsQueuePath + "\\" + report.EndDateUtc.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture) + ".xml";
			fileName.EnsureDirectoryExistsForFile();
			var nextFileName = fileName.GetUniqueFileName();
			report.SaveContentTo(nextFileName);
		}

		/// <summary>
		/// Starts the dequeue process on any reports found in the queue.
		/// </summary>
		/// <param name="submitter">The report submitter.</param>
		public static void StartDequeueProcess(IReportSubmitter submitter)
		{
			// The flag is only set once the new thread runs and is not synchronized, so two quick
			// calls can both start a thread and submit the same files.
			if (!dequeueInProcess && Directory.Exists(s_ReportsQueuePath))
			{
				var fileNames = Directory.GetFiles(s_ReportsQueuePath, "*.xml", SearchOption.TopDirectoryOnly);
				new Thread(() => SubmitReports(submitter, fileNames)).Start();
			}
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Injected submitter could throw any exception")]
		private static void SubmitReports(IReportSubmitter submitter, IEnumerable<String> fileNames)
		{
			// Any exception from loading or submitting stops the whole run; the remaining files
			// wait for the next call.
			dequeueInProcess = true;
			try
			{
				foreach (var fileName in fileNames)
				{
					var report = new UsageReport();
					report.LoadContentFrom(fileName);

					// A file is deleted only when the submitter accepts it; a rejected report
					// stays queued and is sent again later.
					if (submitter.SubmitUsageReport(report))
					{
						File.Delete(fileName);
					}
				}
			}
			catch
			{
				// Nothing to do.
			}
			finally
			{
				dequeueInProcess = false;
			}
		}
	}
}
