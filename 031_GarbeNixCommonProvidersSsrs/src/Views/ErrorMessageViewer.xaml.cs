namespace GarbeNix.Common.Providers.Ssrs.Views
{
    using System;
    using System.CodeDom.Compiler;
    using System.Diagnostics;
    using System.Diagnostics.CodeAnalysis;
    using System.Windows;
    using Converters;
    using GalaSoft.MvvmLight.Threading;
    using Messages;
    using Telerik.Windows.Controls;
    using ViewModels;

    /// <summary>
    /// Interaction logic for ErrorMessageViewer.xaml
    /// </summary>
    public partial class ErrorMessageViewer : Window
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ErrorMessageViewer"/> class.
        /// </summary>
        public ErrorMessageViewer()
        {
            if (StyleManager.ApplicationTheme == null)
            {
                StyleManager.ApplicationTheme = new Windows8Theme();
            }

            DispatcherHelper.Initialize();
            this.InitializeComponent();
        }

        /// <summary>
        /// Shows the error message.
        /// </summary>
        /// <param name="exception">The exception.</param>
        public void ShowErrorMessage(Exception exception)
        {
            // A null exception still shows a dialog, with the generic text in place of details.
            if (exception == null)
            {
                this.ShowErrorMessage(new ErrorEncounteredMessage
                {
                    Message = Properties.Strings.ErrorMessageViewer_ShowErrorMessage_An_error_occurred_but_no_error_information_was_given,
                    Severity = "Error",
                    Title = "BI xPress Error"
                });
                return;
            }
            var message = new ErrorEncounteredMessage
            {
                Exception = exception,
                Message = exception.Message,
                Code = exception.HelpLink,
                Severity = "Error",
                StackTrace = exception.StackTrace,
                Title = "BI xPress Error"
            };

            this.ShowErrorMessage(message);
        }

        /// <summary>
        /// Shows the error message.
        /// </summary>
        /// <param name="message">The message.</param>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "This is a catch-all error catching method.")]
        public void ShowErrorMessage(ErrorEncounteredMessage message)
        {
            try
            {
                // Only one error is shown at a time; while the window is already visible, later
                // messages are dropped.
                if (this.IsVisible)
                {
                    return;
                }

                // Without an ErrorMessageViewerViewModel as DataContext, nothing is shown and the
                // message is lost.
                var viewmodel = this.DataContext as ErrorMessageViewerViewModel;

                if (viewmodel == null)
                {
                    return;
                }

                viewmodel.ErrorEncounteredMessage = message;
                // ShowDialog blocks until the window closes, and it throws if this window was
                // already shown and closed, which the catch below swallows.
                this.ShowDialog();
            }
            catch (Exception)
            {
                // Since this is a global error catching method.  You might not have the parent window.
                // I don't want to show a second error because of a parent error problem.
            }
        }
    }
}
