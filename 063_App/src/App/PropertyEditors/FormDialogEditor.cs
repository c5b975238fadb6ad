/*
 * Property grid editor for strings, built on a DialogBrowseElement that receives a dialog factory
 * and a value reader. BeginEdit hooks the Enter key and the button click, and EndEdit unhooks
 * them. Either event stores the text box text as the value and ends the grid edit.
 */
namespace App.PropertyEditors
{
    using System;
    using System.Windows.Forms;

    using Telerik.WinControls;
    using Telerik.WinControls.UI;

    internal class FormDialogEditor<TDialog> : BaseInputEditor where TDialog : Form
    {
        private Func<TDialog> _createDialog;

        private Func<TDialog, string> _getValueFromDialog;

        public Func<TDialog> CreateDialog
        {
            get
            {
                return this._createDialog;
            }

            set
            {
                this._createDialog = value;
                // If no editor element exists yet, the delegate stays only in this field.
                if (this.BrowseElement != null)
                {
                    this.BrowseElement.CreateDialog = value;
                }
            }
        }

        public override Type DataType
        {
            get
            {
                return typeof(string);
            }
        }

        public Func<TDialog, string> GetValueFromDialog
        {
            get
            {
                return this._getValueFromDialog;
            }

            set
            {
                this._getValueFromDialog = value;
                if (this.BrowseElement != null)
                {
                    this.BrowseElement.GetValueFromDialog = value;
                }
            }
        }

        protected DialogBrowseElement<TDialog> BrowseElement
        {
            get
            {
                // The cast fails if EditorElement is not a DialogBrowseElement;
                // CreateEditorElement always supplies one.
                return (DialogBrowseElement<TDialog>)this.EditorElement;
            }
        }

        public override object Value
        {
            get
            {
                return this.BrowseElement.Value;
            }

            set
            {
                // Non-null values are converted with the current culture, so 1.5 under a
                // comma-decimal culture becomes "1,5"; null stays null.
                this.BrowseElement.Value = value != null ? Convert.ToString(value, System.Globalization.CultureInfo.CurrentCulture) : null;
            }
        }

        /// <summary>
        /// Handlers added here are removed in EndEdit, so repeated edits don't stack subscriptions.
        /// </summary>
        public override void BeginEdit()
        {
            this.BrowseElement.TextBoxItem.PreviewKeyDown += this.TextBoxItemOnPreviewKeyDown;
            this.BrowseElement.BrowseButton.Click += this.BrowseButtonOnClick;
            base.BeginEdit();
        }

        public override bool EndEdit()
        {
            this.BrowseElement.TextBoxItem.PreviewKeyDown -= this.TextBoxItemOnPreviewKeyDown;
            this.BrowseElement.BrowseButton.Click -= this.BrowseButtonOnClick;
            return base.EndEdit();
        }

        protected override RadElement CreateEditorElement()
        {
            return new DialogBrowseElement<TDialog>();
        }

        /// <summary>
        /// Commits the text box text as it stands at the moment of the click.
        /// </summary>
        private void BrowseButtonOnClick(object sender, EventArgs eventArgs)
        {
            this.SetValue(this.BrowseElement.TextBoxItem.Text);
        }

        private void SetValue(string value)
        {
            this.BrowseElement.Value = value;
            // The table edit is ended only when a PropertyGridItemElement owns this editor;
            // otherwise the value is just stored.
            var propertyGridItemElement = this.OwnerElement as PropertyGridItemElement;
            if (propertyGridItemElement != null)
            {
                propertyGridItemElement.PropertyTableElement.EndEdit();
            }
        }

        private void TextBoxItemOnPreviewKeyDown(object sender, PreviewKeyDownEventArgs previewKeyDownEventArgs)
        {
            // Pressing Enter commits the typed text in the same way as a button click.
            if (previewKeyDownEventArgs.KeyCode == Keys.Return || previewKeyDownEventArgs.KeyCode == Keys.Enter)
            {
                this.SetValue(this.BrowseElement.TextBoxItem.Text);
            }
        }
    }
}
