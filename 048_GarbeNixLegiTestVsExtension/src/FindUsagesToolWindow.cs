using System.Runtime.InteropServices;
using Microsoft.VisualStudio.Shell;
using GarbeNix.LegiTest.Core.Refactoring;

namespace GarbeNix.LegiTest.VsExtension
{
    /// <summary>
    /// Tool window that hosts the find usages control of the core library; the package sends the
    /// results to it through the control's ViewModelInstanceId.
    /// </summary>
    [Guid(ToolWindows.FindUsages)]
    public sealed class FindUsagesToolWindow : ToolWindowPane
    {
        public FindUsagesToolWindow() :
            base(null)
        {
            this.Caption = Resources.FindUsagesToolWindow_FindUsagesToolWindow_LegiTest_Find_Usages;
            this.BitmapResourceID = 301;
            this.BitmapIndex = 1;
            this.Content = FindUsagesControl = new FindUsagesControl();
        }

        /// <summary>
        /// Set once in the constructor; the same instance is the window Content.
        /// </summary>
        public FindUsagesControl FindUsagesControl { get; private set; }
    }
}
