using System.Windows;
using System.Windows.Forms;
using System.Windows.Interop;

namespace GarbeNix.UI.Dialog
{
    /// <summary>
    /// Builds dialog providers whose owner is resolved lazily from a WPF element or a WinForms
    /// control.
    /// </summary>
    public static class DialogProviderFactory
    {
        /// <summary>
        /// Gets an instance of IDialogProvider specified for a given WPF control.
        /// </summary>
        /// <param name="dependencyObject">The WPF control.</param>
        /// <returns></returns>
        public static IDialogProvider ForWpfObject(DependencyObject dependencyObject)
        {
            return ForWpfObject(dependencyObject, null);
        }

        public static IDialogProvider ForWpfObject(DependencyObject dependencyObject, string title)
        {
            // The element is captured, not its window, so a window the element joins after this
            // call is still found.
            return new DialogProvider(() => dependencyObject.GetWinFormsHandle(), title);
        }

        /// <summary>
        /// Gets an instance of IDialogProvider specified for a given WinForms control.
        /// </summary>
        /// <param name="control">The WinForms control.</param>
        /// <returns></returns>
        public static IDialogProvider ForWinFormsControl(Control control)
        {
            return ForWinFormsControl(control, null);
        }

        public static IDialogProvider ForWinFormsControl(Control control, string title)
        {
            // FindForm runs at each dialog, returning the containing form or null; a null control
            // throws here rather than later.
            return new DialogProvider(control.FindForm, title);
        }

        /// <summary>
        /// Maps a WPF element to a WinForms Control wrapping its top-level window's handle, or null
        /// when the element has no window.
        /// </summary>
        public static Control GetWinFormsHandle(this DependencyObject dependencyObject)
        {
            var window = Window.GetWindow(dependencyObject);
            if (window != null)
            {
                var helper = new WindowInteropHelper(window);
                // FromHandle returns null unless a WinForms Control owns this handle, so a plain
                // WPF window usually yields null and dialogs show without an owner.
                return Control.FromHandle(helper.Handle);
            }
            return null;
        }
    }
}
