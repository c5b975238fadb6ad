namespace NotebookDesigners
{
    using System;
    using System.ComponentModel.Design;
    using System.Diagnostics;
    using System.Windows.Forms.Design;

    using GarbeNix.UI.PagedContainers;
    using GarbeNix.UI.Properties;

    /// <summary>
    /// Designer to handle parenting the notebook page.
    /// </summary>
    internal class NotebookPageDesigner : ParentControlDesigner
    {
        #region Private Fields

        /// <summary>
        /// List of verbs supported.
        /// </summary>
        private DesignerVerbCollection _verbCollection;

        #endregion

        /// <summary>
        /// Gets the owning control.
        /// </summary>
        private NotebookControl OwningControl
        {
            get
            {
                NotebookControl control = Page.Notebook;
                Trace.Assert(control != null);
                return control;
            }
        }

        /// <summary>
        /// Gets the owning page.
        /// </summary>
        private NotebookPage Page
        {
            get { return Control as NotebookPage; }
        }

        /// <summary>
        /// Gets the list of verbs supported.
        /// </summary>
        public override DesignerVerbCollection Verbs
        {
            get { return _verbCollection; }
        }

        /// <summary>
        /// Initializes the designer with the specified component.
        /// </summary>
        /// <param name="component">The component.</param>
        public override void Initialize(System.ComponentModel.IComponent component)
        {
            base.Initialize(component);

            _verbCollection = new DesignerVerbCollection()
                                  {
                                      new DesignerVerb(Strings.NotebookPageControlDesigner_NextPage, OnNextPageClick),
                                      new DesignerVerb(Strings.NotebookPageControlDesigner_PreviousPage, OnPreviousPageClick)
                                  };
        }

        #region Protected Methods

        /// <summary>
        /// Releases the unmanaged resources used by the <see cref="T:System.Windows.Forms.Design.ParentControlDesigner"/> and optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources.</param>
        protected override void Dispose(Boolean disposing)
        {
            if (disposing)
            {
                if (Page.Parent != null
                    && Page.Parent.Parent != null
                    && Page.Parent.Parent is NotebookControl)
                {
                    OwningControl.OnPageRemoved(Page);
                }
            }

            base.Dispose(disposing);
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Moves the owning notebook to its next page.
        /// </summary>
        /// <param name="obj">The button that raises the event.</param>
        /// <param name="e">The arguments for the event.</param>
        private void OnNextPageClick(Object obj, EventArgs e)
        {
            OwningControl.InternalNextPage();
        }

        /// <summary>
        /// Moves the owning notebook to its previous page.
        /// </summary>
        /// <param name="obj">The button that raises the event.</param>
        /// <param name="e">The arguments for the event.</param>
        private void OnPreviousPageClick(Object obj, EventArgs e)
        {
            OwningControl.InternalPreviousPage();
        }

        #endregion
    }
}
