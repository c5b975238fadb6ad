/*
 * Hosts a set of NotebookPage controls and shows at most one of them, the active page, docked to
 * fill the control. Changes to the Pages collection arrive through its Added, Removed and Cleared
 * events, which add or remove the child controls and pick a new active page when needed. Every
 * selection goes through SelectPage, which can be vetoed by ActivePageChanging, hides the old
 * page, lays out and shows the new one while drawing is suspended, then raises ActivePageChanged.
 * BeginInit/EndInit postpone ActivePageIndex, and nested BeginUpdate/EndUpdate calls postpone
 * showing the page.
 */
namespace GarbeNix.UI.PagedContainers
{
	using System;
	using System.Collections.Generic;
	using System.Collections.ObjectModel;
	using System.ComponentModel;
	using System.Diagnostics;
	using System.Diagnostics.CodeAnalysis;
	using System.Drawing;
	using System.Linq;
	using System.Windows.Forms;
	using System.Windows.Forms.Design;
	using Common.Collections.Generic;
	using Common.Helper;

	using GarbeNix.UI.Events;
	using GarbeNix.UI.Helper;

	[ToolboxBitmap(typeof(TabControl))]
	[Designer(typeof(NotebookControlDesigner))]
	public class NotebookControl : UserControl, ISupportInitialize
	{
		/// <summary>
		/// Page list whose Added, Removed and Cleared events are handled by this control, so child
		/// controls and the active page stay in step with it.
		/// </summary>
		private readonly EventableCollection<NotebookPage> _pages;
		private NotebookPage _activePage;
		/// <summary>
		/// True between BeginInit and EndInit; while set, the ActivePageIndex setter only records
		/// the value in _initActivePage.
		/// </summary>
		private bool _areInitialising;

		private int _initActivePage;
		/// <summary>
		/// Set on the first time the control becomes visible, so OnShown selects the first page
		/// only once.
		/// </summary>
		private bool _loaded;
		private bool _updating;
		/// <summary>
		/// Nesting depth of BeginUpdate calls; _updating stays true while it is above zero.
		/// </summary>
		private int _updatingCount;

		private IContainer components;

		public NotebookControl()
		{
			this.SelectFirstPage = true;
			this.InitializeComponent();

			this.DoubleBuffered = true;
			this._pages = new EventableCollection<NotebookPage>();
			this._pages.Added += this.PageItemAdded;
			this._pages.Removed += this.PageItemRemoved;
			this._pages.Cleared += this.PageCollectionCleared;
		}

		public event EventHandler<NotebookActivePageChangedEventArgs> ActivePageChanged;

		public event EventHandler<NotebookActivePageChangingEventArgs> ActivePageChanging;

		public event EventHandler<PageEventArgs> PageAdded;

		public event EventHandler<PageEventArgs> PageChanged;

		public event EventHandler<PageEventArgs> PageRemoved;

		public event EventHandler<EventArgs> PagesCleared;

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public NotebookPage ActivePage
		{
			get { return this._activePage; }
			set { this.SelectPage(value, false); }
		}

		public int ActivePageIndex
		{
			get
			{
				if (this._activePage == null)
					return -1;

				return this._activePage.Index;
			}

			set
			{
				if (this._areInitialising)
				{
					this._initActivePage = value;
					return;
				}

				// -1 or any index past the end clears the selection; with three pages, a value of
				// 3 selects no page.
				if ((value == -1) || (value >= this._pages.Count))
				{
					this.SelectPage(null, false);
					return;
				}

				var page = this._pages[value];
				// A page that is not selectable cannot be chosen by raw index; the setter throws
				// instead.
				if (!page.Selectable)
					throw new InvalidOperationException("Page is not selectable.");

				this.SelectPage(page, false);
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public int ActivePageSelectableIndex
		{
			get
			{
				if (this._activePage == null)
					return -1;

				return this._activePage.SelectableIndex;
			}
			set
			{
				// This index counts only selectable pages: with pages A (selectable), B (not), C
				// (selectable), a value of 1 selects C.
				var pages = this.SelectablePages;

				if ((value == -1) || (value >= pages.Count))
				{
					this.SelectPage(null, false);
					return;
				}

				var page = pages[value];
				Trace.Assert(page.Selectable);

				this.SelectPage(page, false);
			}
		}

		public int LastSelectablePageIndex
		{
			get
			{
				for (int i = this._pages.Count - 1; i >= 0; i--)
					if (this._pages[i].Selectable)
						return i;

				return -1;
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public virtual EventableCollection<NotebookPage> Pages
		{
			get { return this._pages; }
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual ReadOnlyCollection<NotebookPage> SelectablePages
		{
			// A new list is built on each call, so it is a snapshot of which pages were selectable
			// at that moment.
			get { return new ReadOnlyCollection<NotebookPage>(this._pages.Where(page => page.Selectable).ToList()); }
		}

		[DefaultValue(true)]
		[Description("Whether to move the notebook to the first page when it is first shown")]
		[Category("Behavior")]
		public bool SelectFirstPage { get; set; }

		protected sealed override bool DoubleBuffered
		{
			get { return base.DoubleBuffered; }
			set { base.DoubleBuffered = value; }
		}

		private bool InDesignMode
		{
			get
			{
				// Also counts as design mode when the parent is sited in a designer.
				var designMode = false;

				if (this.DesignMode)
					designMode = true;
				else
					if ((this.Parent != null) && (this.Parent.Site != null) && (this.Parent.Site.DesignMode))
						designMode = true;

				return designMode;
			}
		}

		public void BeginInit()
		{
			this._areInitialising = true;
		}

		public void BeginUpdate()
		{
			// Only the outermost call sets the flag; inner calls just raise the count.
			if (this._updatingCount++ == 0)
				this._updating = true;
		}

		public void EndInit()
		{
			this._areInitialising = false;

			// With SelectFirstPage on outside design mode, the recorded index is dropped and
			// OnShown selects the first selectable page instead.
			if (this.InDesignMode || !this.SelectFirstPage)
				this.ActivePageIndex = this._initActivePage;
		}

		public void EndUpdate()
		{
			// Only the call that balances the outermost BeginUpdate lays out and shows the active
			// page, which SelectPage skipped while updating.
			if (--this._updatingCount == 0)
			{
				this._updating = false;
				if (this._activePage != null)
				{
					ControlHelper.SuspendDrawing(this);
					ControlHelper.SuspendDrawing(this._activePage);
					this._activePage.PerformLayout();

					if (!this._activePage.Visible)
						this._activePage.Show();

					ControlHelper.ResumeDrawing(this._activePage, false);
					ControlHelper.ResumeDrawing(this, true);
				}
			}
		}

		[SuppressMessage("Microsoft.Usage", "CA2233:OperationsShouldNotOverflow", MessageId = "index+1",
			Justification = "If there are anywhere close to int.MaxValue pages in the notebook then God help the user.")]
		public int FindNextSelectablePageIndex(int index)
		{
			var ret = -1;
			// The search begins after the given index, so -1 starts at page 0; it returns -1 when
			// no later page is selectable.
			for (int i = index + 1; i < this._pages.Count; i++)
			{
				if (this._pages[i].Selectable)
				{
					ret = i;
					break;
				}
			}

			return ret;
		}

		public void FocusFirstChild()
		{
			FocusChild(this);
		}

		public void NextPage()
		{
			// With no later selectable page the index is -1, which the setter treats as clearing
			// the selection.
			this.ActivePageIndex = this.FindNextSelectablePageIndex(this.ActivePageIndex);
		}

		public void OnPageRemoved(NotebookPage page)
		{
			// Removing a page that is already gone does nothing.
			if (!this._pages.Contains(page))
				return;

			this._pages.Remove(page);
		}

		public int PageIndex(NotebookPage page)
		{
			return this._pages.IndexOf(page);
		}

		public void PreviousPage()
		{
			var index = this.ActivePageIndex;
			// With no active page the index is -1 and the loop does not run.
			if (index == 0)
				return;

			for (var i = index - 1; i >= 0; i--)
				if (this._pages[i].Selectable)
				{
					this.ActivePageIndex = i;
					break;
				}
		}

		public int SelectablePageIndex(NotebookPage page)
		{
			return this.SelectablePages.IndexOf(page);
		}

		internal static bool FocusChild(Control parent)
		{
			// Candidates are visible, enabled controls that are tab stops or have children to
			// search into.
			var controls = parent.Controls.Cast<Control>().Where(
				control => control.Visible && control.Enabled && (control.TabStop || (control.Controls.Count > 0))).ToList();

			if (controls.Count == 0)
				return false;

			// Controls are tried in TabIndex order.
			controls.Sort(new TabIndexComparer());

			// Leaf controls are selected if they can be; containers are searched depth-first, and
			// the first success ends the search.
			foreach (var control in controls)
				if (control.Controls.Count == 0)
				{
					if (!control.CanSelect)
						continue;

					control.Select();
					return true;
				}
				else
					if (FocusChild(control))
						return true;

			return false;
		}

		internal void InternalNextPage()
		{
			var index = this.ActivePageIndex;
			if (index == this._pages.Count - 1)
				return;

			// Steps by raw index without checking Selectable, so the setter throws if the next
			// page cannot be selected.
			this.ActivePageIndex = ++index;
		}

		internal void InternalPreviousPage()
		{
			var index = this.ActivePageIndex;
			if (index == 0)
				return;

			this.ActivePageIndex = --index;
		}

		protected override void OnLayout(LayoutEventArgs e)
		{
			// The active page is laid out before the control's own layout runs.
			if (this._activePage != null)
				this._activePage.PerformLayout();

			base.OnLayout(e);
		}

		protected override void OnVisibleChanged(EventArgs e)
		{
			if (this.Visible)
				this.OnShown();

			base.OnVisibleChanged(e);
		}

		private void OnShown()
		{
			if (this._loaded)
				return;

			this._loaded = true;

			if (!this.InDesignMode && this.SelectFirstPage)
				this.SelectFirstSelectablePage();
		}

		private void PageCollectionCleared(object sender, EventArgs e)
		{
			// Listeners are told first, then the selection is forced to none, then the page
			// controls are removed.
			this.PagesCleared.Raise(this);

			this.SelectPage(null, true);

			this.Controls.Clear();
		}

		private void PageItemAdded(object sender, AddedEventArgs<NotebookPage> e)
		{
			// A new page is hidden before it is added so it stays unseen until selected, and it is
			// docked to fill the control.
			e.Item.Hide();
			this.Controls.Add(e.Item);
			e.Item.Dock = DockStyle.Fill;
			e.Item.Changed += this.PageItemChanged;

			this.PageAdded.Raise(this, new PageEventArgs(e.Index, e.Item));

			// The first page added becomes the active page.
			if (this._activePage == null)
				this.SelectPage(e.Item, false);
		}

		private void PageItemChanged(object sender, EventArgs e)
		{
			var page = sender as NotebookPage;
			if (page != null)
				this.PageChanged.Raise(this, new PageEventArgs(page.Index, page));
		}

		private void PageItemRemoved(object sender, RemovedEventArgs<NotebookPage> e)
		{
			this.Controls.Remove(e.Item);

			// When the active page is removed, the page before its old position is chosen:
			// removing the active page at index 2 selects the page now at 1, removing index 0
			// selects the new page 0. The forced selection cannot be vetoed.
			if (Equals(e.Item, this._activePage))
			{
				if (this._pages.Count > 0)
				{
					var index = e.OldIndex - 1;
					if (index < 0)
						index = 0;

					this.SelectPage(this._pages[index], true);
				}
				else
					this.SelectPage(null, true);
			}

			this.PageRemoved.Raise(this, new PageEventArgs(e.OldIndex, e.Item));
		}

		private void SelectFirstSelectablePage()
		{
			NotebookPage page = null;
			if (this.SelectablePages.Count > 0)
				page = this.SelectablePages[0];

			// Cleared so that SelectPage has no old page to hide or report as changing.
			this._activePage = null;

			this.SelectPage(page, true);
			this.FocusFirstChild();
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes",
			Justification = "Susceptible to external exceptions in low resource situations.")]
		private void SelectPage(NotebookPage page, bool force)
		{
			try
			{
				// Kept for the ActivePageChanged arguments, since _activePage is overwritten
				// below.
				var oldPage = this._activePage;

				// Reselecting the current page without force does nothing and raises no events.
				if (!force && (this._activePage == page))
					return;

				if (this._activePage != null)
				{
					// The changing event is raised only when not forced and only when a page is
					// active; a handler vetoes by setting Allow to false.
					if (!force && (this.ActivePageChanging != null))
					{
						var e = new NotebookActivePageChangingEventArgs(this._activePage, page);
						this.ActivePageChanging(this, e);

						if (!e.Allow)
							return;
					}

					this._activePage.Hide();
				}

				this._activePage = page;

				if (this._activePage != null)
				{
					ControlHelper.SuspendDrawing(this);
					ControlHelper.SuspendDrawing(this._activePage);

					// While updating, the page is only assigned; EndUpdate later lays it out and
					// shows it.
					if (!this._updating)
					{
						this._activePage.Hide();
						this._activePage.PerformLayout();
						this._activePage.Show();
					}

					ControlHelper.ResumeDrawing(this._activePage, false);
					ControlHelper.ResumeDrawing(this, true);
				}

				// Raised for forced and unforced changes, including a change to no page.
				this.ActivePageChanged.Raise(this, new NotebookActivePageChangedEventArgs(oldPage, this._activePage));
			}
			catch
			{ }
		}

		#region Component Designer generated code

		protected override void Dispose(bool disposing)
		{
			if (disposing && (this.components != null))
				this.components.Dispose();

			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.SuspendLayout();

			this.Name = "NotebookControl";
			this.Size = new Size(317, 332);

			this.ResumeLayout(false);
		}

		#endregion

		private class TabIndexComparer : IComparer<Control>
		{
			/// <summary>
			/// Null controls sort after all others; non-null ones compare by TabIndex.
			/// </summary>
			public int Compare(Control x, Control y)
			{
				if ((x == null) && (y == null))
					return 0;
				if (x == null)
					return 1;
				if (y == null)
					return -1;

				return x.TabIndex.CompareTo(y.TabIndex);
			}
		}
	}

	/// <summary>
	/// A ParentControlDesigner lets child controls be placed on the notebook at design time.
	/// </summary>
	public class NotebookControlDesigner : ParentControlDesigner
	{
		public NotebookControlDesigner()
		{}
	}
}
