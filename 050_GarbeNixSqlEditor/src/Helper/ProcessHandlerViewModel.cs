/*
 * View model for the progress dialog. It runs the process on its own STA thread, passes status and
 * progress events to bindable properties through the dispatcher, and reports completion by posting
 * the onFinished callback to the dispatcher. Response is set either by the worker when Run
 * returns, or by Cancel, which stops the thread and substitutes an aborted response. Cancel does
 * nothing until Start has created the thread.
 */
using System;
using System.Globalization;
using System.Threading;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.Common.ServiceProcess;
using GarbeNix.UI.Helper;

namespace GarbeNix.SqlEditor.Helper
{
    public class ProcessHandlerViewModel<TRequest, TResponse> : ViewModelBase, IProcessHandlerViewModel
    {
        private readonly IWaitableProcess<TRequest, TResponse> _process;
        private readonly TRequest _request;
        private readonly IDispatcher _dispatcher;
        private readonly Action _onFinished;
        private Thread _runThread;

        /// <summary>
        /// Written on the worker thread when Run returns, or by Cancel; the dialog reads it after
        /// completion has been signalled.
        /// </summary>
        public WaitableProcessResponse<TResponse> Response { get; private set; }

        private const string StatusPropertyName = "Status";
        private string _status;

        public string Status
        {
            get { return _status; }
            private set
            {
                // The equality check avoids raising PropertyChanged when the text is unchanged;
                // Progress uses the same check.
                if (_status == value)
                    return;

                _status = value;
                RaisePropertyChanged(StatusPropertyName);
            }
        }

        private const string ProgressPropertyName = "Progress";
        private string _progress;

        public string Progress
        {
            get { return _progress; }
            set
            {
                if (_progress == value)
                    return;

                _progress = value;
                RaisePropertyChanged(ProgressPropertyName);
            }
        }

        public bool CanCancel { get; private set; }
        public bool ShowsProgress { get; private set; }
        public string Title { get; private set; }

        public RelayCommand CancelCommand { get; private set; }

        private void RunThreadProc()
        {
            // The handlers stay attached only while Run executes, so the process stops updating
            // this view model once it returns.
            _process.StatusUpdated += ProcessStatusUpdated;
            _process.ProgressUpdated += ProcessProgressUpdated;
            Response = _process.Run(_request);
            _process.ProgressUpdated -= ProcessProgressUpdated;
            _process.StatusUpdated -= ProcessStatusUpdated;

            // Completion is posted to the dispatcher so that the finish callback runs on the UI
            // thread, not the worker.
            _dispatcher.BeginInvoke(() => _onFinished.Raise());
        }

        public void Start()
        {
            _runThread = new Thread(RunThreadProc);
            _runThread.SetApartmentState(ApartmentState.STA);
            _runThread.Start();
        }

        private void ProcessProgressUpdated(object sender, Common.Events.ProgressEventArgs e)
        {
            // Events arrive on the worker thread and are posted to the UI thread; e.g. 42 percent
            // becomes "42%" in the current culture.
            _dispatcher.BeginInvoke(() => Progress = string.Format(
                CultureInfo.CurrentCulture, "{0}%", e.PercentComplete));
        }

        private void ProcessStatusUpdated(object sender, Common.Events.StatusMessageEventArgs e)
        {
            _dispatcher.BeginInvoke(() =>
                Status = e.Status.Text);
        }

        public ProcessHandlerViewModel(IWaitableProcess<TRequest, TResponse> process,
            TRequest request, IDispatcher dispatcher, Action onFinished)
        {
            if (process == null)
                throw new ArgumentNullException("process");

            _process = process;
            _request = request;
            _dispatcher = dispatcher;
            _onFinished = onFinished;
            Title = process.ProcessTitle;
            CanCancel = process.CanCancel;
            ShowsProgress = process.ShowsProgress;
            // This RelayCommand has no can-execute predicate, so it is always enabled; CanCancel
            // is only exposed for the view to bind to.
            CancelCommand = new RelayCommand(Cancel);
        }

        private void Cancel()
        {
            if (_runThread == null)
                return;

            // Nuke it repeatedly since we want to make sure it's actually killed 
            // and we don't care if it's called repeatedly on the same thread
            do
            {
                _runThread.SafeAbort();
            } while (!_runThread.Join(50));
            // Once the worker has stopped, this overwrites any Response the worker may already
            // have set.
            Response = WaitableProcessResponseFactory.GetAbortedResponse<TResponse>();

            // Tell the real backing process it needs to cancel
            _process.Cancel();

            // Completion is signalled the same way as a normal finish, so the dialog closes
            // through the same path.
            _dispatcher.BeginInvoke(() => _onFinished.Raise());
        }
    }
}
