/*
 * Represents a foldable, checkable node in a tree of list items that keeps running totals of
 * greyed, checked and leaf descendants. Add and AddRange append children, fold each child's counts
 * into this group's totals and set the child's Parent; unless drawing is suspended they then call
 * Modified, which climbs to the root and notifies its owning collection. CheckAll and UncheckAll
 * walk the subtree with a Recursor, setting Checked on each leaf it visits and raising LeafChecked
 * or LeafUnchecked per leaf. The collection reads State to decide whether this group's children
 * appear in the flat list.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Events;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Events;

namespace GarbeNix.UI.Lists
{
	public class RecursiveGroupingListGroup : RecursiveGroupingListItem
	{
		#region Fields (5) 

		/// <summary>
		/// Written directly by the constructor, so the initial value does not reset
		/// CollapsedReportingState the way the State setter does.
		/// </summary>
		private GroupState _state;
		public event EventHandler<RecursiveGroupingListLeafCheckedEventArgs> LeafChecked;

		public event EventHandler<RecursiveGroupingListLeafCheckedEventArgs> LeafUnchecked;

		/// <summary>
		/// Direct children only, in display order; SortItems reorders this list in place.
		/// </summary>
		private readonly List<RecursiveGroupingListItem> _groupItems = new List<RecursiveGroupingListItem>();

		#endregion Fields 

		public RecursiveGroupingListGroup(
			 string text,
			 Image image,
			 RecursiveGroupingListItem parent,
			 GroupState initialState,
			 bool checkable,
			 bool foldable)
			 : base(text, image, parent)
		{
			this._state = initialState;
			this.Checkable = checkable;
			this.Foldable = foldable;
		}

		#region Properties (7) 

		public bool Checkable { get; private set; }

		public CollapsedGroupItemReportingState CollapsedReportingState { get; set; }

		/// <summary>
		/// Counts direct children, not all descendants; a group holding one leaf and one sub-group
		/// of three leaves reports 2.
		/// </summary>
		public int Count
		{
			get
			{
				return this._groupItems.Count;
			}
		}

		public bool Foldable { get; private set; }

		/// <summary>
		/// Total leaves anywhere below this group, summed through nested groups when items are
		/// added and reset by Clear.
		/// </summary>
		public int LeafCount { get; set; }

		public GroupState State
		{
			get
			{
				return this._state;
			}
			set
			{
				this._state = value;
				// Any fold or expand drops a SelectedAll or SelectedNone mark left by CheckAll or
				// UncheckAll.
				this.CollapsedReportingState = CollapsedGroupItemReportingState.None;
			}
		}

		protected override IEnumerator<RecursiveGroupingListItem> ItemEnumerator
		{
			get
			{
				return this._groupItems.GetEnumerator();
			}
		}

		#endregion Properties 

		#region Methods (5) 

		/// <summary>
		/// A leaf adds 1 to LeafCount, plus 1 to GreyedCount and SelectedCount when flagged; a
		/// sub-group adds its own totals. Adding a group with GreyedCount 1, SelectedCount 2 and
		/// LeafCount 5 raises these totals by 1, 2 and 5. The totals of this group's own ancestors
		/// are not changed here.
		/// </summary>
		public void Add(RecursiveGroupingListItem item, bool suspendedDrawing)
		{
			if (item == null)
			{
				throw new ArgumentNullException("item");
			}
			this._groupItems.Add(item);

			var listLeaf = item as RecursiveGroupingListLeaf;
			if (listLeaf != null)
			{
				if (listLeaf.Greyed)
				{
					this.GreyedCount++;
				}
				if (listLeaf.Checked)
				{
					this.SelectedCount++;
				}
				this.LeafCount++;
			}
			else
			{
				// A sub-group contributes its totals as they stand now; items later added to that
				// sub-group update only the sub-group, not this group.
				this.GreyedCount += item.GreyedCount;
				this.SelectedCount += item.SelectedCount;

				var listGroup = item as RecursiveGroupingListGroup;
				if (listGroup != null)
				{
					this.LeafCount += listGroup.LeafCount;
				}
			}
			// Linking the parent lets later Checked or Greyed changes on a leaf walk up through
			// this group's counters.
			item.Parent = this;
			// Passing true lets callers batch many adds and trigger one refresh themselves.
			if (!suspendedDrawing)
			{
				Modified();
			}
		}

		/// <summary>
		/// Does the same bookkeeping as Add for each item, but notifies the root collection at most
		/// once, after the whole batch.
		/// </summary>
		public void AddRange(IEnumerable<RecursiveGroupingListItem> items, bool suspendedDrawing)
		{
			if (items == null)
			{
				throw new ArgumentNullException("items");
			}
			foreach (var item in items)
			{
				this._groupItems.Add(item);

				var listLeaf = item as RecursiveGroupingListLeaf;
				if (listLeaf != null)
				{
					if (listLeaf.Greyed)
					{
						this.GreyedCount++;
					}
					if (listLeaf.Checked)
					{
						this.SelectedCount++;
					}
					this.LeafCount++;
				}
				else
				{
					this.GreyedCount += item.GreyedCount;
					this.SelectedCount += item.SelectedCount;

					var listGroup = item as RecursiveGroupingListGroup;
					if (listGroup != null)
					{
						this.LeafCount += listGroup.LeafCount;
					}
				}

				item.Parent = this;
			}
			if (!suspendedDrawing)
			{
				Modified();
			}
		}

		/// <summary>
		/// GreyedCount, SelectedCount and LeafCount of this group are reset to zero after
		/// clearing.
		/// </summary>
		public void Clear()
		{
			this._groupItems.Clear();
			this.GreyedCount = 0;
			this.SelectedCount = 0;
			this.LeafCount = 0;
			// Unlike Add, Clear notifies the root collection unconditionally.
			this.Modified();
		}

		public void SortItems(IComparer<RecursiveGroupingListItem> comparer)
		{
			// Only the order changes, so counts stay valid; no Modified call is made, so the flat
			// list shows the new order only after its next rebuild.
			this._groupItems.Sort(comparer);
		}

		internal void CheckAll()
		{
			// The mark is set before the walk; a later State assignment clears it back to None.
			CollapsedReportingState = CollapsedGroupItemReportingState.SelectedAll;
			var ir = new Recursor<RecursiveGroupingListItem>();
			// A fresh Recursor per call, so no handler carries over from an earlier CheckAll or
			// UncheckAll.
			ir.PreRecurseItem += this.CheckRecursorPreRecurseItem;
			ir.RecurseWithTopLevelEvents(this);
		}

		internal void UncheckAll()
		{
			CollapsedReportingState = CollapsedGroupItemReportingState.SelectedNone;
			var ir = new Recursor<RecursiveGroupingListItem>();
			ir.PreRecurseItem += this.UncheckRecursorPreRecurseItem;
			ir.RecurseWithTopLevelEvents(this);
		}

		private void CheckRecursorPreRecurseItem(object sender, PreRecurseEventArgs<RecursiveGroupingListItem> e)
		{
			var leaf = e.Item as RecursiveGroupingListLeaf;
			if (leaf != null)
			{
				// Setting Checked adjusts ancestors' SelectedCount only on a real change, but the
				// event is raised for every visited leaf, even one already checked.
				leaf.Checked = true;
				this.LeafChecked.Raise(this, new RecursiveGroupingListLeafCheckedEventArgs(leaf));
			}
		}

		private void UncheckRecursorPreRecurseItem(object sender, PreRecurseEventArgs<RecursiveGroupingListItem> e)
		{
			var leaf = e.Item as RecursiveGroupingListLeaf;
			if (leaf != null)
			{
				// Mirrors the check handler: ancestors' SelectedCount drops only for leaves that
				// were checked, yet LeafUnchecked fires for each leaf visited.
				leaf.Checked = false;
				this.LeafUnchecked.Raise(this, new RecursiveGroupingListLeafCheckedEventArgs(leaf));
			}
		}

		#endregion Methods 
	}
}
