namespace App.PropertyEditors
{
    using System;
    using System.Windows.Forms;

    using Telerik.WinControls.UI;

    /// <summary>
    /// Browse element whose button opens the form that CreateDialog makes; when the form closes
    /// with OK, the text that GetValueFromDialog reads from it becomes the element's value.
    /// </summary>
    internal class DialogBrowseElement<TDialog> : RadBrowseEditorElement where TDialog : Form
    {
        public Func<TDialog> CreateDialog { get; set; }

        public Func<TDialog, string> GetValueFromDialog { get; set; }

        protected override void ShowDialog()
        {
            if (this.CreateDialog == null)
            {
                return;
            }

            using (var dialog = this.CreateDialog())
            {
                var owner = this.TextBoxItem.Control != null ? this.TextBoxItem.Control.FindForm() : null;
                if (dialog.ShowDialog(owner) == DialogResult.OK && this.GetValueFromDialog != null)
                {
                    this.Value = this.GetValueFromDialog(dialog);
                }
            }
        }
    }
}
