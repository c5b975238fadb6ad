/*
 * Asks Yes/No or Yes/No/Cancel questions through RtlAwareMessageBox, with the instruction, a blank
 * line, then the content as text. Show returns true only for Yes, while ShowWithCancel returns the
 * raw result so callers can tell No from Cancel.
 */
using System;
using System.Windows.Forms;

namespace GarbeNix.UI.Dialog
{
	public static class YesNoDialog
	{
		public static bool Show(DialogType type, string instruction, string content, 
			string caption, Control owner)
		{
			return RtlAwareMessageBox.Show(
				owner,
				instruction + Environment.NewLine + Environment.NewLine + content,
				caption,
				MessageBoxButtons.YesNo,
				ToMessageBoxIcon(type)) == DialogResult.Yes;
		}

		public static DialogResult ShowWithCancel(DialogType type, string instruction, string content, 
			string caption, Control owner)
		{
			return RtlAwareMessageBox.Show(
				owner,
				instruction + Environment.NewLine + Environment.NewLine + content,
				caption,
				MessageBoxButtons.YesNoCancel,
				ToMessageBoxIcon(type));
		}

		/// <summary>
		/// Warning, Error and Question have their own icons; any other DialogType falls back to the
		/// information icon.
		/// </summary>
		private static MessageBoxIcon ToMessageBoxIcon(DialogType type)
		{
			switch(type)
			{
				case DialogType.Warning:
					return MessageBoxIcon.Exclamation;
				case DialogType.Error:
					return MessageBoxIcon.Error;
				case DialogType.Question:
					return MessageBoxIcon.Question;
				default:
					return MessageBoxIcon.Information;
			}
		}
	}
}
