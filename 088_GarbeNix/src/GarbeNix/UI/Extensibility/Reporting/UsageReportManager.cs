/*
 * Keeps a usage report in an XML file under the core storage path, and loads, changes and saves
 * the whole file for each recorded event. The static Register methods only post events to
 * GlobalEventRouter. Each instance subscribes to those events and to activity create and finish
 * events in its constructor. Every handler and instance method goes through RunReportAction, which
 * holds a per-instance lock across the load, change and save, so calls from different threads on
 * one manager do not lose each other's updates. At save time, a report whose period started more
 * than seven days earlier is queued for submission and reset before the file is written.
 */
using System;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Activities;
using GarbeNix.UI.Events;
using GarbeNix.UI.Events.Global;
using System.IO;
using System.Xml;

namespace GarbeNix.UI.Extensibility.Reporting
{
    public class UsageReportManager
    {
        /// <summary>
        /// The delegates are kept in fields, so the exact instances passed to SubscribeTo stay
        /// reachable from the manager.
        /// </summary>
        private readonly Action<ActivityStateActivityFinished> m_ApplicationActivityFinishedAction;
        private readonly Action<ActivityStateCreated> m_ApplicationActivityStartedAction;
        private readonly Action<FeatureCheckpointRegistered> m_FeatureCheckpointAction;
        private readonly Action<FeatureExtraInformationRegistered> m_FeatureExtraInformationAction;
        private readonly string m_FileName;
        private readonly Action<UserActionInstantiated> m_FeatureActionAction;

        public UsageReportManager()
            : this(s_ReportFilePath)
        {
        }

        private static readonly string s_ReportFilePath = string.Concat(CoreStorageProvider.Path, "\\\\UsageReport.xml");
        /// <summary>
        /// The lock is per instance. Two managers pointing at the same file are not serialized
        /// against each other.
        /// </summary>
        private readonly object m_Locker = new object();

        internal UsageReportManager(string fileName)
        {
            // Null and empty names both raise ArgumentNullException.
            if (String.IsNullOrEmpty(fileName))
            {
                throw new ArgumentNullException("fileName");
            }
            m_FileName = fileName;


            m_FeatureActionAction = RegisterFeatureAction;
            m_FeatureCheckpointAction = RegisterFeatureCheckpoint;
            m_FeatureExtraInformationAction = RegisterFeatureExtraInformation;
            // The activity events are unwrapped to their ActivityState before handling.
            m_ApplicationActivityStartedAction = x => RegisterActivityStart(x.ActivityState);
            m_ApplicationActivityFinishedAction = x => RegisterActivityEnd(x.ActivityState);

            GlobalEventRouter.SubscribeTo(m_FeatureActionAction);
            GlobalEventRouter.SubscribeTo(m_FeatureCheckpointAction);
            GlobalEventRouter.SubscribeTo(m_FeatureExtraInformationAction);
            GlobalEventRouter.SubscribeTo(m_ApplicationActivityStartedAction);
            GlobalEventRouter.SubscribeTo(m_ApplicationActivityFinishedAction);
        }

        /// <summary>
        /// Each read returns a newly loaded copy, or a freshly reset one. Changes made to it are
        /// not written back.
        /// </summary>
        internal UsageReport CurrentReport
        {
            get
            {
                lock (m_Locker)
                {
                    return RetrieveReport();
                }
            }
        }

        /// <summary>
        /// Registers a feature action.
        /// </summary>
        /// <param name="featureId">The feature unique identifier.</param>
        /// <param name="actionKey">The action unique identifier.</param>  
        public static void RegisterFeatureAction(Guid featureId, string actionKey)
        {
            // Static, so callers need no manager. The event reaches every subscriber, including
            // any UsageReportManager instance.
            GlobalEventRouter.PostEvent(new UserActionInstantiated(featureId, actionKey));
        }

        /// <summary>
        /// Registers a feature checkpoint.
        /// </summary>
        /// <param name="featureId">The feature unique identifier.</param>
        /// <param name="checkpointKey">The checkpoint unique identifier.</param>
        public static void RegisterFeatureCheckpoint(Guid featureId, string checkpointKey)
        {
            GlobalEventRouter.PostEvent(new FeatureCheckpointRegistered(featureId, checkpointKey));
        }

        /// <summary>
        /// Registers a feature extra information.
        /// </summary>
        /// <param name="featureId">The feature unique identifier.</param>
        /// <param name="typeKey">The type of information being registered.</param>
        /// <param name="value">The extra information being registered.</param>
        public static void RegisterFeatureExtraInformation(Guid featureId, string typeKey, string value)
        {
            GlobalEventRouter.PostEvent(new FeatureExtraInformationRegistered(featureId, typeKey, value));
        }

        /// <summary>
        /// Registers the application usage end.
        /// </summary>
        public void RegisterApplicationEnd()
        {
            RunReportAction(report => report.OverallUsage.RegisterEnd());
        }

        /// <summary>
        /// Registers the application usage start.
        /// </summary>
        public void RegisterApplicationStart()
        {
            RunReportAction(report => report.OverallUsage.RegisterStart());
        }

        /// <summary>
        /// Registers the feature usage end.
        /// </summary>
        /// <param name="featureId">The feature identifier.</param>
        /// <param name="instanceId">The instance identifier.</param>
        public void RegisterFeatureEnd(Guid featureId, Guid instanceId)
        {
            // GetOrCreateValue adds the feature entry on first use. Start and end are matched by
            // the instanceId passed to both.
            RunReportAction(report => report.FeatureUsage.GetOrCreateValue(featureId).Usage.RegisterEnd(instanceId));
        }

        /// <summary>
        /// Registers the feature usage start.
        /// </summary>
        /// <param name="featureId">The feature identifier.</param>
        /// <param name="instanceId">The instance identifier.</param>
        public void RegisterFeatureStart(Guid featureId, Guid instanceId)
        {
            RunReportAction(report => report.FeatureUsage.GetOrCreateValue(featureId).Usage.RegisterStart(instanceId));
        }

        /// <summary>
        /// A missing file, malformed XML or an IOException yields a freshly reset report. Any other
        /// exception propagates to the caller. Because RunReportAction saves whatever it gets, a
        /// corrupt file is replaced by a new report holding only the current event.
        /// </summary>
        private UsageReport RetrieveReport()
        {
            var report = new UsageReport();

            if (File.Exists(m_FileName))
            {
                try
                {
                    report.LoadContentFrom(m_FileName);
                    return report;
                }
                catch (XmlException)
                {
                    // fall-through
                }
                catch (IOException)
                {
                    // fall-through
                }
            }

            report.Reset();
            return report;
        }

        private void RegisterActivityEnd(ActivityState activity)
        {
            // Entries are keyed by ActivityId. The activity's Key identifies the running instance
            // inside that entry.
            RunReportAction(report => report.ActivityUsage.GetOrCreateValue(activity.ActivityId).RegisterEnd(activity.Key));
        }

        private void RegisterActivityStart(ActivityState activity)
        {
            RunReportAction(report => report.ActivityUsage.GetOrCreateValue(activity.ActivityId).RegisterStart(activity.Key));
        }

        private void RegisterFeatureAction(UserActionInstantiated @event)
        {
            RunReportAction(report =>
            {
                var actionInstantiations = report.FeatureUsage.GetOrCreateValue(@event.FeatureUniqueId).ActionInstantiations;
                // This read-then-write increment is safe only because RunReportAction runs it
                // under m_Locker.
                actionInstantiations.SetValue(@event.ActionKey, actionInstantiations.GetOrCreateValue(@event.ActionKey) + 1);
            });
        }

        private void RegisterFeatureCheckpoint(FeatureCheckpointRegistered @event)
        {
            RunReportAction(report =>
            {
                var checkpoints = report.FeatureUsage.GetOrCreateValue(@event.FeatureUniqueId).Checkpoints;
                checkpoints.SetValue(@event.CheckpointKey, checkpoints.GetOrCreateValue(@event.CheckpointKey) + 1);
            });
        }

        private void RegisterFeatureExtraInformation(FeatureExtraInformationRegistered @event)
        {
            RunReportAction(report => report.FeatureUsage.GetOrCreateValue(@event.FeatureUniqueId).AddFeatureExtraInformation(@event.TypeKey, @event.Value));
        }

        /// <summary>
        /// Each event costs a full file read and write. The lock spans all three steps so that no
        /// other call on this instance can save in between and lose an update.
        /// </summary>
        private void RunReportAction(Action<UsageReport> reportAction)
        {
            lock (m_Locker)
            {
                var report = RetrieveReport();

                reportAction(report);

                SaveReport(report);
            }
        }

        private void SaveReport(UsageReport report)
        {
            // Example: a period started on day 0 with an event arriving on day 8 gives 0 + 7 < 8,
            // so it is queued with this event already included. The file then receives an empty
            // report whose period starts now.
            if (report.StartDateUtc.AddDays(7) < DateTime.UtcNow)
            {
                UsageReportQueueManager.AddToQueue(report);
                report.Reset();
            }

            report.SaveContentTo(m_FileName);
        }
    }
}
