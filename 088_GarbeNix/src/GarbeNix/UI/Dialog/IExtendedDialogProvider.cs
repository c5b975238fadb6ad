/*
 * Extends IDialogProvider with showing an exception along with the operation attempted, whether it
 * was expected and the calling assembly.
 */
using System;
using System.Reflection;

namespace GarbeNix.UI.Dialog
{
    public interface IExtendedDialogProvider : IDialogProvider
    {
        void ShowException(Exception sourceException, string attemptedOperation, bool isExpected, Assembly callingAssembly);
    }
}
