/*
 * Property grid editor that shows a string in a read-only browse element. The element's button
 * hands this editor to a callback, which can then set its Value.
 */
namespace App.PropertyEditors
{
    using System;
    using System.Windows.Forms;

    using Telerik.WinControls;
    using Telerik.WinControls.UI;

    internal class ReadOnlyBrowseEditor : BaseInputEditor
    {
        private readonly Action _showEditor;
        private string value;

        public ReadOnlyBrowseEditor(Action<IValueEditor> showEditor)
        {
            // Captures this editor, so the caller's callback receives the editor instance and not
            // only a click.
            this._showEditor = () =>
            {
                showEditor(this);
            };
        }

        public override Type DataType
        {
            get
            {
                return typeof(string);
            }
        }

        public override object Value
        {
            get
            {
                return this.value;
            }

            set
            {
                var textBoxItem = this.BrowseElement.TextBoxItem;
                // Null becomes an empty string, and that one string is written to the field, the
                // element text and the text box.
                this.BrowseElement.Text = textBoxItem.Text = this.value = (value == null) ? string.Empty : value.ToString();
            }
        }

        protected BrowseEditorElement BrowseElement
        {
            get
            {
                return (BrowseEditorElement)this.EditorElement;
            }
        }

        public override void BeginEdit()
        {
            this.BrowseElement.ShowEditor = this._showEditor;
            // The callback is handed over, and read-only is set again, at the start of each edit.
            this.BrowseElement.TextBoxItem.ReadOnly = true;
            base.BeginEdit();
        }

        protected override RadElement CreateEditorElement()
        {
            return new BrowseEditorElement();
        }
    }
}
