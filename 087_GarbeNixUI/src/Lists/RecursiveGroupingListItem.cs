/*
 * Base for nodes of the grouping tree: each node holds text, an image, a parent link and
 * greyed/selected counters, and exposes its children through the abstract ItemEnumerator that
 * groups and leaves supply. Top-level nodes receive AssociatedCollection from the collection they
 * are placed in; Modified climbs the Parent links to the topmost node and forwards the change to
 * that node's collection.
 */
using System.Collections;
using System.Collections.Generic;
using System.Drawing;

namespace GarbeNix.UI.Lists
{
	public abstract class RecursiveGroupingListItem : IEnumerable<RecursiveGroupingListItem>
	{
		#region Fields (3) 

		private Image _image;

		private RecursiveGroupingListItem _parent;

		private string _text;
		private RecursiveGroupingListItemCollection _associatedCollection;

		#endregion Fields 

		protected RecursiveGroupingListItem(string text, Image image, RecursiveGroupingListItem parent)
		{
			Text = text;
			Image = image;
			Parent = parent;
		}

		#region Properties (6) 

		/// <summary>
		/// Row position in the collection's flattened list, rewritten on each rebuild; nodes hidden
		/// inside folded groups keep their previous value.
		/// </summary>
		public int FlatIndex { get; set; }

		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Greyed", Justification = "Spelling is correct.")]
		public int GreyedCount { get; set; }

		public Image Image
		{
			get
			{
				return this._image;
			}
			set
			{
				this._image = value;
			}
		}

		public RecursiveGroupingListItem Parent
		{
			get
			{
				return this._parent;
			}
			set
			{
				this._parent = value;
			}
		}

		public int SelectedCount { get; set; }

		public string Text
		{
			get
			{
				return this._text;
			}
			set
			{
				this._text = value;
			}
		}

		internal RecursiveGroupingListItemCollection AssociatedCollection
		{
			get
			{
				return this._associatedCollection;
			}
			set
			{
				this._associatedCollection = value;
			}
		}

		protected abstract IEnumerator<RecursiveGroupingListItem> ItemEnumerator { get; }

		#endregion Properties 

		#region Methods (2) 

		public IEnumerator<RecursiveGroupingListItem> GetEnumerator()
		{
			return this.ItemEnumerator;
		}

		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			return this.ItemEnumerator;
		}

		protected void Modified()
		{
			// Walks up to the topmost ancestor, so a change deep in the tree reaches the
			// collection; a tree whose top node has no collection notifies nothing.
			var root = this; // always get the root collection
			while (root.Parent != null)
			{
				root = root.Parent;
			}
			if (root.AssociatedCollection != null)
			{
				root.AssociatedCollection.Modified();
			}
		}

		#endregion Methods 
	}
}
