/*
 * Polls a SQL Server Reporting Services report database on a timer and keeps three sorted,
 * observable collections in step with the results: reports by execution count, reports by average
 * runtime, and users by reports executed. StartMonitoring creates a System.Threading.Timer whose
 * callback, LoadAllSsrsReportData, runs three queries as parallel tasks against the shared
 * SqlServerReportServer2010 instance. Each task's continuation diffs its result against one
 * collection, then applies removals, updates, additions and a descending sort. Two
 * ReaderWriterLockSlim locks guard the monitoring flag and the in-progress loading flag. Any
 * change on the profile stops monitoring, clears the collections, rebuilds the database object and
 * starts again.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Providers.Ssrs.Models;

namespace GarbeNix.Common.Providers.Ssrs
{
    /// <summary>
    ///     Provides report monitoring capabilities for a Microsoft SQL Server Reporting Services instance.
    /// </summary>
    public sealed class SsrsMonitor : INotifyPropertyChanged, IDisposable
    {
        /// <summary>
        ///     Represents the maximum period of time to wait for an SSRS monitor operation to complete.
        /// </summary>
        private static readonly TimeSpan OperationTimeout = new TimeSpan(0, 0, 10);


        /// <summary>
        /// Guards _isCurrentlyLoadingData, which marks a poll in progress so that a timer tick
        /// firing while the previous load still runs returns at once.
        /// </summary>
        private readonly ReaderWriterLockSlim _isCurrentlyLoadingDataLock;
        /// <summary>
        /// Guards _isMonitoring, and is also taken as a write lock while StopMonitoring clears the
        /// three collections.
        /// </summary>
        private readonly ReaderWriterLockSlim _isMonitoringLock;
        /// <summary>
        /// Reports ordered by average runtime, longest first. Keys are the report path, or the name
        /// when the path is blank, compared ordinally without case, so "/Sales/Q1" and "/sales/q1"
        /// share one entry.
        /// </summary>
        private readonly OrderedObservableDictionary<String, ReportMetadata>
            _longestRunningReports;

        /// <summary>
        /// Users keyed by user name, ordered by number of reports executed, highest first.
        /// </summary>
        private readonly OrderedObservableDictionary<String, ReportUser> _mostActiveUsers;
        /// <summary>
        /// Supplies the connection settings, polling interval, time limit and result counts; its
        /// PropertyChanged event drives a full restart.
        /// </summary>
        private readonly SsrsMonitoringProfile _profile;

        /// <summary>
        /// Reports ordered by execution count, most first, keyed the same way as
        /// _longestRunningReports.
        /// </summary>
        private readonly OrderedObservableDictionary<String, ReportMetadata> _reportAverages;
        /// <summary>
        /// Replaced when the profile changes; the query tasks read this field when they run, so
        /// each poll uses whatever instance is current at that moment.
        /// </summary>
        private SqlServerReportServer2010 _reportDb;
        private volatile Boolean _isCurrentlyLoadingData;
        /// <summary>
        /// Read by the IsMonitoring getter without a lock; volatile makes each read see the latest
        /// write.
        /// </summary>
        private volatile Boolean _isMonitoring;
        /// <summary>
        /// Null while stopped; DisposeTimer and Dispose release it.
        /// </summary>
        private Timer _pollingTimer;
        private Boolean _isDisposed;


        /// <summary>
        ///     Initializes a new instance of the <see cref="SsrsMonitor" /> class.
        /// </summary>
        /// <param name="profile">
        ///     The <see cref="SsrsMonitoringProfile" /> used to determine the specifics of how an SSRS instance
        ///     will be monitored.
        /// </param>
        /// <exception cref="ArgumentNullException">
        ///     The <paramref name="profile" /> argument is <see cref="null" />.
        /// </exception>
        public SsrsMonitor(SsrsMonitoringProfile profile)
        {
            if (profile == null) throw new ArgumentNullException(nameof(profile));


            _profile = profile;
            _isCurrentlyLoadingDataLock =
                new ReaderWriterLockSlim(LockRecursionPolicy.NoRecursion);
            _isMonitoringLock = new ReaderWriterLockSlim(LockRecursionPolicy.NoRecursion);
            _reportAverages =
                new OrderedObservableDictionary<String, ReportMetadata>(
                    StringComparer.OrdinalIgnoreCase);
            _mostActiveUsers =
                new OrderedObservableDictionary<String, ReportUser>(StringComparer
                    .OrdinalIgnoreCase);
            _longestRunningReports =
                new OrderedObservableDictionary<String, ReportMetadata>(
                    StringComparer.OrdinalIgnoreCase);

            // The report database connection is created from the profile's settings at
            // construction and rebuilt when the profile changes.
            _reportDb = new SqlServerReportServer2010(_profile.ConnectToServerMessage);
            // Any property change on the profile, whatever its name, reaches
            // ProfileOnPropertyChanged; Dispose removes this handler.
            _profile.PropertyChanged += ProfileOnPropertyChanged;
        }


        /// <summary>
        ///     Gets a value indicating whether the instance is currently monitoring the specified SSRS instance.
        /// </summary>
        /// <value>A <see cref="Boolean" /> value that indicates whether the instance is currently monitoring the specified SSRS instance.</value>
        public Boolean IsMonitoring
        {
            get { return _isMonitoring; }
            private set
            {
                // Returning on an unchanged value keeps PropertyChanged from firing on repeated
                // starts or stops. Because StopMonitoring is also called from timer callbacks and
                // task continuations, the event may be raised on a thread-pool thread.
                if (value == _isMonitoring) return;
                _isMonitoring = value;
                RaisePropertyChanged(nameof(IsMonitoring));
            }
        }


        /// <summary>
        ///     Gets the most frequent reports.
        /// </summary>
        /// <value>The most frequent reports.</value>
        public OrderedObservableDictionary<String, ReportMetadata> ReportAverages
        {
            get { return _reportAverages; }
        }


        /// <summary>
        ///     Gets the longest running reports.
        /// </summary>
        /// <value>The longest running reports.</value>
        public OrderedObservableDictionary<String, ReportMetadata> LongestRunningReports
        {
            get { return _longestRunningReports; }
        }


        /// <summary>
        ///     Gets the most active users.
        /// </summary>
        /// <value>The most active users.</value>
        public OrderedObservableDictionary<String, ReportUser> MostActiveUsers
        {
            get { return _mostActiveUsers; }
        }


        #region Events

        /// <summary>
        ///     Occurs when the value of a property has changed.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        #endregion


        #region Methods

        /// <summary>
        ///     Starts monitoring the specified SSRS instance.
        /// </summary>
        public void StartMonitoring()
        {
            // Without a connection message, server and database there is nothing to poll, so the
            // call does nothing and IsMonitoring keeps its value.
            if (_profile.ConnectToServerMessage == null
                || String.IsNullOrWhiteSpace(_profile.ConnectToServerMessage.Server)
                || String.IsNullOrWhiteSpace(_profile.ConnectToServerMessage.Database)) return;

            try
            {
                // Each TryEnter waits up to OperationTimeout (10 seconds); the
                // IsUpgradeableReadLockHeld and IsWriteLockHeld checks make the following steps
                // depend on whether the lock was actually obtained.
                _isMonitoringLock.TryEnterUpgradeableReadLock(OperationTimeout);
                // A second start while already monitoring returns here and leaves the existing
                // timer running; the finally block still releases the lock.
                if (_isMonitoringLock.IsUpgradeableReadLockHeld && IsMonitoring) return;

                // Upgrading from the upgradeable read to a write lock lets the flag be set without
                // another thread changing it between the check and the write.
                _isMonitoringLock.TryEnterWriteLock(OperationTimeout);
                if (_isMonitoringLock.IsWriteLockHeld) IsMonitoring = true;
            }
            finally
            {
                // Releases whichever locks were obtained, including on the early return above.
                if (_isMonitoringLock.IsUpgradeableReadLockHeld)
                    _isMonitoringLock.ExitUpgradeableReadLock();
                if (_isMonitoringLock.IsWriteLockHeld) _isMonitoringLock.ExitWriteLock();
            }

            // Any earlier timer is released before a new one is made, so an old timer does not
            // keep firing alongside the new one.
            DisposeTimer();
            // The first poll fires after 300 ms, then repeats every PollingIntervalInSeconds
            // converted to milliseconds; for 30 seconds the period is 30000 ms. Callbacks run on
            // thread-pool threads and can overlap if a load outlasts the period, which
            // LoadAllSsrsReportData checks for.
            _pollingTimer = new Timer(LoadAllSsrsReportData, null, 300,
                _profile.PollingIntervalInSeconds*1000);
        }


        /// <summary>
        ///     Stops monitoring the SSRS instance.
        /// </summary>
        /// <param name="isClearAll">
        ///     if set to <c>true</c> clears the <see cref="ReportAverages" />, <see cref="LongestRunningReports" />, and
        ///     <see cref="MostActiveUsers" /> collections.
        /// </param>
        public void StopMonitoring(Boolean isClearAll)
        {
            // The timer is released first so no further ticks are scheduled; a callback already
            // running is not waited for here.
            DisposeTimer();

            var isWriteLockAcquired = false;
            try
            {
                // If the lock is not obtained within OperationTimeout, IsMonitoring keeps its
                // value.
                isWriteLockAcquired = _isMonitoringLock.TryEnterWriteLock(OperationTimeout);
                if (isWriteLockAcquired) IsMonitoring = false;
            }
            finally
            {
                if (isWriteLockAcquired) _isMonitoringLock.ExitWriteLock();
            }

            // With isClearAll false, as on a timeout or a failed query, the last results stay
            // visible.
            if (!isClearAll) return;
            try
            {
                // Clearing happens under the monitoring write lock; if it can't be taken in time,
                // the collections are left as they are.
                isWriteLockAcquired = _isMonitoringLock.TryEnterWriteLock(OperationTimeout);
                if (!isWriteLockAcquired) return;
                LongestRunningReports.Clear();
                MostActiveUsers.Clear();
                ReportAverages.Clear();
            }
            finally
            {
                if (isWriteLockAcquired) _isMonitoringLock.ExitWriteLock();
            }
        }


        /// <summary>
        /// Handles every profile property change the same way: stop and clear, rebuild the database
        /// object only when a connection message exists, then restart, which again does nothing if
        /// server or database is blank.
        /// </summary>
        private void ProfileOnPropertyChanged(Object sender, PropertyChangedEventArgs e)
        {
            if (sender == null || e == null) return;

            StopMonitoring(true);
            if (_profile.ConnectToServerMessage != null)
                _reportDb = new SqlServerReportServer2010(_profile.ConnectToServerMessage);
            StartMonitoring();
        }


        /// <summary>
        /// After the first call the field is null, so later calls return at once.
        /// </summary>
        private void DisposeTimer()
        {
            if (_pollingTimer == null) return;

            _pollingTimer.Dispose();
            _pollingTimer = null;
        }


        /// <summary>
        /// Timer callback for one poll; state is unused. It marks a load in progress, starts three
        /// queries that share one CancellationTokenSource, waits up to MaxSecondsToRetrieveData for
        /// them, disposes finished tasks and clears the in-progress mark.
        /// </summary>
        private void LoadAllSsrsReportData(Object state)
        {
            try
            {
                _isCurrentlyLoadingDataLock.TryEnterUpgradeableReadLock(OperationTimeout);
                // If the previous tick's load is still running, this tick is skipped rather than
                // queued.
                if (_isCurrentlyLoadingDataLock.IsUpgradeableReadLockHeld && _isCurrentlyLoadingData)
                    return;

                _isCurrentlyLoadingDataLock.TryEnterWriteLock(OperationTimeout);
                if (_isCurrentlyLoadingDataLock.IsWriteLockHeld) _isCurrentlyLoadingData = true;
            }
            finally
            {
                if (_isCurrentlyLoadingDataLock.IsUpgradeableReadLockHeld)
                    _isCurrentlyLoadingDataLock.ExitUpgradeableReadLock();
                if (_isCurrentlyLoadingDataLock.IsWriteLockHeld)
                    _isCurrentlyLoadingDataLock.ExitWriteLock();
            }

            // One source serves all three queries and their continuations, so a single Cancel on
            // timeout reaches every pending piece.
            var cancellationTokenSource = new CancellationTokenSource();
            var loadMostFrequentReportsTask =
                Task<IEnumerable<ReportMetadata>>
                    .Factory.StartNew(() =>
                    {
                        // Each query checks the token before touching the database and also passes
                        // it on to the query method.
                        cancellationTokenSource.Token.ThrowIfCancellationRequested();
                        return
                            _reportDb.ListMostFrequentReports(_profile.MostFrequentReportsCount,
                                cancellationTokenSource.Token);
                    }, cancellationTokenSource.Token);
            // The continuation is registered with the same token, so it is skipped once the token
            // is cancelled; otherwise it runs whether the query succeeded or not, and the setter
            // decides what to do.
            loadMostFrequentReportsTask.ContinueWith(
                x =>
                {
                    SetReportAveragesCollectionFromTaskResult(x, cancellationTokenSource.Token);
                },
                cancellationTokenSource.Token);


            // Same pattern for the slowest reports, with SlowestReportsCount passed as the count.
            var loadLongestRunningReportsTask =
                Task<IEnumerable<ReportMetadata>>
                    .Factory.StartNew(() =>
                    {
                        cancellationTokenSource.Token.ThrowIfCancellationRequested();
                        return _reportDb
                            .ListSlowestReports(_profile.SlowestReportsCount,
                                cancellationTokenSource.Token);
                    }, cancellationTokenSource.Token);
            loadLongestRunningReportsTask
                .ContinueWith(
                    x =>
                    {
                        SetLongestRunningReportsCollectionFromTaskResult(x,
                            cancellationTokenSource.Token);
                    }, cancellationTokenSource.Token);


            // Same pattern for the most active users, with MostActiveUsersCount passed as the
            // count.
            var loadMostActiveUsersTask =
                Task<IEnumerable<ReportUser>>
                    .Factory.StartNew(() =>
                    {
                        cancellationTokenSource.Token.ThrowIfCancellationRequested();
                        return _reportDb.ListMostActiveUsers(_profile.MostActiveUsersCount,
                            cancellationTokenSource.Token);
                    },
                        cancellationTokenSource.Token);
            loadMostActiveUsersTask
                .ContinueWith(
                    x =>
                    {
                        SetMostActiveUsersCollectionFromTaskResult(x, cancellationTokenSource.Token);
                    }, cancellationTokenSource.Token);


            var tasks = new Task[]
            {loadMostFrequentReportsTask, loadLongestRunningReportsTask, loadMostActiveUsersTask};
            try
            {
                // Waits for the three queries only, not their continuations, up to
                // MaxSecondsToRetrieveData converted to milliseconds (for 20 seconds, 20000 ms). A
                // false result means at least one query is still running, so the shared token is
                // cancelled.
                if (!Task.WaitAll(tasks, _profile.MaxSecondsToRetrieveData*1000))
                    try
                    {
                        cancellationTokenSource.Cancel();
                    }
                    catch (AggregateException)
                    {
                        StopMonitoring(false);
                    }
            }
            catch (AggregateException)
            {
                // WaitAll throws AggregateException when any query faulted or was cancelled;
                // monitoring then stops but keeps the collections.
                StopMonitoring(false);
            }

            // Only tasks in a final state are disposed; a query still running after a timeout is
            // left alone.
            foreach (var task in tasks)
                try
                {
                    if (task.Status == TaskStatus.RanToCompletion ||
                        task.Status == TaskStatus.Faulted ||
                        task.Status == TaskStatus.Canceled)
                        task.Dispose();
                }
                catch (OperationCanceledException)
                {
                }
                catch (AggregateException)
                {
                }
                catch (ThreadAbortException)
                {
                }

            try
            {
                // Cleared last so the next tick can load; if the write lock is not obtained within
                // OperationTimeout, the flag stays set.
                _isCurrentlyLoadingDataLock.TryEnterWriteLock(OperationTimeout);
                if (_isCurrentlyLoadingDataLock.IsWriteLockHeld) _isCurrentlyLoadingData = false;
            }
            finally
            {
                if (_isCurrentlyLoadingDataLock.IsWriteLockHeld)
                    _isCurrentlyLoadingDataLock.ExitWriteLock();
            }
        }


        /// <summary>
        /// Continuation for the active-users query: turns the result into pairs keyed by user name,
        /// works out which entries to remove, update and add using KeyValuePairEqualityComparer,
        /// applies them in one write transaction and re-sorts.
        /// </summary>
        private void SetMostActiveUsersCollectionFromTaskResult(Task<IEnumerable<ReportUser>> task,
            CancellationToken token)
        {
            if (task == null) throw new ArgumentNullException(nameof(task));
            // A query that faulted, was cancelled or hasn't finished stops monitoring without
            // clearing data, leaving the last good list in place.
            if (!task.IsCompleted || task.IsFaulted || task.IsCanceled)
            {
                StopMonitoring(false);
                return;
            }

            // Checked here and again after the diff, so a poll cancelled on timeout leaves the
            // collection untouched.
            token.ThrowIfCancellationRequested();

            // A null result counts as empty; entries with a null user name are dropped because
            // they can't serve as keys.
            var updatedItems =
                (task.Result ?? Enumerable.Empty<ReportUser>())
                .Select(x => new KeyValuePair<String, ReportUser>(x.UserName, x))
                .Where(x => x.Key != null).ToList();
            // Nothing to do when both the collection and the new results are empty.
            if (!MostActiveUsers.Any() && !updatedItems.Any()) return;

            var itemComparer = new KeyValuePairEqualityComparer<String, ReportUser>();

            IList<KeyValuePair<String, ReportUser>> itemsToAdd, itemsToRemove, itemsToUpdate;
            using (MostActiveUsers.BeginReadTransaction())
            {
                // Computed inside a read transaction on the collection: result items missing from
                // it, current items missing from the results, and result items in neither of those
                // two lists.
                itemsToAdd =
                    updatedItems.Except(MostActiveUsers, itemComparer)
                        .ToList();
                itemsToRemove =
                    MostActiveUsers.Except(updatedItems, itemComparer)
                        .ToList();
                itemsToUpdate =
                    updatedItems.Except(itemsToAdd, itemComparer)
                        .Except(itemsToRemove, itemComparer)
                        .ToList();
            }

            token.ThrowIfCancellationRequested();
            // Removals go first, then updates, then additions, all in one write transaction,
            // followed by the sort.
            using (MostActiveUsers.BeginWriteTransaction())
            {
                MostActiveUsers.RemoveRange(itemsToRemove);
                MostActiveUsers.UpdateRange(itemsToUpdate);
                MostActiveUsers.AddRange(itemsToAdd);
                // Returns 1 when the first user has fewer executions, giving descending order:
                // users with 12 and 5 reports sort as 12 then 5, and ties compare as 0.
                MostActiveUsers.SortValues(
                    (user1, user2) =>
                        user1.NumberOfReportsExecuted == user2.NumberOfReportsExecuted
                            ? 0
                            : user1.NumberOfReportsExecuted < user2.NumberOfReportsExecuted
                                ? 1
                                : -1);
            }
        }


        /// <summary>
        /// Same flow as SetMostActiveUsersCollectionFromTaskResult, for the slowest-reports query
        /// and LongestRunningReports.
        /// </summary>
        private void SetLongestRunningReportsCollectionFromTaskResult(Task<IEnumerable<ReportMetadata>> task,
            CancellationToken token)
        {
            if (task == null) throw new ArgumentNullException(nameof(task));
            if (!task.IsCompleted || task.IsFaulted || task.IsCanceled)
            {
                StopMonitoring(false);
                return;
            }

            token.ThrowIfCancellationRequested();

            // The key is the report path, falling back to the report name when the path is null or
            // whitespace; a report with path " " and name "Sales" is keyed "Sales". Pairs whose
            // chosen key is null are dropped.
            var updatedItems =
                (task.Result ?? Enumerable.Empty<ReportMetadata>())
                .Select(
                    x =>
                        new KeyValuePair<String, ReportMetadata>(
                            String.IsNullOrWhiteSpace(x.ReportPath) ? x.ReportName : x.ReportPath, x))
                .Where(x => x.Key != null).ToList();
            if (!LongestRunningReports.Any() && !updatedItems.Any()) return;

            var itemComparer = new KeyValuePairEqualityComparer<String, ReportMetadata>();

            IList<KeyValuePair<String, ReportMetadata>> itemsToAdd, itemsToRemove, itemsToUpdate;
            using (LongestRunningReports.BeginReadTransaction())
            {
                itemsToAdd = updatedItems.Except(LongestRunningReports, itemComparer).ToList();
                itemsToRemove =
                    LongestRunningReports.Except(updatedItems, itemComparer)
                        .ToList();
                itemsToUpdate =
                    updatedItems.Except(itemsToAdd, itemComparer)
                        .Except(itemsToRemove, itemComparer)
                        .ToList();
            }

            token.ThrowIfCancellationRequested();
            using (LongestRunningReports.BeginWriteTransaction())
            {
                LongestRunningReports.RemoveRange(itemsToRemove);
                LongestRunningReports.UpdateRange(itemsToUpdate);
                LongestRunningReports.AddRange(itemsToAdd);
                // Runtimes within Double.Epsilon of each other count as equal; otherwise the
                // longer average runtime sorts first, so 850.5 ms comes before 120 ms.
                LongestRunningReports.SortValues(
                    (report1, report2) =>
                        (Math.Abs(report1.AverageRuntimeInMilliseconds -
                                  report2.AverageRuntimeInMilliseconds) < Double.Epsilon)
                            ? 0
                            : report1.AverageRuntimeInMilliseconds <
                              report2.AverageRuntimeInMilliseconds
                                ? 1
                                : -1);
            }
        }


        /// <summary>
        /// Same flow for the most-frequent-reports query, feeding ReportAverages and sorting by
        /// NumberOfTimesExecuted, highest first.
        /// </summary>
        private void SetReportAveragesCollectionFromTaskResult(Task<IEnumerable<ReportMetadata>> task,
            CancellationToken token)
        {
            if (task == null) throw new ArgumentNullException(nameof(task));
            if (!task.IsCompleted || task.IsFaulted || task.IsCanceled)
            {
                StopMonitoring(false);
                return;
            }

            token.ThrowIfCancellationRequested();

            // Keyed the same way as LongestRunningReports, so one report has the same key in both
            // collections.
            var updatedItems =
                (task.Result ?? Enumerable.Empty<ReportMetadata>())
                .Select(
                    x =>
                        new KeyValuePair<String, ReportMetadata>(
                            String.IsNullOrWhiteSpace(x.ReportPath) ? x.ReportName : x.ReportPath, x))
                .Where(x => x.Key != null).ToList();
            if (!ReportAverages.Any() && !updatedItems.Any()) return;

            var itemComparer = new KeyValuePairEqualityComparer<String, ReportMetadata>();

            IList<KeyValuePair<String, ReportMetadata>> itemsToAdd, itemsToRemove, itemsToUpdate;
            using (ReportAverages.BeginReadTransaction())
            {
                itemsToAdd = updatedItems.Except(ReportAverages, itemComparer).ToList();
                itemsToRemove =
                    ReportAverages.Except(updatedItems, itemComparer).ToList();
                itemsToUpdate =
                    updatedItems.Except(itemsToAdd, itemComparer)
                        .Except(itemsToRemove, itemComparer)
                        .ToList();
            }

            token.ThrowIfCancellationRequested();
            using (ReportAverages.BeginWriteTransaction())
            {
                ReportAverages.RemoveRange(itemsToRemove);
                ReportAverages.UpdateRange(itemsToUpdate);
                ReportAverages.AddRange(itemsToAdd);
                ReportAverages.SortValues(
                    (report1, report2) =>
                        report1.NumberOfTimesExecuted == report2.NumberOfTimesExecuted
                            ? 0
                            : report1.NumberOfTimesExecuted < report2.NumberOfTimesExecuted
                                ? 1
                                : -1);
            }
        }


        private void RaisePropertyChanged(String propertyName)
        {
            // Copying the delegate to a local means a handler removed on another thread between
            // the null check and the call cannot cause a null invocation.
            var handlers = PropertyChanged;
            var e = new PropertyChangedEventArgs(propertyName);
            if (handlers != null) handlers(this, e);
        }

        #endregion


        #region IDisposable Members

        /// <summary>
        ///     Finalizes an instance of the <see cref="SsrsMonitor" /> class.
        /// </summary>
        ~SsrsMonitor()
        {
            // From the finalizer only the disposed flag is set; managed objects are not touched.
            Dispose(false);
        }


        /// <summary>
        ///     Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }


        private void Dispose(Boolean isDisposing)
        {
            // Repeated calls return here.
            if (_isDisposed) return;
            if (isDisposing)
            {
                // Unsubscribing first stops a profile change from restarting monitoring during
                // teardown.
                _profile.PropertyChanged -= ProfileOnPropertyChanged;
                // Timer.Dispose(WaitHandle) returns true and signals the event once running
                // callbacks finish; waiting on it keeps a running tick from using the locks after
                // they are disposed below.
                var timer = _pollingTimer;
                if (timer != null)
                    using (var callbacksDone = new ManualResetEvent(false))
                        if (timer.Dispose(callbacksDone)) callbacksDone.WaitOne();
                if (_isCurrentlyLoadingDataLock != null) _isCurrentlyLoadingDataLock.Dispose();
                if (_isMonitoringLock != null) _isMonitoringLock.Dispose();
                if (_reportAverages != null) _reportAverages.Dispose();
                if (_longestRunningReports != null) _longestRunningReports.Dispose();
                if (_mostActiveUsers != null) _mostActiveUsers.Dispose();
            }
            _isDisposed = true;
        }

        #endregion
    }
}
