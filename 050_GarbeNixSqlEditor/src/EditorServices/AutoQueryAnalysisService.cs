using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;

using ActiproSoftware.Text;
using ActiproSoftware.Text.Utility;
using ActiproSoftware.Windows.Controls.SyntaxEditor;

using GarbeNix.SqlEditor.IntelliPrompt;
using GarbeNix.SqlEditor.IntelliPrompt.ParameterInfo;
using GarbeNix.SqlEditor.Properties;
using GarbeNix.SqlEditor.Refactoring;

namespace GarbeNix.SqlEditor.EditorServices
{
    /// <summary>
    /// Restarts a one-shot timer on each edit or caret move, so analysis only runs once the user
    /// pauses for the configured delay.
    /// </summary>
    internal class AutoQueryAnalysisService :
        IEditorDocumentTextChangeEventSink,
        IEditorViewSelectionChangeEventSink,
        IOrderable,
        IKeyedObject,
        IDisposable
    {
        public void NotifyDocumentTextChanged(SyntaxEditor editor, EditorSnapshotChangedEventArgs e)
        {
            ScheduleAnalysis(editor);
        }

        private void ScheduleAnalysis(SyntaxEditor editor)
        {
            ISqlEditor sqlEditor = DocumentProperties.GetEditor(editor);
            if (sqlEditor == null) return;

            if (sqlEditor.Broker.PrimaryContainer == null)
                return;

            // Old automatic error marks are cleared on every change, even when no new analysis
            // gets scheduled.
            sqlEditor.AdornmentLayers.Clear(sqlEditor.AdornmentLayers.AutoErrors);

            // No rescheduling while an IntelliPrompt session is open. A pending timer from earlier
            // still runs.
            if (editor.IntelliPrompt.Sessions.Any(x => x.IsOpen)) return;

            // The lock object is static, so it is shared by every instance, while _timer belongs
            // to each instance.
            lock (LockObject)
            {
                if (_timer != null)
                {
                    _timer.Dispose();
                    _timer = null;
                }
            }
            if (sqlEditor.Broker.Loading ||
                !sqlEditor.OptionsProvider.CompletionOptions.AutoRunQueryAnalysis)
                return;

            lock (LockObject)
            {
                // The period Timeout.Infinite makes it fire once. The callback runs on a
                // thread-pool thread.
                _timer = new Timer(AnalyzeQuery, sqlEditor,
                                    sqlEditor.OptionsProvider.CompletionOptions.AutoQueryAnalysisDelayMilliseconds,
                                    Timeout.Infinite);
            }
        }

        private void AnalyzeQuery(object state)
        {
            var editor = state as ISqlEditor;
            if (editor != null)
            {
                // CheckInvoke receives the analysis because the timer callback is not on the UI
                // thread.
                editor.CheckInvoke(
                    () => AutoQueryAnalyzer.Analyze(editor),
                    "analyzing query");
            }
            // Releases the timer once it has fired. A newer timer created meanwhile would also be
            // disposed here.
            lock (LockObject)
            {
                if (_timer != null)
                {
                    _timer.Dispose();
                    _timer = null;
                }
            }
        }

        public void NotifyDocumentTextChanging(SyntaxEditor editor, EditorSnapshotChangingEventArgs e)
        {
        }

        public void NotifySelectionChanged(IEditorView view, EditorViewSelectionEventArgs e)
        {
            if (view == null) throw new ArgumentNullException("view");
            ScheduleAnalysis(view.SyntaxEditor);
        }

        public string Key { get { return "GarbeNix.AutoQueryAnalysisService"; } }

        /// <summary>
        /// Runs before completion and parameter-info handlers, so analysis is scheduled before they
        /// can open a session.
        /// </summary>
        public IEnumerable<Ordering> Orderings
        {
            get
            {
                return new[]
                {
                    new Ordering("GarbeNix.SqlCompletion", OrderPlacement.Before),
                    new Ordering(SqlParameterInfoProvider.KeyString, OrderPlacement.Before)
                };
            }
        }

        Timer _timer;
        private static readonly object LockObject = new object();

        ~AutoQueryAnalysisService()
        {
            // Finalizer calls Dispose(false)
            Dispose(false);
        }

        // Implement IDisposable.
        // Do not make this method virtual.
        // A derived class should not be able to override this method.
        public void Dispose()
        {
            Dispose(true);
            // Take yourself off of the Finalization queue 
            // to prevent finalization code for this object
            // from executing a second time.
            GC.SuppressFinalize(this);
        }

        // Dispose(bool disposing) executes in two distinct scenarios.
        // If disposing equals true, the method has been called directly
        // or indirectly by a user's code. Managed and unmanaged resources
        // can be disposed.
        // If disposing equals false, the method has been called by the 
        // runtime from inside the finalizer and you should not reference 
        // other objects. Only unmanaged resources can be disposed.
        protected virtual void Dispose(bool disposing)
        {
            // Check to see if Dispose has already been called.
            if (!_disposed)
            {
                // If disposing equals true, dispose all managed 
                // and unmanaged resources.
                if (disposing)
                {
                    // The timer is read outside the lock and then disposed inside it.
                    if (_timer != null)
                        lock (LockObject)
                        {
                            _timer.Dispose();
                            _timer = null;
                        }
                }
                // Note disposing has been done.
                _disposed = true;
            }
        }
        private bool _disposed;
    }
}
