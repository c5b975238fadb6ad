using System;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;
using System.Security;
using System.Security.Permissions;

using Microsoft.VisualStudio;
using Microsoft.VisualStudio.OLE.Interop;
using Microsoft.VisualStudio.Shell;
using Microsoft.VisualStudio.Shell.Interop;

namespace GarbeNix.LegiTest.VsExtension
{
    /// <summary>
    /// This class implements the editor factory for the LegiTest XML editor.
    /// </summary>
    [Guid("3eb83a0a-1f5d-439e-8468-b45ba5cf91b6")]
    public sealed class EditorFactory : IVsEditorFactory, IDisposable
    {
        /// <summary>
        /// The package is used to check activation and to construct each editor pane.
        /// </summary>
        private readonly VsExtensionPackage _editorPackage;
        private ServiceProvider _vsServiceProvider;

        public EditorFactory(VsExtensionPackage package)
        {
            _editorPackage = package;
        }

        /// <summary>
        /// Only the service provider wrapper created in SetSite is disposed here; the package is
        /// owned elsewhere.
        /// </summary>
        public void Dispose()
        {
            if (_vsServiceProvider != null)
            {
                _vsServiceProvider.Dispose();
            }
        }

        #region IVsEditorFactory Members

        /// <summary>
        /// Used for initialization of the IVsEditorFactory. Site is the VS service provider.
        /// </summary>
        /// <param name="psp"></param>
        /// <returns></returns>
        public int SetSite(Microsoft.VisualStudio.OLE.Interop.IServiceProvider psp)
        {
            // Each SetSite call replaces the earlier wrapper without disposing it.
            _vsServiceProvider = new ServiceProvider(psp);
            return VSConstants.S_OK;
        }

        /// <summary>
        /// Maps a logical view.
        /// The only logical view we will worry about is LOGVIEWID_Primary. The XML editor doesn't use the other views.
        /// </summary>
        /// <param name="rguidLogicalView">The GUID of whichever logical view we want the physical view for.</param>
        /// <param name="pbstrPhysicalView">[Not used by impl. Should be set to null.]The physical view GUID we want to open up when using the given logical view.</param>
        /// <returns></returns>
        public int MapLogicalView(ref Guid rguidLogicalView, out string pbstrPhysicalView)
        {
            pbstrPhysicalView = null;

            // Only the primary view is supported. Returning S_OK with a null physical view selects
            // the default view, and every other view returns E_NOTIMPL.
            if (VSConstants.LOGVIEWID_Primary == rguidLogicalView)
            {
                return VSConstants.S_OK;
            }

            return VSConstants.E_NOTIMPL;
        }

        /// <summary>
        /// When the Document Window is Closed
        /// </summary>
        /// <returns></returns>
        public int Close()
        {
            return VSConstants.S_OK;
        }

        /// <summary>
        /// Creates one EditorPane for each document. The out parameters are set before any early
        /// return, because COM callers read them even when the call fails.
        /// </summary>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope",
            Justification = "Owned in external scope")]
        [SecurityPermission(SecurityAction.Demand, Flags = SecurityPermissionFlag.UnmanagedCode)]
        public int CreateEditorInstance(
                        uint grfCreateDoc, string pszMkDocument, string pszPhysicalView,
                        IVsHierarchy pvHier, uint itemid, IntPtr punkDocDataExisting,
                        out IntPtr ppunkDocView, out IntPtr ppunkDocData,
                        out string pbstrEditorCaption, out Guid pguidCmdUI, out int pgrfCDW)
        {
            ppunkDocView = IntPtr.Zero;
            ppunkDocData = IntPtr.Zero;
            pguidCmdUI = LegiTestExtensionGuids.EditorFactory;
            pgrfCDW = 0;
            pbstrEditorCaption = null;

            if (null == _editorPackage)
            {
                return VSConstants.E_ACCESSDENIED;
            }

            // Editors are refused with E_ACCESSDENIED when the package's activation check fails.
            if (!_editorPackage.CheckActivation())
            {
                return VSConstants.E_ACCESSDENIED;
            }

            // Validate inputs
            if ((grfCreateDoc & (VSConstants.CEF_OPENFILE | VSConstants.CEF_SILENT)) == 0)
            {
                return VSConstants.E_INVALIDARG;
            }
            // The pane is its own document data, so it cannot attach to document data that is
            // already open; the shell is told the data is incompatible.
            if (punkDocDataExisting != IntPtr.Zero)
            {
                return VSConstants.VS_E_INCOMPATIBLEDOCDATA;
            }

            EditorPane editorControl = new EditorPane(_editorPackage);
            
            // The same pane object is returned as both the view and the document data.
            ppunkDocView = Marshal.GetIUnknownForObject(editorControl);
            ppunkDocData = Marshal.GetIUnknownForObject(editorControl);

            // An empty caption adds no extra text to the window title.
            pbstrEditorCaption = string.Empty;
            return VSConstants.S_OK;
        }
        #endregion
    }
}
