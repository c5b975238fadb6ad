namespace GarbeNix.UI.PagedContainers
{
    using System;
    using System.ComponentModel;
    using System.ComponentModel.Design;
    using System.Diagnostics.CodeAnalysis;
    using System.Windows.Forms;
    using System.Windows.Forms.Design;

    using NotebookDesigners;

    using GarbeNix.Common.Helper;
    using GarbeNix.UI.Properties;

    /// <summary>
    /// The individual notebook page that can be placed on a <see cref="NotebookControl"/>.
    /// </summary>
    [ToolboxItem(false)]
    [Designer(typeof(NotebookPageDesigner))]
    public class NotebookPage : Panel
    {
        /// <summary>
        /// Backing description field.
        /// </summary>
        private string _description;

        /// <summary>
        /// Set once <see cref="Control.OnEnter"/> has been invoked on first becoming visible.
        /// </summary>
        private bool _enterFired;

        /// <summary>
        /// Backing localizable title field.
        /// </summary>
        private string _title;

        /// <summary>
        /// Fired when <see cref="Title"/>, <see cref="Description"/> or <see cref="Selectable"/> changes.
        /// </summary>
        private EventHandler<EventArgs> _changed;

        /// <summary>
        /// If true allows the tab to be selected.
        /// </summary>
        private bool _selectable = true;

        /// <summary>
        /// Initializes a new instance of the <see cref="NotebookPage"/> class.
        /// </summary>
        public NotebookPage()
        {
        }

        /// <summary>
        /// Fires when <see cref="Title"/>, <see cref="Description"/> or <see cref="Selectable"/> changes.
        /// </summary>
        public event EventHandler<EventArgs> Changed
        {
            // The event forwards to the private delegate so the property setters can raise it
            // through _changed.
            add { _changed += value; }
            remove { _changed -= value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is active.
        /// </summary>
        /// <value>If true the page is active.</value>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool Active
        {
            get
            {
                // A page that has no parent or sits outside a NotebookControl cannot report
                // whether it is active.
                if (Notebook == null)
                {
                    throw new InvalidOperationException("Cannot query Active when not added to a notebook");
                }

                // This is false while the notebook has no active page.
                return Equals(this, Notebook.ActivePage);
            }

            set
            {
                if (Notebook == null)
                {
                    throw new InvalidOperationException("Cannot set Active when not added to a notebook");
                }

                // Passing false clears the notebook's active page even when this page was not the
                // active one.
                Notebook.ActivePage = value ? this : null;
            }
        }

        /// <summary>
        /// Gets or sets the page description.
        /// </summary>
        /// <value>The page description.</value>
        [Localizable(true)]
        public string Description
        {
            get { return _description; }
            set 
            { 
                _description = value;
                // The value is not compared with the old one, so Changed fires on every
                // assignment, including the same value or null.
                _changed.Raise(this);
            }
        }

        /// <summary>
        /// Gets the index of this tab page.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public int Index
        {
            get
            {
                if (Notebook == null)
                {
                    throw new InvalidOperationException("Cannot query Index when not added to a notebook");
                }

                return Notebook.PageIndex(this);
            }
        }

        /// <summary>
        /// Gets the notebook that owns this page if any.
        /// </summary>
        /// <value>The notebook that owns this page.</value>
        public NotebookControl Notebook
        {
            get
            {
                if (Parent == null)
                {
                    return null;
                }

                // A parent of any other type also yields null. Active, Index and SelectableIndex
                // then throw InvalidOperationException.
                return Parent as NotebookControl;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the tab can be selected.
        /// </summary>
        public bool Selectable
        {
            get { return _selectable; }
            // Changed fires even when the value is unchanged, so listeners refresh the tab on each
            // assignment.
            set { _selectable = value; _changed.Raise(this); }
        }

        /// <summary>
        /// Gets index in this notebook of the first selectable page that precedes the specified page.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "SelectableIndex", Justification = "Spelling is correct.")]
        public int SelectableIndex
        {
            get
            {
                if (Notebook == null)
                {
                    throw new InvalidOperationException("Cannot query SelectableIndex when not added to a notebook");
                }

                return Notebook.SelectablePageIndex(this);
            }
        }

        /// <summary>
        /// Gets or sets the page title.
        /// </summary>
        /// <value>The page title.</value>
        [Localizable(true)]
        public string Title
        {
            get { return _title; }
            // As with Description, Changed fires on every assignment, with no check for equality.
            set { _title = value; _changed.Raise(this); }
        }

        /// <summary>
        /// Raises the <see cref="Panel.Layout"/> event.
        /// </summary>
        /// <param name="levent">A <see cref="System.Windows.Forms.LayoutEventArgs"/> that contains the event data.</param>
        protected override void OnLayout(LayoutEventArgs levent)
        {
            // Each child is asked to lay itself out before the page raises its own Layout event.
            foreach (Control control in Controls)
            {
                control.PerformLayout();
            }

            base.OnLayout(levent);
        }

        /// <summary>
        /// Raises the <see cref="Control.VisibleChanged"/> event.
        /// </summary>
        /// <param name="e">An <see cref="EventArgs"/> that contains the event data.</param>
        protected override void OnVisibleChanged(EventArgs e)
        {
            // OnEnter is raised only on the first change to visible. Later show and hide cycles
            // never raise it again. The flag is set after the call, so if OnEnter throws, the next
            // change to visible tries again.
            if (Visible && _enterFired == false)
            {
                OnEnter(EventArgs.Empty);
                _enterFired = true;
            }

            base.OnVisibleChanged(e);
        }
    }
}
