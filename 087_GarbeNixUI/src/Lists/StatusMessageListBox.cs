/*
 * Single-select, double-buffered list box of status messages on white, drawn by
 * StatusMessageListBoxRenderer in 10-point Segoe UI.
 */
using System.Drawing;
using GarbeNix.Common.Messages;

namespace GarbeNix.UI.Lists
{
	public class StatusMessageListBox : GenericSizableListBox<StatusMessage>
	{
		public StatusMessageListBox()
		{
			DoubleBuffered = true;
			BackColor = Color.White;
			Font = new Font("Segoe UI", 10f);
			AllowMultiSelect = false;
			Renderer = new StatusMessageListBoxRenderer();
		}
	}
}
