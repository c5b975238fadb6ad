/*
 * Finds the Windows Forms form hosting a WPF visual through an ElementHost, returning null when
 * the visual has no HwndSource or its handle is not inside an ElementHost.
 */
using System.Windows;
using System.Windows.Forms;
using System.Windows.Forms.Integration;
using System.Windows.Interop;
using System.Windows.Media;

namespace GarbeNix.UI.Helper
{
    public static class WpfToWinFormsHelper
    {
        public static Form FindParentFormForWpfUserControl(this Visual wpfElement)
        {
            var hwndSource = PresentationSource.FromVisual(wpfElement) as HwndSource;
            if (hwndSource == null)
            {
                return null;
            }

            var host = Control.FromChildHandle(hwndSource.Handle) as ElementHost;
            if (host == null)
            {
                return null;
            }

            return host.FindForm();
        }
    }
}
