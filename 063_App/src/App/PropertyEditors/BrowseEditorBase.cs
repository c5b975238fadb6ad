namespace App.PropertyEditors
{
    using System;
    using System.Globalization;
    using System.Windows.Forms;
    using Telerik.WinControls;
    using Telerik.WinControls.Primitives;
    using Telerik.WinControls.UI;

    /// <summary>
    /// This represents a base class for derived BaseInputEditors
    /// </summary>
    internal abstract class BrowseEditorBase : BaseInputEditor
    {
        /// <summary>
        /// Gets the type of the editor dialog.
        /// </summary>
        /// <value>The type of the editor dialog.</value>
        protected abstract BrowseEditorDialogType EditorDialogType { get; }

        /// <summary>
        /// Gets the text editor element.  This is a convenience method for 
        /// Telerik.WinControls.UI.RadBrowseEditorElement and is only here to make 
        /// code more readable.
        /// </summary>
        protected RadBrowseEditorElement BrowseElement
        {
            // The cast holds because CreateEditorElement always builds a RadBrowseEditorElement;
            // any other element would throw here.
            get { return (RadBrowseEditorElement)EditorElement; }
        }

        /// <summary>
        /// Gets the data type of the editor.
        /// </summary>
        /// <returns>The <see cref="T:System.Type"/> that defines the editor's data type. </returns>
        public override Type DataType
        {
            get { return typeof(string); }
        }

        /// <summary>
        /// Gets or sets the value.
        /// </summary>
        /// <returns>A <see cref="T:System.Object"/> that represents the value of the editor. </returns>
        public override object Value
        {
            get { return BrowseElement.Value; }
            // Non-string values are converted with the current culture, so a number like 1.5 may
            // appear as "1,5" on some systems; null stays null rather than becoming an empty
            // string.
            set { BrowseElement.Value = (value != null) ? Convert.ToString(value, CultureInfo.CurrentCulture) : null; }
        }

        /// <summary>
        /// Invoked when the editor starts editing.
        /// </summary>
        /// <remarks>Sets up the editing event hooks.</remarks>
        public override void BeginEdit()
        {
            // Handlers are attached each time editing starts and detached in EndEdit, so the pair
            // must stay balanced or a reused editor would commit twice per keypress or click.
            BrowseElement.TextBoxItem.PreviewKeyDown += TextBoxItemOnPreviewKeyDown;
            // Both the element and its inner text box are made writable, since the path can be
            // typed as well as picked.
            BrowseElement.ReadOnly = false;
            BrowseElement.TextBoxItem.ReadOnly = false;
            BrowseElement.BrowseButton.Click += BrowseButtonOnClick;
            base.BeginEdit();
        }

        /// <summary>
        /// Ends this editing session and removes the editor control from the element tree.
        /// </summary>
        /// <returns>True if the editor can be closed, otherwise false.</returns>
        public override bool EndEdit()
        {
            // Unhooking happens before the base call so no late key or click event can commit
            // after the session closes.
            BrowseElement.TextBoxItem.PreviewKeyDown -= TextBoxItemOnPreviewKeyDown;
            BrowseElement.BrowseButton.Click -= BrowseButtonOnClick;
            return base.EndEdit();
        }

        /// <summary> Creates an embedded editor element, whose value could be changed by the user. </summary>
        protected override RadElement CreateEditorElement()
        {
            // Kept outside the try so the catch can dispose a partly set up element before
            // rethrowing.
            RadBrowseEditorElement editorElement = null;
            try
            {
                editorElement = new RadBrowseEditorElement {DialogType = EditorDialogType};
                return editorElement;
            }
            catch
            {
                if (null != editorElement)
                {
                    editorElement.Dispose();
                }

                // ReSharper disable once RedundantJumpStatement
                throw;
            }
        }

        /// <summary>
        /// Called when [browse button on click].
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="eventArgs">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void BrowseButtonOnClick(object sender, EventArgs eventArgs)
        {
            // Commits whatever text the box holds when the button is clicked and then ends the
            // edit.
            SetValue(BrowseElement.TextBoxItem.Text);
        }

        /// <summary>
        /// Sets the value.
        /// </summary>
        /// <param name="value">The value to set.</param>
        private void SetValue(string value)
        {
            // The value is written to the element first so the grid reads the new path when it
            // ends the edit.
            BrowseElement.Value = value;
            var itemElement = OwnerElement as PropertyGridItemElement;
            if (itemElement != null)
            {
                // Ending the edit on the table commits the value; if the editor is not hosted in a
                // property grid item, the value is set but the edit stays open.
                itemElement.PropertyTableElement.EndEdit();
            }
        }

        /// <summary>
        /// Called when [text box item on preview key down].
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="previewKeyDownEventArgs">The <see cref="PreviewKeyDownEventArgs"/> instance containing the event data.</param>
        private void TextBoxItemOnPreviewKeyDown(object sender, PreviewKeyDownEventArgs previewKeyDownEventArgs)
        {
            // Keys.Enter and Keys.Return share one value in Windows Forms, so either test alone
            // gives the same result.
            if (previewKeyDownEventArgs.KeyCode == Keys.Enter || previewKeyDownEventArgs.KeyCode == Keys.Return)
            {
                SetValue(BrowseElement.TextBoxItem.Text);
            }
        }
    }
}
