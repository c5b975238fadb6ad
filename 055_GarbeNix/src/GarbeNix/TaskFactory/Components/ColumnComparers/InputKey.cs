/*
 * Pairs a key column's comparer with three index values, none validated here.
 */
namespace GarbeNix.TaskFactory.Components.ColumnComparers
{
	public class InputKey
	{

		public ColumnComparer Comparer { get; set; }

		public int ColumnIndex { get; set; }

		public int ChildColumnIndex { get; set; }

		public int QueueKeyIndex { get; set; }
	}
}
