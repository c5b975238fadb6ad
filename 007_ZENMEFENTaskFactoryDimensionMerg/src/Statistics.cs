/*
 * Collects run statistics for one interval at a time: row counters for the input, output and
 * matching stages, plus four timers of thread waiting time. Worker threads call the Add methods
 * and the Start/Stop pairs from any thread. A reporter calls ExtractAndReset to take the interval
 * so far as a separate object while the live instance begins a fresh one. The counters and two of
 * the timers are single values guarded by one lock. The caching and matching timers use
 * StopwatchThreadsafe, which keeps one Stopwatch per managed thread and adds them up, so parallel
 * waits are summed instead of sharing one clock.
 */
using System;
using System.Collections;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.Threading;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    /// <summary>
    /// A class, not a struct, so every holder of the live instance sees the same counters;
    /// ExtractAndReset hands back a separate instance for the finished interval.
    /// </summary>
    internal class StatisticsStruct
    {
        /// <summary>
        /// Guards every counter write, every Start/Stop, and the whole swap in ExtractAndReset; the
        /// getters read without it, so a value read during an extract may already be the reset one.
        /// </summary>
        private readonly object _lock = new object();
        private DateTime _intervalStart;
        /// <summary>
        /// Stays DateTime.MinValue on the live instance; only a snapshot from ExtractAndReset gets
        /// a real end time.
        /// </summary>
        private DateTime _intervalEnd;
        private int _inputExistingDimensionRowsReceived;
        private int _inputSpecialMembersRowsReceived;
        private int _inputSourceSystemRowsReceived;
        private int _outputUnchangedRowsSent;
        private int _outputNewRowsSent;
        private int _outputDeletedRowsSent;
        private int _outputUpdatedSCD1RowsSent;
        private int _outputExpiredSCD2RowsSent;
        private int _outputNewSCD2RowsSent;
        private int _matchPrepWorkUnitsBuilt;
        private int _matchPrepRowsBuiltIntoWorkUnits;
        private int _matchPrepBulkMatchedRows;
        private int _matchingSkippedRows;
        private int _matchingRegularDeterminations;
        private int _matchingSortOptimizationDeterminations;
        private int _matchingUndetermined;
        /// <summary>
        /// Receiving and processing use one plain Stopwatch each, shared by every thread that calls
        /// their Start/Stop, while caching and matching keep a stopwatch per thread.
        /// </summary>
        private Stopwatch _threadDelayReceivingInputRowsStopwatch;
        private StopwatchThreadsafe _threadDelayCachingRowsStopwatch;
        private StopwatchThreadsafe _threadDelayMatchingRowsStopwatch;
        private Stopwatch _threadDelayProcessingRowsStopwatch;

        /// <summary>
        /// The interval opens at construction; for a snapshot, ExtractAndReset overwrites this
        /// start time and these stopwatches right after construction.
        /// </summary>
        public StatisticsStruct()
        {
            _intervalStart = DateTime.Now;
            _intervalEnd = DateTime.MinValue;

            _threadDelayReceivingInputRowsStopwatch = new Stopwatch();
            _threadDelayCachingRowsStopwatch = new StopwatchThreadsafe();
            _threadDelayMatchingRowsStopwatch = new StopwatchThreadsafe();
            _threadDelayProcessingRowsStopwatch = new Stopwatch();
        }

        public DateTime IntervalStart => _intervalStart;

        public DateTime IntervalEnd => _intervalEnd;

        public int InputExistingDimensionRowsReceived => _inputExistingDimensionRowsReceived;

        /// <summary>
        /// Each Add method increments under _lock so concurrent += calls from worker threads do not
        /// lose updates; a negative argument lowers the counter.
        /// </summary>
        public void InputExistingDimensionRowsReceivedAdd(int add)
        {
            lock (_lock)
            {
                _inputExistingDimensionRowsReceived += add;
            }
        }

        public int InputSpecialMembersRowsReceived => _inputSpecialMembersRowsReceived;

        public void InputSpecialMembersRowsReceivedAdd(int add)
        {
            lock (_lock)
            {
                _inputSpecialMembersRowsReceived += add;
            }
        }

        public int InputSourceSystemRowsReceived => _inputSourceSystemRowsReceived;

        public void InputSourceSystemRowsReceivedAdd(int add)
        {
            lock (_lock)
            {
                _inputSourceSystemRowsReceived += add;
            }
        }

        public int OutputUnchangedRowsSent => _outputUnchangedRowsSent;

        public void OutputUnchangedRowsSentAdd(int add)
        {
            lock (_lock)
            {
                _outputUnchangedRowsSent += add;
            }
        }

        public int OutputNewRowsSent => _outputNewRowsSent;

        public void OutputNewRowsSentAdd(int add)
        {
            lock (_lock)
            {
                _outputNewRowsSent += add;
            }
        }

        public int OutputDeletedRowsSent => _outputDeletedRowsSent;

        public void OutputDeletedRowsSentAdd(int add)
        {
            lock (_lock)
            {
                _outputDeletedRowsSent += add;
            }
        }

        public int OutputUpdatedSCD1RowsSent => _outputUpdatedSCD1RowsSent;

        public void OutputUpdatedSCD1RowsSentAdd(int add)
        {
            lock (_lock)
            {
                _outputUpdatedSCD1RowsSent += add;
            }
        }

        public int OutputExpiredSCD2RowsSent => _outputExpiredSCD2RowsSent;

        public void OutputExpiredSCD2RowsSentAdd(int add)
        {
            lock (_lock)
            {
                _outputExpiredSCD2RowsSent += add;
            }
        }

        public int OutputNewSCD2RowsSent => _outputNewSCD2RowsSent;

        public void OutputNewSCD2RowsSentAdd(int add)
        {
            lock (_lock)
            {
                _outputNewSCD2RowsSent += add;
            }
        }

        /// <summary>
        /// Work-unit and matching counters are zeroed together with the row counters in
        /// ExtractAndReset, so a snapshot holds only the increments made during its interval.
        /// </summary>
        public int MatchPrepWorkUnitsBuilt => _matchPrepWorkUnitsBuilt;

        public void MatchPrepWorkUnitsBuiltAdd(int add)
        {
            lock (_lock)
            {
                _matchPrepWorkUnitsBuilt += add;
            }
        }

        public int MatchPrepRowsBuiltIntoWorkUnits => _matchPrepRowsBuiltIntoWorkUnits;

        public void MatchPrepRowsBuiltIntoWorkUnitsAdd(int add)
        {
            lock (_lock)
            {
                _matchPrepRowsBuiltIntoWorkUnits += add;
            }
        }

        public int MatchPrepBulkMatchedRows => _matchPrepBulkMatchedRows;

        public void MatchPrepBulkMatchedRowsAdd(int add)
        {
            lock (_lock)
            {
                _matchPrepBulkMatchedRows += add;
            }
        }

        public int MatchingSkippedRows => _matchingSkippedRows;

        public void MatchingSkippedRowsAdd(int add)
        {
            lock (_lock)
            {
                _matchingSkippedRows += add;
            }
        }

        public int MatchingRegularDeterminations => _matchingRegularDeterminations;

        public void MatchingRegularDeterminationsAdd(int add)
        {
            lock (_lock)
            {
                _matchingRegularDeterminations += add;
            }
        }

        public int MatchingSortOptimizationDeterminations => _matchingSortOptimizationDeterminations;

        public void MatchingSortOptimizationDeterminationsAdd(int add)
        {
            lock (_lock)
            {
                _matchingSortOptimizationDeterminations += add;
            }
        }

        public int MatchingUndetermined => _matchingUndetermined;

        public void MatchingUndeterminedAdd(int add)
        {
            lock (_lock)
            {
                _matchingUndetermined += add;
            }
        }

        /// <summary>
        /// Read without _lock; if ExtractAndReset runs at the same moment, the value comes from
        /// either the handed-over stopwatch or its fresh replacement.
        /// </summary>
        public TimeSpan ThreadDelayReceivingInputRows => _threadDelayReceivingInputRowsStopwatch.Elapsed;

        /// <summary>
        /// Start on a Stopwatch that is already running does nothing, so overlapping waits from two
        /// threads are counted once, and the first Stop ends the timing for both.
        /// </summary>
        public void ThreadDelayReceivingInputRowsStart()
        {
            lock (_lock)
            {
                _threadDelayReceivingInputRowsStopwatch.Start();
            }
        }

        public void ThreadDelayReceivingInputRowsStop()
        {
            lock (_lock)
            {
                _threadDelayReceivingInputRowsStopwatch.Stop();
            }
        }

        public TimeSpan ThreadDelayProcessingRows => _threadDelayProcessingRowsStopwatch.Elapsed;

        public void ThreadDelayProcessingRowsStart()
        {
            lock (_lock)
            {
                _threadDelayProcessingRowsStopwatch.Start();
            }
        }

        public void ThreadDelayProcessingRowsStop()
        {
            lock (_lock)
            {
                _threadDelayProcessingRowsStopwatch.Stop();
            }
        }

        /// <summary>
        /// Sums every thread's stopwatch, so two threads each waiting 3 s give 6 s, which can
        /// exceed wall-clock time.
        /// </summary>
        public TimeSpan ThreadDelayMatchingRows => _threadDelayMatchingRowsStopwatch.Elapsed;

        /// <summary>
        /// Takes _lock and then the StopwatchThreadsafe lock, the same order ExtractAndReset uses,
        /// so the two paths do not lock in opposite orders.
        /// </summary>
        public void ThreadDelayMatchingRowsStart()
        {
            lock (_lock)
            {
                _threadDelayMatchingRowsStopwatch.Start();
            }
        }

        public void ThreadDelayMatchingRowsStop()
        {
            lock (_lock)
            {
                _threadDelayMatchingRowsStopwatch.Stop();
            }
        }

        public TimeSpan ThreadDelayCachingRows => _threadDelayCachingRowsStopwatch.Elapsed;

        public void ThreadDelayCachingRowsStart()
        {
            lock (_lock)
            {
                _threadDelayCachingRowsStopwatch.Start();
            }
        }

        public void ThreadDelayCachingRowsStop()
        {
            lock (_lock)
            {
                _threadDelayCachingRowsStopwatch.Stop();
            }
        }

        /// <summary>
        /// Closes the current interval and returns it as a new instance, leaving this one zeroed
        /// with a new start time; all copying and resetting happens under one lock, so no Add or
        /// Start/Stop can land between the read and the reset of a field.
        /// </summary>
        public StatisticsStruct ExtractAndReset()
        {
            var returnValue = new StatisticsStruct();
            try
            {
                lock (_lock)
                {
                    returnValue._intervalStart = _intervalStart;
                    // The snapshot's end and the live interval's new start come from two separate
                    // DateTime.Now reads, which may differ slightly.
                    returnValue._intervalEnd = DateTime.Now;
                    _intervalStart = DateTime.Now;
                    _intervalEnd = DateTime.MinValue;

                    returnValue._inputExistingDimensionRowsReceived = _inputExistingDimensionRowsReceived;
                    returnValue._inputSpecialMembersRowsReceived = _inputSpecialMembersRowsReceived;
                    returnValue._inputSourceSystemRowsReceived = _inputSourceSystemRowsReceived;
                    _inputExistingDimensionRowsReceived = 0;
                    _inputSpecialMembersRowsReceived = 0;
                    _inputSourceSystemRowsReceived = 0;

                    returnValue._outputUnchangedRowsSent = _outputUnchangedRowsSent;
                    returnValue._outputNewRowsSent = _outputNewRowsSent;
                    returnValue._outputDeletedRowsSent = _outputDeletedRowsSent;
                    returnValue._outputUpdatedSCD1RowsSent = _outputUpdatedSCD1RowsSent;
                    returnValue._outputExpiredSCD2RowsSent = _outputExpiredSCD2RowsSent;
                    returnValue._outputNewSCD2RowsSent = _outputNewSCD2RowsSent;
                    _outputUnchangedRowsSent = 0;
                    _outputNewRowsSent = 0;
                    _outputDeletedRowsSent = 0;
                    _outputUpdatedSCD1RowsSent = 0;
                    _outputExpiredSCD2RowsSent = 0;
                    _outputNewSCD2RowsSent = 0;

                    returnValue._matchPrepWorkUnitsBuilt = _matchPrepWorkUnitsBuilt;
                    returnValue._matchPrepRowsBuiltIntoWorkUnits = _matchPrepRowsBuiltIntoWorkUnits;
                    returnValue._matchPrepBulkMatchedRows = _matchPrepBulkMatchedRows;
                    returnValue._matchingSkippedRows = _matchingSkippedRows;
                    returnValue._matchingRegularDeterminations = _matchingRegularDeterminations;
                    returnValue._matchingSortOptimizationDeterminations = _matchingSortOptimizationDeterminations;
                    returnValue._matchingUndetermined = _matchingUndetermined;
                    _matchPrepWorkUnitsBuilt = 0;
                    _matchPrepRowsBuiltIntoWorkUnits = 0;
                    _matchPrepBulkMatchedRows = 0;
                    _matchingSkippedRows = 0;
                    _matchingRegularDeterminations = 0;
                    _matchingSortOptimizationDeterminations = 0;
                    _matchingUndetermined = 0;

                    // The Stopwatch object itself moves to the snapshot and the live side gets a
                    // fresh one; if a wait is in progress, the old one stops and the new one
                    // starts, splitting it here: a wait begun 2 s ago that lasts 5 s more counts 2
                    // s in this snapshot and 5 s in the next.
                    returnValue._threadDelayReceivingInputRowsStopwatch = _threadDelayReceivingInputRowsStopwatch;
                    _threadDelayReceivingInputRowsStopwatch = new Stopwatch();
                    if (returnValue._threadDelayReceivingInputRowsStopwatch.IsRunning)
                    {
                        returnValue._threadDelayReceivingInputRowsStopwatch.Stop();
                        _threadDelayReceivingInputRowsStopwatch.Start();
                    }

                    // Same hand-over for the processing timer.
                    returnValue._threadDelayProcessingRowsStopwatch = _threadDelayProcessingRowsStopwatch;
                    _threadDelayProcessingRowsStopwatch = new Stopwatch();
                    if (returnValue._threadDelayProcessingRowsStopwatch.IsRunning)
                    {
                        returnValue._threadDelayProcessingRowsStopwatch.Stop();
                        _threadDelayProcessingRowsStopwatch.Start();
                    }

                    // The copy constructor moves every per-thread entry into the snapshot and puts
                    // a running stopwatch back into the live instance only for threads that were
                    // mid-wait.
                    returnValue._threadDelayMatchingRowsStopwatch = new StopwatchThreadsafe(_threadDelayMatchingRowsStopwatch);
                    returnValue._threadDelayCachingRowsStopwatch = new StopwatchThreadsafe(_threadDelayCachingRowsStopwatch);
                }
            }
            catch (Exception exc)
            {
                // Wraps any failure with context and keeps the original as the inner exception; by
                // this point the lock has already been released.
                throw new Exception("Error in extract and reset of StatisticsStruct: " + exc.Message, exc);
            }

            return returnValue;
        }
    }

    /// <summary>
    /// One Stopwatch per managed thread id, so each thread's Start/Stop pair times only that
    /// thread, and Elapsed adds all threads together.
    /// </summary>
    public class StopwatchThreadsafe
    {
        /// <summary>
        /// Maps an int thread id to a Stopwatch; the Hashtable indexer returns null for a missing
        /// key, and Start and Stop test for that null.
        /// </summary>
        private readonly Hashtable _stopwatches;
        private readonly object _lock = new object();

        public StopwatchThreadsafe()
        {
            _stopwatches = new Hashtable();
        }

        /// <summary>
        /// Takes over oldStopwatch's entries. Clone is shallow, so this instance holds the very
        /// Stopwatch objects the old table held. The old table is then cleared, and for each
        /// running entry that shared stopwatch is stopped, freezing it here, and a new running one
        /// is added back under the same thread id. Threads that were idle lose their entry until
        /// their next Start.
        /// </summary>
        public StopwatchThreadsafe(StopwatchThreadsafe oldStopwatch)
        {
            lock (oldStopwatch._lock)
            {
                _stopwatches = (Hashtable) oldStopwatch._stopwatches.Clone();
                oldStopwatch._stopwatches.Clear();
                // Iterates the clone, because the old table is being refilled inside the loop.
                foreach (DictionaryEntry stopwatch in _stopwatches)
                {
                    var threadId = (int) stopwatch.Key;
                    var stopwatchVal = (Stopwatch) stopwatch.Value;
                    if (stopwatchVal.IsRunning)
                    {
                        var newVal = new Stopwatch();
                        stopwatchVal.Stop();
                        newVal.Start();
                        oldStopwatch._stopwatches.Add(threadId, newVal);
                    }
                }
            }
        }

        public TimeSpan Elapsed
        {
            get
            {
                // Starts from zero, so with no thread entries Elapsed is TimeSpan.Zero.
                var returnValue = new TimeSpan(0);
                lock (_lock)
                {
                    // A running Stopwatch reports time up to now, so the total keeps growing while
                    // any thread is still waiting.
                    foreach (Stopwatch stopwatch in _stopwatches.Values)
                    {
                        returnValue += stopwatch.Elapsed;
                    }
                }

                return returnValue;
            }
        }

        /// <summary>
        /// Creates this thread's stopwatch on first use; later Starts resume the same one, so a
        /// thread's total covers all its waits in the interval.
        /// </summary>
        public void Start()
        {
            lock (_lock)
            {
                var currentStopwatch = (Stopwatch) _stopwatches[Thread.CurrentThread.ManagedThreadId];
                if (currentStopwatch == null)
                {
                    currentStopwatch = new Stopwatch();
                    _stopwatches[Thread.CurrentThread.ManagedThreadId] = currentStopwatch;
                }

                currentStopwatch.Start();
            }
        }

        /// <summary>
        /// A Stop from a thread with no entry, one that never started or whose idle entry was
        /// dropped by a snapshot, is ignored.
        /// </summary>
        public void Stop()
        {
            lock (_lock)
            {
                var currentStopwatch = (Stopwatch) _stopwatches[Thread.CurrentThread.ManagedThreadId];
                if (currentStopwatch != null)
                {
                    currentStopwatch.Stop();
                }
            }
        }
    }
}
