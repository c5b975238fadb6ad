using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using ActivityLogs;
using GarbeNix.Common.Messages;
using GarbeNix.UI.Activities;
using Xunit;

namespace GarbeNix.UI.Extended.Tests
{
    // The store builds its paths with backslashes: under Mono this needs MONO_IOMAP=all, as .ci/run sets.
    public class ActivityLogTests
    {
        private static ActivityLog Log(string title, DateTime endUtc, params string[] messages)
        {
            var root = new ActivityMessageNode(title, StatusMessageType.Information);
            messages.ToList().ForEach(x => root.Add(x, StatusMessageType.Information));
            return new ActivityLog(endUtc.AddMinutes(-1), endUtc, title, root);
        }

        private static List<ActivityState> Search(ActivityLogSearchParameters parameters)
        {
            var found = new List<ActivityState>();
            var completed = new ManualResetEventSlim();
            var searcher = new ActivityLogSearcher();
            searcher.ActivityFound += (s, e) => found.Add(e.ActivityState);
            searcher.SearchCompleted += (s, e) => completed.Set();
            searcher.StartSearch(parameters);
            Assert.True(completed.Wait(10000));
            return found;
        }

        [Fact]
        public void RecordedLogsAreWrittenAndFoundByTitleMessageAndDate()
        {
            var directory = Path.Combine(Path.GetTempPath(), "ActivityLogs-" + Guid.NewGuid().ToString("N"));
            ActivityLogStore.SetLogDirectory(directory);
            try
            {
                var now = DateTime.UtcNow;
                ActivityLogStore.RecordActivityLog(Log("Nightly load", now, "Loaded 10 rows"));
                ActivityLogStore.RecordActivityLog(Log("Nightly load", now, "Loaded 99 rows"));
                ActivityLogStore.RecordActivityLog(Log("Schema compare", now.AddDays(-3), "Loaded 10 rows"));

                Assert.Equal(3, Directory.GetFiles(directory, "*.log.gz", SearchOption.AllDirectories).Length);

                var byTitleAndMessage = Search(new ActivityLogSearchParameters(null, null, "nightly", "10 ROWS", null));
                Assert.Equal("Nightly load", byTitleAndMessage.Single().Title);
                Assert.True(byTitleAndMessage.Single().IsFinished);

                var byDate = Search(new ActivityLogSearchParameters(now.AddDays(-1), null, null, "10 rows", null));
                Assert.Equal("Nightly load", byDate.Single().Title);
            }
            finally
            {
                Directory.Delete(directory, true);
            }
        }
    }
}
