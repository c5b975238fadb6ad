/*
 * Shows the location editor in a modal window that has its own buttons and no filtering. The
 * embedded control's OkAction closes the window with a true result only after validation succeeds.
 * The static wrapper builds and seeds the dialog, sets a native owner, and returns the chosen
 * location, or null if the window is closed without success.
 */
using System;
using System.Windows;
using System.Windows.Interop;
using GarbeNix.Common.ResourceLocations;
using Telerik.Windows.Controls;

namespace GarbeNix.Common.Providers.Ssrs.Editor
{
    /// <summary>
    /// Interaction logic for SelectSsrsLocationDialog.xaml
    /// </summary>
    public partial class SelectSsrsLocationDialog : Window
    {
        private readonly SelectSsrsLocationControl _selectSsrsLocationControl;

        public SelectSsrsLocationDialog()
        {
            if (StyleManager.ApplicationTheme == null)
                StyleManager.ApplicationTheme = new Windows8Theme();

            InitializeComponent();
            DialogContent.Content = _selectSsrsLocationControl = new SelectSsrsLocationControl { OkAction = CheckResult, DialogButtonsAvailable = true, FilteringAvailable = false };
        }

        /// <summary>
        /// Gets the ID used to address messages to, or accept messages from, this control's view model.
        /// </summary>
        public Guid ViewModelInstanceId
        {
            get { return _selectSsrsLocationControl.ViewModelInstanceId; }
        }

        private void CheckResult(bool isValid)
        {
            // A failed validation leaves the window open; DialogResult is set through the
            // Dispatcher because the callback may arrive on another thread.
            if (isValid)
                Dispatcher.BeginInvoke(new Action(() => DialogResult = true));
        }

        public Location SsrsLocation
        {
            get { return _selectSsrsLocationControl.SsrsLocation; }
        }
    }

    internal static class SelectSsrsLocationDialogWrapper
    {
        public static Location ShowDialog(IntPtr owner, Location location)
        {
            var dialog = new SelectSsrsLocationDialog { Height = 480, Width = 700 };
            // Seeding happens before ShowDialog, which blocks until the window closes.
            SelectSsrsLocationViewModel.InitializeFromLocation(location, dialog.ViewModelInstanceId);

            // The helper sets a native window handle as the owner; the helper object itself is not
            // kept.
            new WindowInteropHelper(dialog) { Owner = owner };
            var result = dialog.ShowDialog();
            // Cancelling or closing the window gives null instead of the location.
            return result.HasValue && result.Value ? dialog.SsrsLocation : null;
        }
    }
}
