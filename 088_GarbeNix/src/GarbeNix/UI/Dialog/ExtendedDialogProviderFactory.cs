using System;
using System.Reflection;
using System.Windows;
using System.Windows.Forms;

namespace GarbeNix.UI.Dialog
{
    /// <summary>
    /// Builds extended dialog providers whose owner is the window of a WPF element, found when a
    /// dialog is shown.
    /// </summary>
    public static class ExtendedDialogProviderFactory
    {
        public static IExtendedDialogProvider ForWpfObject(DependencyObject dependencyObject)
        {
            return ForWpfObject(dependencyObject, null);
        }

        public static IExtendedDialogProvider ForWpfObject(DependencyObject dependencyObject, string title)
        {
            return new ExtendedDialogProvider(() => dependencyObject.GetWinFormsHandle(), title);
        }
    }

    /// <summary>
    /// A dialog provider that also shows exceptions, through the exception dialog, over the same
    /// owner.
    /// </summary>
    public class ExtendedDialogProvider : DialogProvider, IExtendedDialogProvider
    {
        public ExtendedDialogProvider(Func<Control> findOwner, string dialogTitle) : base(findOwner, dialogTitle)
        {
        }

        public void ShowException(Exception sourceException, string attemptedOperation, bool isExpected, Assembly callingAssembly)
        {
            ExceptionDialog.Show(sourceException, attemptedOperation, isExpected, callingAssembly, Owner);
        }
    }
}
