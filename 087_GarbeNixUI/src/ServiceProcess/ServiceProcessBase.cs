using System;
using GarbeNix.Common.Events;

namespace GarbeNix.Common.ServiceProcess
{
    /// <summary>
    /// Base of a waitable process: subclasses give the title and display flags and do the work in
    /// RunProcessInternal, reporting status through OnStatusUpdated. These processes run to the
    /// end once started, so they cannot be cancelled.
    /// </summary>
    public abstract class ServiceProcessBase<TRequest, TResponse> : IWaitableProcess<TRequest, TResponse>
    {
        public event EventHandler<ProgressEventArgs> ProgressUpdated;

        public event EventHandler<StatusMessageEventArgs> StatusUpdated;

        public bool CanCancel
        {
            get { return false; }
        }

        public string ProcessTitle
        {
            get { return ProcessTitleInternal; }
        }

        public bool ShouldShowImmediately
        {
            get { return ShouldShowImmediatelyInternal; }
        }

        public bool ShowsProgress
        {
            get { return ShowsProgressInternal; }
        }

        protected abstract string ProcessTitleInternal { get; }

        protected abstract bool ShouldShowImmediatelyInternal { get; }

        protected abstract bool ShowsProgressInternal { get; }

        public void Cancel()
        {
        }

        public WaitableProcessResponse<TResponse> Run(TRequest requestObject)
        {
            return RunProcessInternal(requestObject);
        }

        protected void OnStatusUpdated(string text)
        {
            var handler = StatusUpdated;
            if (handler != null)
            {
                handler(this, new StatusMessageEventArgs(text));
            }
        }

        protected abstract WaitableProcessResponse<TResponse> RunProcessInternal(TRequest requestObject);
    }
}
