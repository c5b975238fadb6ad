using System.Runtime.InteropServices;
using Microsoft.VisualStudio.Shell;
using GarbeNix.LegiTest.Core.Refactoring;

namespace GarbeNix.LegiTest.VsExtension
{
    /// <summary>
    /// Tool window that hosts the find sources control of the core library; the package sends the
    /// results to it through the control's ViewModelInstanceId.
    /// </summary>
    [Guid(ToolWindows.FindSources)]
    public sealed class FindSourcesToolWindow : ToolWindowPane
    {
        public FindSourcesToolWindow() :
            base(null)
        {
            this.Caption = Resources.FindSourcesToolWindow_FindSourcesToolWindow_LegiTest_Find_Sources;
            this.BitmapResourceID = 301;
            this.BitmapIndex = 1;
            this.Content = FindSourcesControl = new FindSourcesControl();
        }

        /// <summary>
        /// Set once in the constructor; the same instance is the window Content.
        /// </summary>
        public FindSourcesControl FindSourcesControl { get; private set; }
    }
}
