/*
 * Hosts a task pane's control as a tab page, docked to fill the page and given initial focus. The
 * tab title follows the control's Text through a TextChanged handler, and destroying the page
 * disposes the control.
 */
namespace GarbeNix.UI.Extensibility.PagedContainers
{
    using System;
    using System.Windows.Forms;
    using GarbeNix.UI.Extensibility.Interfaces;
    using GarbeNix.UI.PagedContainers;
    using TabPage = GarbeNix.UI.PagedContainers.TabPage;

    public class TaskPaneTabPage : TabPage
    {
        #region FIELDS

        private readonly Control _hostedControl;

        #endregion

        #region CONSTRUCTORS

        public TaskPaneTabPage(ITaskPane taskPane)
        {
            if (taskPane == null)
            {
                throw new ArgumentNullException("taskPane");
            }

            SuspendLayout();
            ///////////////////////////////////////////////////////
            // Set up control
            VisualStylesBorder = true;
            Image = taskPane.SmallImage;

            _hostedControl = taskPane.TaskPaneControl;
            // The title starts from taskPane.Title, not from the control's Text, and changes to
            // the control's Text only when that text later changes.
            _hostedControl.TextChanged += (s, e) => Title = _hostedControl.Text;

            Title = taskPane.Title;
            Controls.Add(_hostedControl);
            _hostedControl.Dock = DockStyle.Fill;

            StartFocus = _hostedControl;
            ResumeLayout(true);
            ///////////////////////////////////////////////////////
        }

        #endregion

        #region METHODS

        protected override void HandleDestroyInternal()
        {
            // Disposes only the hosted control; the ITaskPane object itself is not disposed here.
            _hostedControl.Dispose();
        }

        #endregion
    }
}
