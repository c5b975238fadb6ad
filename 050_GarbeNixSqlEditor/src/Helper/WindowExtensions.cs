/*
 * Finds the owner of a WPF control, whether it sits in a WPF window or in a WinForms host. It uses
 * that owner either to set a window's owner or to provide an IWin32Window for WinForms APIs.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Forms;
using System.Windows.Interop;
using GarbeNix.UI.Helper;
using Control = System.Windows.Controls.Control;
using IWin32Window = System.Windows.Forms.IWin32Window;

namespace GarbeNix.SqlEditor.Helper
{
    internal static class WindowExtensions
    {
        public static void ApplyOwner(this Window handler, Control control)
        {
            var window = Window.GetWindow(control);
            if (window == null)
            {
                // Parent may be within a WinForms host instead
                var parent = WpfToWinFormsHelper.FindParentFormForWpfUserControl(control);
                if (parent != null)
                {
                    // Window.Owner accepts only a WPF window, so a hosting form is attached
                    // through its native handle. When neither a window nor a form is found, the
                    // owner is left unset.
                    var myHelper = new WindowInteropHelper(handler);
                    myHelper.Owner = parent.Handle;
                }
            }
            else
            {
                handler.Owner = window;
            }
        }

        public static IWin32Window GetOwner(this Control control)
        {
            var window = Window.GetWindow(control);
            // The result is whatever form the helper finds, so it can be null; when a WPF window
            // exists, its handle is wrapped instead.
            return (window == null)
                ? (IWin32Window)WpfToWinFormsHelper.FindParentFormForWpfUserControl(control)
                : new Win32Window(new WindowInteropHelper(window).Handle);
        }

        /// <summary>
        /// Minimal wrapper that exposes a WPF window's native handle through the WinForms
        /// IWin32Window interface.
        /// </summary>
        private class Win32Window : IWin32Window
        {
            public Win32Window(IntPtr handle)
            {
                Handle = handle;
            }

            public IntPtr Handle { get; private set; }
        }
    }
}
