using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using ActivityLogs;
using GarbeNix.Common.Messages;
using GarbeNix.UI.Activities;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GarbeNix.UI.Extended.Tests
{
    /// <summary>Steps through a number of messages, sleeping between them; cancelled by the base class (thread abort).</summary>
    internal class StepActivity : ActivityBase
    {
        private readonly int steps;

        public StepActivity(string title, int steps) : base(Guid.NewGuid(), title)
        {
            this.steps = steps;
        }

        public readonly ManualResetEventSlim Started = new ManualResetEventSlim();

        public override bool ShowsProgress => true;

        protected override void RunProcessInternal()
        {
            Started.Set();
            for (var i = 1; i <= steps; i++)
            {
                AddRootMessage("Step " + i, StatusMessageType.Information);
                OnProgressUpdated(i * 100 / steps);
                Thread.Sleep(20);
            }
        }
    }

    public class ActivityManagerTests
    {
        // The first manager of the process is the one that runs activities; it is kept for all tests.
        private static readonly List<ActivityLog> Recorded = new List<ActivityLog>();
        private static readonly ActivityManager Manager = new ActivityManager { RecordActivityLog = log => { lock (Recorded) Recorded.Add(log); } };

        private static ActivityLog RunToEnd(StepActivity activity, Action<StepActivity> whileRunning)
        {
            GC.KeepAlive(Manager);
            var done = new ManualResetEventSlim();
            ActivityManager.Start(activity, a => done.Set());
            Assert.True(activity.Started.Wait(10000));
            whileRunning(activity);
            Assert.True(done.Wait(10000));
            lock (Recorded) return Recorded.Single(x => x.ActivityTitle == activity.Title);
        }

        [Fact]
        public void RunsAnActivityToCompletionAndRecordsItsLog()
        {
            var activity = new StepActivity("Copy tables " + Guid.NewGuid(), 3);

            var log = RunToEnd(activity, a => { });

            var texts = log.RootMessageNode.Select(x => x.Text).ToList();
            Assert.Equal(new[] { ActivityMessages.ActivityBase_ActivityStarting, "Step 1", "Step 2", "Step 3", ActivityMessages.ActivityBase_ActivityCompleted }, texts);
            Assert.True(log.EndDateTimeUtc >= log.StartDateTimeUtc);
        }

        [Fact]
        public void CancellingARunningActivityAbortsItAndRecordsTheAbort()
        {
            var activity = new StepActivity("Long load " + Guid.NewGuid(), 1000);

            var log = RunToEnd(activity, a => a.Cancel());

            var texts = log.RootMessageNode.Select(x => x.Text).ToList();
            Assert.Equal(ActivityMessages.ActivityManager_ActivityWasAborted, texts.Last());
            Assert.DoesNotContain(ActivityMessages.ActivityBase_ActivityCompleted, texts);
            Assert.True(texts.Count < 1000);
        }
    }
}
