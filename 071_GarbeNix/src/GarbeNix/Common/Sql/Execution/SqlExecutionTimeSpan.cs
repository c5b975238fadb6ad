/*
 * Measures total, execution and network time for a SQL run with three stopwatches. Execution and
 * network timing take turns: starting one category pauses the other and saves its elapsed time.
 * The total timer runs from the first Start until Stop. Each property shows the live stopwatch
 * value while it runs and the last saved value otherwise.
 */
using System;
using System.Diagnostics;
using System.Timers;

namespace GarbeNix.Common.Sql.Execution
{
    public class SqlExecutionTimeSpan
    {
        readonly Stopwatch _executionTimer = new Stopwatch();
        readonly Stopwatch _networkTimer = new Stopwatch();
        readonly Stopwatch _totalTimer = new Stopwatch();

        private TimeSpan _executionTime = TimeSpan.FromSeconds(0);
        private TimeSpan _networkTime = TimeSpan.FromSeconds(0);
        private TimeSpan _totalTime = TimeSpan.FromSeconds(0);

        /// <summary>
        /// These values are reported only until the matching timer first runs. Once a category is
        /// started, its stopwatch, which begins at zero, replaces the supplied value instead of
        /// adding to it.
        /// </summary>
        public SqlExecutionTimeSpan(TimeSpan executionTime,
            TimeSpan networkTime,
            TimeSpan totalTime) {
            _executionTime = executionTime;
            _networkTime = networkTime;
            _totalTime = totalTime;
        }

        public SqlExecutionTimeSpan() {
            _executionTime = System.TimeSpan.FromMilliseconds(0);
            _networkTime = System.TimeSpan.FromMilliseconds(0);
            _totalTime = System.TimeSpan.FromMilliseconds(0);
        }

        public TimeSpan ExecutionTime {
            get { return _executionTimer.IsRunning ? _executionTimer.Elapsed : _executionTime; }
        }

        public TimeSpan NetworkTime {
            get { return _networkTimer.IsRunning ? _networkTimer.Elapsed : _networkTime; }
        }

        public TimeSpan TotalTime {
            get { return _totalTimer.IsRunning ? _totalTimer.Elapsed : _totalTime; }
        }

        /// <summary>
        /// A stopped Stopwatch keeps its Elapsed value when restarted, so time adds up across
        /// switches. For example, execution for 2 s, network for 1 s, then execution for 3 s and
        /// Stop gives ExecutionTime 5 s, NetworkTime 1 s and TotalTime 6 s. A category outside the
        /// two cases only starts the total timer.
        /// </summary>
        public void Start(TimingCategory category){
            if (!_totalTimer.IsRunning) _totalTimer.Start();

            switch(category) {
                case TimingCategory.Execution:
                    if (_networkTimer.IsRunning) {
                        _networkTimer.Stop();
                        _networkTime = _networkTimer.Elapsed;
                        }
                    if (!_executionTimer.IsRunning) _executionTimer.Start();
                    break;
                case TimingCategory.Network:
                    if (!_networkTimer.IsRunning) _networkTimer.Start();
                    if (_executionTimer.IsRunning) {
                        _executionTimer.Stop();
                        _executionTime = _executionTimer.Elapsed;
                        }
                    break;
            }
        }

        /// <summary>
        /// Stop can be called more than once. Timers already stopped are left alone, and their
        /// saved values are kept.
        /// </summary>
        public void Stop() {
            if (_totalTimer.IsRunning) {
                _totalTimer.Stop();
                _totalTime = _totalTimer.Elapsed;
            }

            if (_networkTimer.IsRunning) {
                _networkTimer.Stop();
                _networkTime = _networkTimer.Elapsed;
            }

            if (_executionTimer.IsRunning) {
                _executionTimer.Stop();
                _executionTime = _executionTimer.Elapsed;
            }
        }
    }
}
