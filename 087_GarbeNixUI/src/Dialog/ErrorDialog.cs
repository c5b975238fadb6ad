/*
 * Shows a modal error message box with an OK button, joining instruction and content with a blank
 * line, under the given caption and owner.
 */
using System;
using System.Windows.Forms;

namespace GarbeNix.UI.Dialog
{
    public static class ErrorDialog
    {
        public static void Show(string instruction, string content, string caption, Control owner)
        {
            RtlAwareMessageBox.Show(
                owner,
                instruction + Environment.NewLine + Environment.NewLine + content,
                caption,
                MessageBoxButtons.OK,
                MessageBoxIcon.Error);
        }
    }
}
