/*
 * Shows an information message box whose text is the instruction, a blank line, then the content.
 */
using System;
using System.Windows.Forms;

namespace GarbeNix.UI.Dialog
{
	public static class InfoDialog
	{
		public static void Show(string instruction, string content, string caption, Control owner)
		{
			RtlAwareMessageBox.Show(
				owner,
				instruction + Environment.NewLine + Environment.NewLine + content,
				caption,
				MessageBoxButtons.OK,
				MessageBoxIcon.Information);
		}
	}
}
