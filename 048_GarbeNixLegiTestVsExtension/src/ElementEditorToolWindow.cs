using System;
using System.Runtime.InteropServices;
using Microsoft.VisualStudio.Shell;
using GarbeNix.LegiTest.Core.Options;

namespace GarbeNix.LegiTest.VsExtension
{
    // This class implements the tool window exposed by this package and hosts a user control.
    //
    // In Visual Studio tool windows are composed of a frame (implemented by the shell) and a pane, 
    // usually implemented by the package implementer.
    //
    // This class derives from the ToolWindowPane class provided from the MPF in order to use its 
    // implementation of the IVsWindowPane interface.
    [Guid("27b45f36-bccb-4fbd-80a0-ebe72a559dfb")]
    public sealed class ElementEditorToolWindow : ToolWindowPane
    {
        /// <summary>
        /// Tool window that hosts the element editor control and exposes it through
        /// ElementEditorControl so callers can reach it.
        /// </summary>
        public ElementEditorToolWindow() : 
            base(null)
        {
            // Set the window title reading it from the resources.
            this.Caption = Resources.LegiTestElementEditorToolWindowTitle;
            // Set the image that will appear on the tab of the window frame
            // when docked with an other window
            // The resource ID correspond to the one defined in the resx file
            // while the Index is the offset in the bitmap strip. Each image in
            // the strip being 16x16.
            this.BitmapResourceID = 301;
            // This uses the same bitmap strip entry as the components tool window.
            this.BitmapIndex = 1;

            // This is the user control hosted by the tool window; Note that, even if this class implements IDispose, 
            // we are not calling Dispose on this object. This is because ToolWindowPane calls Dispose on 
            // the object returned by the Content property.
            this.Content = ElementEditorControl = new ElementEditorControl();
        }

        /// <summary>
        /// Set once in the constructor; the same instance is the window Content.
        /// </summary>
        public ElementEditorControl ElementEditorControl { get; private set; }
    }
}
