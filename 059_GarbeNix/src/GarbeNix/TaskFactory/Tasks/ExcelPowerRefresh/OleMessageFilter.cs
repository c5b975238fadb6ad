/*
 * Installs itself as the COM message filter of the creating thread so that calls a busy COM server
 * rejects with "retry later" are retried instead of failing. The previous filter is saved at
 * construction and put back by Close or Dispose. Because the registration is per thread, Close
 * must run on the thread that constructed the object.
 */
using System;

namespace GarbeNix.TaskFactory.Tasks.ExcelPowerRefresh
{
    public class OleMessageFilter : IOleMessageFilter, IDisposable
    {
        /// <summary>
        /// Filter that was registered before this one; Close registers it again.
        /// </summary>
        private readonly IOleMessageFilter _oldFilter;

        public OleMessageFilter()
        {
            NativeMethods.CoRegisterMessageFilter(this, out _oldFilter);
        }

        public void Close()
        {
            IOleMessageFilter iOleMessageFilter;
            NativeMethods.CoRegisterMessageFilter(_oldFilter, out iOleMessageFilter);
        }

        ~OleMessageFilter()
        {
            // Finalization does not restore the previous filter; only Dispose or an explicit Close
            // does.
            Dispose(false);
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        private void Dispose(bool disposing)
        {
            if (disposing)
            {
                Close();
            }
        }

        //IOleMessageFilter.HandleInComingCall
        int IOleMessageFilter.HandleInComingCall(int dwCallType, IntPtr hTaskCaller, int dwTickCount, IntPtr lpInterfaceInfo)
        {
            return 0; //Indicates that the message should be processed.
        }

        //IOleMessageFilter.RetryRejectedCall
        int IOleMessageFilter.RetryRejectedCall(IntPtr hTaskCallee, int dwTickCount, int dwRejectType)
        {
            if (dwRejectType == 2)
            //SERVERCALL_RETRYLATER
            {
                //Retry the thread call immediately if return >=0 & 
                //<100.
                return 99;
            }
            //Too busy; cancel call.
            return -1;
        }

        //IOleMessageFilter.MessagePending
        int IOleMessageFilter.MessagePending(IntPtr hTaskCallee, int dwTickCount, int dwPendingType)
        {
            //Continue to wait and process messages.
            return 2;
        }
    }
}
