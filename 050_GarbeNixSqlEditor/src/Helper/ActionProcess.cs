/*
 * Wraps a delegate as a service process. Running it invokes the action synchronously, ignores the
 * request object and returns an already-completed response carrying null.
 */
using System;
using GarbeNix.Common.ServiceProcess;

namespace GarbeNix.SqlEditor.Helper
{
    internal class ActionProcess : ServiceProcessBase<object,object>
    {
        private readonly Action _action;

        public ActionProcess(Action action, string title)
        {
            _action = action;
            ProcessTitleInternal = title;
        }

        protected override WaitableProcessResponse<object> RunProcessInternal(object requestObject)
        {
            // Exceptions from the action propagate out of RunProcessInternal before any response
            // is built.
            _action.Invoke();
            return WaitableProcessResponseFactory.GetCompletedResponse<object>(null);
        }

        protected override string ProcessTitleInternal { get; }

        protected override bool ShouldShowImmediatelyInternal
        {
            get { return false; }
        }

        protected override bool ShowsProgressInternal
        {
            get { return false; }
        }
    }
}
