/*
 * Runs a waitable process behind a modal wait dialog and hands back the dialog's response once it
 * closes. The only member creates the dialog, runs it against the owner window and disposes it, so
 * each call gets a fresh dialog.
 */
using System.Diagnostics.CodeAnalysis;
using System.Windows.Forms;
using GarbeNix.Common.ServiceProcess;

namespace GarbeNix.UI.ServiceProcess
{
    /// <summary>
    /// Runs an <see cref="IWaitableProcess{TRequest,TResponse}"/> while showing a wait form.
    /// </summary>
    [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Waitable", Justification = "Spelling is correct.")]
    public static class WaitableProcessHandler<TRequest, TResponse>
    {
        /// <summary>
        /// Runs the given process while showing a wait form.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1000:DoNotDeclareStaticMembersOnGenericTypes", Justification = "Syntax is no different in alternate arrangements.")]
        [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Waitable", Justification = "Spelling is correct.")]
        public static WaitableProcessResponse<TResponse> HandleWaitableProcess(IWaitableProcess<TRequest, TResponse> process, TRequest requestObject, IWin32Window owner)
        {
            // Run blocks until the dialog closes, and the using block disposes the form only after
            // the response has been returned.
            using (WaitableProcessHandlerDialogue<TRequest, TResponse> dialogue = new WaitableProcessHandlerDialogue<TRequest, TResponse>(process))
                return dialogue.Run(requestObject, owner);
        }
    }
}
