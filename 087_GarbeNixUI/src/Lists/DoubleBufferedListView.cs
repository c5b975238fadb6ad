/*
 * Turns on double buffering and border selection for a ListView once its native window exists. The
 * current extended styles are read from the control, the two flags are added, and the result is
 * written back, so any styles already set stay in place.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Forms;

namespace GarbeNix.UI.Lists
{
	public class DoubleBufferedListView : ListView
	{

		public DoubleBufferedListView()
		{
			
		}

		protected override void OnHandleCreated(EventArgs e)
		{
			// The base call runs first so that Handle refers to the created window before any
			// messages are sent to it; a recreated handle passes through here again and gets the
			// styles reapplied.
			base.OnHandleCreated(e);
			// The styles are changed only when Helper.NativeMethods.IsAvailable is true; otherwise
			// the list keeps its default styles.
			if (Helper.NativeMethods.IsAvailable)
			{
				SetExStyles();
			}
		}

		[SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", MessageId = "GarbeNix.UI.Helper.NativeMethods.SendMessage(System.IntPtr,System.Int32,System.IntPtr,System.IntPtr)", Justification = "No sensible alternative action available.")]
		void SetExStyles()
		{
			// Reading first and OR-ing in the new flags is what keeps the extended styles already
			// on the control.
			var styles = (ListViewExtendedStyles)Helper.NativeMethods.SendMessage(Handle, (int)ListViewMessages.GetExtendedStyle, IntPtr.Zero, IntPtr.Zero);
			styles |= ListViewExtendedStyles.DoubleBuffer | ListViewExtendedStyles.BorderSelect;
			Helper.NativeMethods.SendMessage(Handle, (int)ListViewMessages.SetExtendedStyle, IntPtr.Zero, (IntPtr)(int)styles);
		}

		[FlagsAttribute]
		enum ListViewExtendedStyles
		{
			BorderSelect = 0x00008000,
			DoubleBuffer = 0x00010000,
		}

		enum ListViewMessages
		{
			First = 0x1000,
			SetExtendedStyle = (First + 54),
			GetExtendedStyle = (First + 55),
		}
	}
}
