/*
 * Design-time designer for a notebook page. As a parent designer it lets child controls be placed
 * on the page, and it offers two verbs that move the owning notebook to the next or previous page.
 * When it is disposed, it tells that notebook the page was removed. Initialize must run before
 * Verbs is read, because the verb collection is built there. The verbs and the disposal path both
 * reach the notebook through the page's Notebook property at the moment they run.
 */
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms.Design;
using GarbeNix.UI.Properties;

namespace GarbeNix.UI.PagedContainers
{
    internal class NotebookPageControlDesigner : ParentControlDesigner
    {
        private DesignerVerbCollection _verbs;

        public override void Initialize(IComponent component)
        {
            base.Initialize(component);
            // The verb handlers do not capture the notebook here; each click looks it up again
            // through OwningControl, so a page that moves to another notebook steps that notebook.
            _verbs = new DesignerVerbCollection
                         {
                             new DesignerVerb(Strings.NotebookPageControlDesigner_NextPage, OnNextPageClick),
                             new DesignerVerb(Strings.NotebookPageControlDesigner_PreviousPage, OnPreviousPageClick)
                         };
        }

        protected override void Dispose(bool disposing)
        {
            // The owner is told about removal only when the page still belongs to a
            // NotebookControl, so disposing a page that is already detached skips the callback.
            NotebookControl owner = disposing ? Page.Notebook : null;
            if (owner != null)
            {
                owner.OnPageRemoved(Page);
            }
            base.Dispose(disposing);
        }

        public override DesignerVerbCollection Verbs
        {
            get { return _verbs; }
        }

        private void OnNextPageClick(object obj, System.EventArgs e)
        {
            OwningControl.InternalNextPage();
        }

        private void OnPreviousPageClick(object obj, System.EventArgs e)
        {
            OwningControl.InternalPreviousPage();
        }

        private NotebookPage Page
        {
            get
            {
                // The as-cast yields null when the designed control is not a NotebookPage, rather
                // than throwing.
                return Control as NotebookPage;
            }
        }

        private NotebookControl OwningControl
        {
            get
            {
                NotebookControl control = Page.Notebook;
                // Asserts that the page is attached to a notebook before either verb uses it.
                System.Diagnostics.Trace.Assert(control != null);
                return control;
            }
        }
    }
}
