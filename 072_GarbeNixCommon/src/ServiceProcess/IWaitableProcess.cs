/*
 * A long-running operation that can be cancelled; it takes a request, returns a wrapped response
 * and reports status and progress through events.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.Events;

namespace GarbeNix.Common.ServiceProcess
{
    [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Waitable", Justification = "Spelling is correct")]
    public interface IWaitableProcess<in TRequestType, TResponseType>
    {
        /// <summary>
        /// Because TRequestType is contravariant, a process that accepts a base request type also
        /// serves where a derived type is expected.
        /// </summary>
        WaitableProcessResponse<TResponseType> Run(TRequestType requestObject);
        String ProcessTitle { get; }
        Boolean CanCancel { get; }

        event EventHandler<StatusMessageEventArgs> StatusUpdated;

        void Cancel();

        Boolean ShowsProgress { get; }

        event EventHandler<ProgressEventArgs> ProgressUpdated;

        Boolean ShouldShowImmediately { get; }
    }
}
