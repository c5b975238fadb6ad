using System.Windows;
using System.Windows.Interop;

namespace GarbeNix.UI.VisualStudioExtensibility.Helper
{
    /// <summary>
    /// Shows WPF dialogs modally over the host's main window.
    /// </summary>
    public static class WindowHelper
    {
        public static bool? ShowVsDialog(this Window window)
        {
            var owner = VsDialogProviderFactory.GetBaseWindow();
            if (owner != null)
            {
                var helper = new WindowInteropHelper(window) { Owner = owner.Handle };
            }
            window.WindowStartupLocation = owner != null ? WindowStartupLocation.CenterOwner : WindowStartupLocation.CenterScreen;
            return window.ShowDialog();
        }
    }
}
