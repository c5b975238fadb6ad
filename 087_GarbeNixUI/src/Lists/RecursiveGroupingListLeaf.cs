/*
 * Leaf node of the grouping tree: it has no children and carries a Tag plus check and greyed
 * flags. Changing Checked or Greyed walks up the Parent links and adjusts SelectedCount or
 * GreyedCount on each ancestor, keeping group totals in step once the leaf is in a group;
 * OnCheckedChanged is a hook for subclasses.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace GarbeNix.UI.Lists
{
	public class RecursiveGroupingListLeaf : RecursiveGroupingListItem
	{
		#region Fields (3) 

		private bool _checked;
		private bool _greyed;

		private object _tag;

		#endregion Fields 

		public RecursiveGroupingListLeaf(string text, Image image, RecursiveGroupingListItem parent, bool @checked, object tag)
			 : base(text, image, parent)
		{
			// The field is set directly, so the initial state is not pushed into ancestors here; a
			// group's Add counts it when the leaf joins.
			this._checked = @checked;
			this.Tag = tag;
		}

		#region Properties (3) 

		public bool Checked
		{
			get
			{
				return this._checked;
			}
			set
			{
				// Only a real change touches ancestors: checking a leaf inside a group inside a
				// top group adds 1 to both groups, and setting true again adds nothing.
				if (this._checked != value)
				{
					var tmp = Parent;
					while (tmp != null)
					{
						if (value)
						{
							tmp.SelectedCount++;
						}
						else
						{
							tmp.SelectedCount--;
						}
						tmp = tmp.Parent;
					}
				}
				this._checked = value;
				// Runs on every set, including when the value did not change.
				OnCheckedChanged();
			}
		}

		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Greyed", Justification = "Spelling is correct.")]
		public bool Greyed
		{
			get
			{
				return this._greyed;
			}
			set
			{
				if (this._greyed != value)
				{
					var tmp = Parent;
					while (tmp != null)
					{
						if (value)
						{
							tmp.GreyedCount++;
						}
						else
						{
							tmp.GreyedCount--;
						}
						tmp = tmp.Parent;
					}
				}
				this._greyed = value;
			}
		}

		public object Tag
		{
			get
			{
				return this._tag;
			}
			set
			{
				this._tag = value;
			}
		}

		protected override IEnumerator<RecursiveGroupingListItem> ItemEnumerator
		{
			// A leaf never has children, so it yields an empty enumeration.
			get { return Enumerable.Empty<RecursiveGroupingListItem>().GetEnumerator(); }
		}

		#endregion Properties 

		#region Methods (1) 

		protected virtual void OnCheckedChanged()
		{
		}

		#endregion Methods 
	}
}
