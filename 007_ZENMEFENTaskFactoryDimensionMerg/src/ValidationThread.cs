using System;
using System.Linq;
using System.Threading;
using Microsoft.SqlServer.Dts.Runtime;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    /// <summary>
    /// Validates the configuration being edited on a background thread, so the editor stays
    /// responsive; the editor polls the status and shows the results once a pass has finished.
    /// </summary>
    internal class ValidationThread
    {
        private readonly DimensionMergeSCDConfiguration _configuration;
        private readonly Variables _variables;
        private readonly object _validationLock = new object();
        private readonly AutoResetEvent _validationRequested = new AutoResetEvent(false);
        private Thread _thread;
        private volatile bool _stopping;
        private volatile bool _isIdle = true;
        private string _statusString = "Not validated";
        private DateTime _lastStatusChange = DateTime.MinValue;

        public ValidationThread(DimensionMergeSCDConfiguration configuration, Variables variables)
        {
            _configuration = configuration;
            _variables = variables;
        }

        public string StatusString { get { lock (_validationLock) return _statusString; } }
        public DateTime LastStatusChange { get { lock (_validationLock) return _lastStatusChange; } }
        public bool IsIdle { get { return _isIdle; } }

        public void StartThread()
        {
            if (_thread != null) return;
            _stopping = false;
            _thread = new Thread(Run) { IsBackground = true, Name = "Dimension Merge SCD validation" };
            _thread.Start();
        }

        public void StopThread()
        {
            if (_thread == null) return;
            _stopping = true;
            _validationRequested.Set();
            _thread.Join(5000);
            _thread = null;
        }

        /// <summary>Asks the background thread for a pass (requests made during a pass give one more pass).</summary>
        public void ValidateAsynchronously()
        {
            _isIdle = false;
            _validationRequested.Set();
        }

        /// <summary>Runs a pass on the calling thread and returns when it is done.</summary>
        public void ValidateSynchronously()
        {
            Validate();
        }

        private void Run()
        {
            while (true)
            {
                _validationRequested.WaitOne();
                if (_stopping) return;
                Validate();
            }
        }

        private void Validate()
        {
            lock (_validationLock)
            {
                _isIdle = false;
                SetStatus("Validating...");
                try
                {
                    _configuration.Validate(_variables);
                    int errors = _configuration.WarningsAndErrors.Count(w => w.IsError);
                    int warnings = _configuration.WarningsAndErrors.Count - errors;
                    SetStatus(errors == 0 && warnings == 0 ? "Valid" : errors + " error(s), " + warnings + " warning(s)");
                }
                catch (Exception ex)
                {
                    SetStatus("Validation failed: " + ex.Message);
                }
                _isIdle = true;
            }
        }

        private void SetStatus(string status)
        {
            _statusString = status;
            _lastStatusChange = DateTime.Now;
        }
    }
}
