/*
 * Shows a message box, adding RightAlign and RtlReading when the owner is set to RightToLeft.Yes
 * and no options otherwise, including for a null owner; the first button is always the default.
 */
using System.Diagnostics.CodeAnalysis;
using System.Windows.Forms;

namespace GarbeNix.UI.Dialog
{
	[SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Rtl",
		Justification = "Rtl is the framework synonym for Right To Left")]
	public static class RtlAwareMessageBox
	{
		public static DialogResult Show(Control owner, string content, string title, MessageBoxButtons buttons, MessageBoxIcon icon)
		{
			var options = (owner != null && owner.RightToLeft == RightToLeft.Yes)
				? MessageBoxOptions.RightAlign | MessageBoxOptions.RtlReading
				: (MessageBoxOptions)0;

			return MessageBox.Show(owner, content, title, buttons, icon, MessageBoxDefaultButton.Button1, options);
		}
	}
}
