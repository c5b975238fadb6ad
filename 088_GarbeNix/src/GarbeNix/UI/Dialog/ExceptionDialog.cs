using System;
using System.Reflection;
using System.Windows.Forms;
using GarbeNix.UI.ErrorReporting;

namespace GarbeNix.UI.Dialog
{
    /// <summary>
    /// Shows an exception to the user in the <see cref="ExceptionDialogForm"/>, from which an
    /// unexpected error can be reported.
    /// </summary>
    public static class ExceptionDialog
    {
        /// <summary>Shows the dialog modally over <paramref name="owner"/> (which may be null).</summary>
        /// <param name="exception">The exception to show.</param>
        /// <param name="attemptedOperation">What the user was doing, or null.</param>
        /// <param name="isExpected">True for a warning with an OK button; false for an error that can be reported.</param>
        /// <param name="callingAssembly">The assembly the report names as the product.</param>
        /// <param name="owner">The owning window, or null.</param>
        public static void Show(Exception exception, string attemptedOperation, bool isExpected, Assembly callingAssembly, IWin32Window owner)
        {
            using (var form = new ExceptionDialogForm(attemptedOperation, exception, isExpected, callingAssembly))
            {
                form.ShowDialog(owner);
            }
        }
    }
}
