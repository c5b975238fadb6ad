using System;
using System.Windows;
using System.Windows.Forms;
using System.Windows.Interop;
using GarbeNix.UI.Dialog;

namespace GarbeNix.UI.VisualStudioExtensibility.Helper
{
    /// <summary>
    /// Builds dialog providers for views hosted in the IDE: owned by the view's window when it has one,
    /// else by the host's main window.
    /// </summary>
    public static class VsDialogProviderFactory
    {
        public static IExtendedDialogProvider CreateDialogProvider(string title)
        {
            return new ExtendedDialogProvider(() => GetBaseWindow(), title);
        }

        public static IExtendedDialogProvider CreateDialogProvider(DependencyObject dependencyObject, string title)
        {
            return new ExtendedDialogProvider(() => dependencyObject.GetWinFormsHandle() ?? GetBaseWindow(), title);
        }

        /// <summary>
        /// The host's main window as a WinForms owner, or null when the host has none.
        /// </summary>
        public static Control GetBaseWindow()
        {
            var mainWindow = System.Windows.Application.Current?.MainWindow;
            if (mainWindow != null)
            {
                var handle = new WindowInteropHelper(mainWindow).Handle;
                if (handle != IntPtr.Zero)
                {
                    return Control.FromHandle(handle);
                }
            }
            return Form.ActiveForm;
        }
    }
}
