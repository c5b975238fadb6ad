/*
 * Holds the top-level items of the grouping tree for a list box, a flattened list of the visible
 * rows and a set of selected row indexes. The IList members work on the top-level list, and each
 * mutation calls Modified, which resets _lastVisibleCount to -1 and notifies the list box. Reading
 * VisibleCount counts visible rows with a Recursor and, when that count differs from the last one,
 * rebuilds _flattenedItems. GetItemAtIndex, the selection getters and FindNext/PreviousItemIndex
 * read that rebuilt list, so VisibleCount must be read after a change before row indexes are used.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Events;

namespace GarbeNix.UI.Lists
{
	public class RecursiveGroupingListItemCollection : IList<RecursiveGroupingListItem>
	{
		private readonly List<RecursiveGroupingListItem> _listItems = new List<RecursiveGroupingListItem>();
		/// <summary>
		/// Used as a set of flat row indexes with null values; keys enumerate in dictionary order,
		/// not sorted by index.
		/// </summary>
		private readonly Dictionary<int, object> _selectedIndexes = new Dictionary<int, object>();
		/// <summary>
		/// Scratch counter shared by the Recursor handlers; VisibleCount and ItemCount reset and
		/// fill it, and Flatten uses it as the list capacity.
		/// </summary>
		private int _currentItemCount;

		private List<RecursiveGroupingListItem> _flattenedItems = new List<RecursiveGroupingListItem>();
		/// <summary>
		/// -1 never equals a real count, so the next VisibleCount read always rebuilds.
		/// </summary>
		private int _lastVisibleCount = -1;

		#region Constructors (1) 

		public RecursiveGroupingListItemCollection(RecursiveGroupingListBox associatedListBox)
		{
			this.AssociatedListBox = associatedListBox;
		}

		#endregion Constructors 

		#region Properties (9) 

		public RecursiveGroupingListBox AssociatedListBox { get; private set; }

		public int Count
		{
			get
			{
				// Counts every node in the tree regardless of folding, not the number of top-level
				// items that the indexer, IndexOf and RemoveAt address.
				return this.ItemCount;
			}
		}

		/// <summary>
		/// Gets the first selected item in the flat list.
		/// </summary>
		/// <value>The first selected item.</value>
		public RecursiveGroupingListItem FirstSelectedItem
		{
			get
			{
				// Indexes beyond the current flat list are filtered out, so a selection left over
				// from a larger list yields null instead of throwing.
				return this._selectedIndexes.Count > 0 ?
						  this._selectedIndexes.Keys
							  .Where(i => i >= 0 && i < this._flattenedItems.Count)
							  .Select(i => this._flattenedItems[i])
							  .FirstOrDefault()
					  : null;
			}
		}

		/// <summary>
		/// Gets a value indicating whether the <see cref="T:System.Collections.Generic.ICollection`1"/> is read-only.
		/// </summary>
		/// <returns>true if the <see cref="T:System.Collections.Generic.ICollection`1"/> is read-only; otherwise, false.
		/// </returns>
		public bool IsReadOnly
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// Gets the current selected, flattened, items.
		/// </summary>
		/// <value>The selected items.</value>
		public IEnumerable<RecursiveGroupingListItem> SelectedItems
		{
			get
			{
				return
						_selectedIndexes.Keys.Where(i => i >= 0 && i < _flattenedItems.Count).Select(i => _flattenedItems[i]);
			}
		}

		internal IEnumerable<int> SelectedIndexes
		{
			get
			{
				return this._selectedIndexes.Keys;
			}
		}

		/// <summary>
		/// A copy of the selected indexes, safe to walk while the selection changes.
		/// </summary>
		internal IList<int> SelectedIndicesSnapshot
		{
			get
			{
				return new List<int>(this._selectedIndexes.Keys);
			}
		}

		/// <summary>
		/// Recounts the visible rows on every read. The flat list is rebuilt when the count
		/// changes or after the collection has been modified.
		/// </summary>
		internal int VisibleCount
		{
			get
			{
				// One expanded top-level group with two leaves and a folded sub-group of three:
				// the top group adds its 3 children plus 1 for itself, and the folded sub-group
				// adds nothing, giving 4 rows.
				this._currentItemCount = 0;
				var ir = new Recursor<RecursiveGroupingListItem>();
				ir.PreRecurseItem += this.ItemRecursorPreRecurseItem;
				foreach (var item in this._listItems)
				{
					ir.RecurseWithTopLevelEvents(item);
				}

				// A change that keeps the same row count without calling Modified, such as
				// SortItems, does not trigger a rebuild.
				if (this._currentItemCount != this._lastVisibleCount)
				{
					this._lastVisibleCount = this._currentItemCount;
					this.Flatten();
				}

				return this._currentItemCount;
			}
		}

		private int ItemCount
		{
			get
			{
				// Same walk as VisibleCount but ignoring fold state, and it never rebuilds the
				// flat list.
				this._currentItemCount = 0;
				var ir = new Recursor<RecursiveGroupingListItem>();
				ir.PreRecurseItem += this.ItemRecursorAllCountPreRecurseItem;
				foreach (var item in this._listItems)
				{
					ir.RecurseWithTopLevelEvents(item);
				}
				return this._currentItemCount;
			}
		}

		#endregion Properties 

		#region Indexers (1) 

		public RecursiveGroupingListItem this[int index]
		{
			get
			{
				// Addresses top-level items only; rows of the flat list come from GetItemAtIndex.
				return this._listItems[index];
			}
			set
			{
				if (value == null)
				{
					throw new ArgumentNullException("value");
				}
				this._listItems[index] = value;
				// Attaching this collection to the new top node lets Modified calls from anywhere
				// in its tree reach here.
				value.AssociatedCollection = this;
				Modified();
			}
		}

		#endregion Indexers 

		#region Methods (15) 

		public void Add(RecursiveGroupingListItem item)
		{
			if (item == null)
			{
				throw new ArgumentNullException("item");
			}
			this._listItems.Add(item);
			item.AssociatedCollection = this;
			Modified();
		}

		public void Clear()
		{
			this._listItems.Clear();
			Modified();
		}

		public bool Contains(RecursiveGroupingListItem item)
		{
			return this._listItems.Contains(item);
		}

		public void CopyTo(RecursiveGroupingListItem[] array, int arrayIndex)
		{
			var list = new List<RecursiveGroupingListItem>();
			// Enumerates top-level items only, so descendants are not copied.
			foreach (var item in this)
			{
				list.Add(item);
			}
			list.CopyTo(array, arrayIndex);
		}

		/// <summary>
		/// Returns the nearest leaf row after currentIndex, skipping group rows; at or past the
		/// last row it returns the last row, and when no leaf follows it returns currentIndex. With
		/// rows G0, L1, G2, L3, index 1 gives 3. The bound is the list box's VirtualListSize, which
		/// must match the flat list.
		/// </summary>
		public int FindNextItemIndex(int currentIndex)
		{
			var itemCount = this.AssociatedListBox.VirtualListSize;
			if (currentIndex >= itemCount - 1)
			{
				return itemCount - 1;
			}

			for (var i = currentIndex + 1; i < itemCount; i++)
			{
				if (this.GetItemAtIndex(i) is RecursiveGroupingListLeaf)
				{
					return i;
				}
			}

			return currentIndex;
		}

		/// <summary>
		/// Mirror of FindNextItemIndex: at or below 0 it returns 0, and with no earlier leaf it
		/// returns currentIndex.
		/// </summary>
		public int FindPreviousItemIndex(int currentIndex)
		{
			if (currentIndex <= 0)
			{
				return 0;
			}

			for (var i = currentIndex - 1; i >= 0; i--)
			{
				if (this.GetItemAtIndex(i) is RecursiveGroupingListLeaf)
				{
					return i;
				}
			}

			return currentIndex;
		}

		public IEnumerator<RecursiveGroupingListItem> GetEnumerator()
		{
			return this._listItems.GetEnumerator();
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return this._listItems.GetEnumerator();
		}

		/// <summary>
		/// Gets the item at a specific index in the flat list.
		/// </summary>
		/// <param name="index">The index.</param>
		/// <returns></returns>
		public RecursiveGroupingListItem GetItemAtIndex(int index)
		{
			return (index < 0 || index >= this._flattenedItems.Count) ? null :
				    this._flattenedItems[index];
		}

		public int IndexOf(RecursiveGroupingListItem item)
		{
			return this._listItems.IndexOf(item);
		}

		public void Insert(int index, RecursiveGroupingListItem item)
		{
			if (item == null)
			{
				throw new ArgumentNullException("item");
			}
			this._listItems.Insert(index, item);
			item.AssociatedCollection = this;
			Modified();
		}

		public bool Remove(RecursiveGroupingListItem item)
		{
			// The notification is sent even when the item is not in the list.
			Modified();
			return this._listItems.Remove(item);
		}

		public void RemoveAt(int index)
		{
			this._listItems.RemoveAt(index);
			Modified();
		}

		internal void AddSelectedIndex(int index)
		{
			if (!this._selectedIndexes.ContainsKey(index))
			{
				this._selectedIndexes.Add(index, null);
			}
		}

		internal void ChangeState(RecursiveGroupingListGroup group)
		{
			// Folding or expanding shifts the rows below the group, so stored row indexes would
			// point at other items; the selection is cleared for that reason.
			group.State = (group.State == GroupState.Folded) ? GroupState.Expanded : GroupState.Folded;
			Modified();

			this._selectedIndexes.Clear();
		}

		internal bool IsSelected(int index)
		{
			return this._selectedIndexes.ContainsKey(index);
		}

		internal void Modified()
		{
			this._lastVisibleCount = -1;
			if (AssociatedListBox != null)
			{
				AssociatedListBox.Modified();
			}
		}

		/// <summary>
		/// Forwards a single-row change without resetting _lastVisibleCount, so the flat list is
		/// kept.
		/// </summary>
		internal void Modified(int index)
		{
			if (AssociatedListBox != null)
			{
				AssociatedListBox.Modified(index);
			}
		}

		/// <summary>
		/// Toggles membership: a selected index becomes unselected and an unselected one selected.
		/// </summary>
		internal void NegateSelectedIndex(int index)
		{
			if (this._selectedIndexes.ContainsKey(index))
			{
				this._selectedIndexes.Remove(index);
			}
			else
			{
				this._selectedIndexes.Add(index, null);
			}
		}

		internal void RemoveSelectedIndex(int index)
		{
			if (this._selectedIndexes.ContainsKey(index))
			{
				this._selectedIndexes.Remove(index);
			}
		}

		internal void SetSelectedIndex(int index)
		{
			// Replaces the whole selection with the single index.
			this._selectedIndexes.Clear();
			this._selectedIndexes.Add(index, null);
		}

		private void Flatten()
		{
			// Groups are appended before their children and leaves after their (empty) child walk,
			// giving depth-first display order; each node's FlatIndex is its row. An expanded
			// group G holding leaf L and folded group F with two leaves yields G=0, L=1, F=2.
			this._flattenedItems = new List<RecursiveGroupingListItem>(this._currentItemCount);
			var ir = new Recursor<RecursiveGroupingListItem>();
			ir.PreRecurseItem += this.FlattenRecursorPreRecurseItem;
			ir.PostRecurseItem += this.FlattenRecursorPostRecurseItem;
			foreach (var item in this._listItems)
			{
				ir.RecurseWithTopLevelEvents(item);
			}
		}

		private void FlattenRecursorPostRecurseItem(object sender, PostRecurseEventArgs<RecursiveGroupingListItem> e)
		{
			var listLeaf = e.Item as RecursiveGroupingListLeaf;
			if (listLeaf != null)
			{
				listLeaf.FlatIndex = this._flattenedItems.Count;
				this._flattenedItems.Add(listLeaf);
			}
		}

		private void FlattenRecursorPreRecurseItem(object sender, PreRecurseEventArgs<RecursiveGroupingListItem> e)
		{
			var group = e.Item as RecursiveGroupingListGroup;
			if (group != null)
			{
				group.FlatIndex = this._flattenedItems.Count;
				this._flattenedItems.Add(group);
				// Folded groups still get a row of their own, but their descendants stay out of
				// the flat list.
				e.SkipChildren = group.State == GroupState.Folded;
			}
		}

		private void ItemRecursorAllCountPreRecurseItem(object sender, PreRecurseEventArgs<RecursiveGroupingListItem> e)
		{
			var group = e.Item as RecursiveGroupingListGroup;
			if (group != null)
			{
				// Each group counts its direct children, and a top-level node counts itself
				// because no parent counts it, so no node is counted twice.
				this._currentItemCount += group.Count;
				if (group.Parent == null)
				{
					this._currentItemCount++;
				}
			}
			else if (e.Item is RecursiveGroupingListLeaf && e.Item.Parent == null)
			{
				this._currentItemCount++;
			}
		}

		private void ItemRecursorPreRecurseItem(object sender, PreRecurseEventArgs<RecursiveGroupingListItem> e)
		{
			var group = e.Item as RecursiveGroupingListGroup;
			if (group != null)
			{
				if (group.State == GroupState.Expanded)
				{
					// Only expanded groups count their children; a folded group is still counted
					// once by its parent's Count or, at top level, by itself.
					this._currentItemCount += group.Count;
				}
				else
				{
					e.SkipChildren = true;
				}

				if (group.Parent == null)
				{
					this._currentItemCount++;
				}
			}
			else
			{
				if (e.Item is RecursiveGroupingListLeaf && e.Item.Parent == null)
				{
					this._currentItemCount++;
				}
			}
		}

		#endregion Methods 
	}
}
