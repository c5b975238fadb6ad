/*
 * Disposes each tool strip item in a collection, recursing into drop-down subitems first, then
 * clears the collection; a null collection does nothing.
 */
using System.Linq;
using System.Windows.Forms;

namespace GarbeNix.UI.Helper
{
	public static class ToolStripItemCollectionExtensions
	{
		public static void DisposeAndClearItems(this ToolStripItemCollection itemCollection)
		{
			if (itemCollection == null) return;
			// Loops over a copied list, so changes to the collection during disposal don't disturb
			// the loop.
			foreach (var item in itemCollection.Cast<ToolStripItem>().ToList())
			{
				var t = item as ToolStripDropDownItem;
				if (t != null)
				{
					DisposeAndClearItems(t.DropDownItems);
				}
				item.Tag = null;
				item.Dispose();
			}
			itemCollection.Clear();
		}
	}
}
