/*
 * Runs a waitable process through a view model on a worker thread, and shows this window as a
 * modal progress dialog only if the process is still running after about 400 ms. While waiting,
 * Start pumps the dispatcher so that the view model's finish callback, which is posted through the
 * dispatcher, can run and set _finished. OnFinished closes the window only if it was shown, which
 * ends ShowDialog and lets Start return the response.
 */
using System;
using System.Threading;
using System.Windows;
using System.Windows.Input;
using System.Windows.Threading;
using GarbeNix.Common.ServiceProcess;

namespace GarbeNix.SqlEditor.Helper
{
    public partial class ProcessHandler
    {
        private bool _shown;
        private bool _finished;

        public ProcessHandler()
        {
            InitializeComponent();

            MouseDown += OnMouseDown;
            ShowActivated = false;
            ShowInTaskbar = false;
        }

        private void OnMouseDown(object sender, MouseButtonEventArgs e)
        {
            // A left-button drag anywhere on the window moves it.
            if (e.ChangedButton == MouseButton.Left)
                DragMove();
        }

        public WaitableProcessResponse<TResponse> Start<TRequest, TResponse>(IWaitableProcess<TRequest, TResponse> process, TRequest request)
        {
            var viewModel = new ProcessHandlerViewModel<TRequest, TResponse>(
                process, request, new GarbeNix.UI.Helper.DispatcherWrapper(Dispatcher), OnFinished);
            DataContext = viewModel;

            var endWait = DateTime.UtcNow.AddMilliseconds(400);

            viewModel.Start();
            // Sleeping for 1 ms and then pumping keeps the UI thread processing queued work,
            // including the finish callback, during the wait.
            while (DateTime.UtcNow < endWait && !_finished)
            {
                Thread.Sleep(1);
                DoEvents();
            }

            // A process that finishes within the wait never shows the window.
            if (!_finished)
            {
                _shown = true;
                ShowDialog();
            }

            return viewModel.Response;
        }

        /// <summary>
        /// Invoked on the UI thread through the dispatcher. If the dialog is not yet shown, setting
        /// the flag alone prevents Start from showing it.
        /// </summary>
        public void OnFinished()
        {
            _finished = true;
            if (_shown)
                Close();
        }

        public void DoEvents()
        {
            // Queues ExitFrame at Background priority and pushes a nested frame. All pending work
            // of higher priority runs first, then the callback clears Continue and the frame
            // returns.
            var frame = new DispatcherFrame();
            Dispatcher.CurrentDispatcher.BeginInvoke(
                DispatcherPriority.Background, new DispatcherOperationCallback(ExitFrame), frame);
            Dispatcher.PushFrame(frame);
        }

        public object ExitFrame(object frame)
        {
            ((DispatcherFrame)frame).Continue = false;

            return null;
        }
    }
}
