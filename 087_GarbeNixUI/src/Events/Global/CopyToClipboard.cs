/*
 * Event with no data; its type alone is the message.
 */
namespace GarbeNix.UI.Events.Global
{
	public class CopyToClipboard
	{
		public CopyToClipboard()
		{
		}
	}
}
