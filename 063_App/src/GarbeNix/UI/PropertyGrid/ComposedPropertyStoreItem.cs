/*
 * Property grid item for a value of type T, which the grid shows as a string from propertyMap and
 * changes only through a dialog. The base gets mapped strings and empty save actions, while this
 * item keeps the typed value. The last dialog result decides validation.
 */
namespace GarbeNix.UI.PropertyGrid
{
    using System;
    using System.Linq;
    using System.Windows.Forms;

    using App.PropertyEditors;

    using GarbeNix.Common.Options;

    using Telerik.WinControls.UI;

    public class ComposedPropertyStoreItem<T> : ValidatedPropertyStoreItem<string>
    {
        private readonly Func<T, string> _propertyMap;

        private readonly IntPtr _owner;

        private readonly Action<T> _updateValue;

        private readonly Func<T, IntPtr, ComposedEditorResult<T>> _showDialog;

        private ComposedEditorResult<T> _result;

        private T value;

        public ComposedPropertyStoreItem(
            string propertyName,
            string displayName,
            T value,
            T defaultValue,
            string description,
            string category,
            Action<T> saveValue,
            Action<T> saveDirtyValue,
            Func<T, IntPtr, ComposedEditorResult<T>> showDialog,
            Func<T, string> propertyMap,
            IntPtr owner)
            : base(propertyName, displayName, propertyMap(value), propertyMap(defaultValue), description, category, x => { }, x => { })
        {
            this.value = value;
            this._propertyMap = propertyMap;
            this._showDialog = showDialog;
            this._owner = owner;
            // Each accepted dialog result is also passed to saveDirtyValue straight away.
            this._updateValue = saveDirtyValue;
            // The grid holds only the shown text; saving writes the typed value kept here.
            this.SaveTypedValue = x => saveValue(this.value);
            this.SaveTypedDirtyValue = x => saveDirtyValue(this.value);
        }

        public override IValueEditor CreateEditor()
        {
            // The editor's button opens the dialog with the owner handle fixed at construction.
            var editor = new ReadOnlyBrowseEditor(x => this.ShowEditor(x, this._owner));
            editor.Value = this._propertyMap(this.value);
            return editor;
        }

        /// <summary>
        /// Valid until a dialog has run; afterwards the last result decides. Messages "A" and "B"
        /// join as "A", newline, "B".
        /// </summary>
        protected override bool ValidateValue(string value, out string errorMessage)
        {
            if (this._result != null)
            {
                errorMessage = this._result.ErrorMessages.Any()
                                   ? this._result.ErrorMessages.Aggregate((c, n) => c + Environment.NewLine + n)
                                   : string.Empty;
                return this._result.IsValid;
            }

            errorMessage = string.Empty;
            return true;
        }

        private void ShowEditor(IValueEditor composedEditor, IntPtr owner)
        {
            this._result = this._showDialog(this.value, owner);

            // An invalid result leaves the value unchanged, but it is kept so validation reports
            // its messages.
            if (this._result.IsValid)
            {
                this.value = this._result.NewValue;
                this._updateValue(this.value);
                // The mapped string goes to both the item and the open editor, so both display the
                // new value.
                this.Value = composedEditor.Value = this._propertyMap(this.value);
            }
        }
    }
}
