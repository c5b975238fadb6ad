#define CODE_ANALYSIS

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;

using GarbeNix.Common.Helper;

using Telerik.WinControls.UI;

namespace GarbeNix.UI.PropertyGrid
{
    /// <summary>
    /// Represents a property grid that validates items on the fly.
    /// </summary>
    [SuppressMessage("Microsoft.Naming", 
                     "CA1704:IdentifiersShouldBeSpelledCorrectly", 
                     MessageId="Rad",
                     Justification="Inherits the name of the base class.")]
    public class ValidatingRadPropertyGrid : RadPropertyGrid
    {
        #region Members

        /// <summary>
        /// Keyed by PropertyName; filled when the selected object changes and used by every event
        /// handler to find the tracked item for a grid row.
        /// </summary>
        private readonly Dictionary<string, ValidatedPropertyStoreItem> _itemDictionary =
            new Dictionary<string, ValidatedPropertyStoreItem>();
        private bool _inError;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the ValidatingRadPropertyGrid class.
        /// </summary>
        public ValidatingRadPropertyGrid()
        {
            // Handlers are wired in the constructor so tracking starts before the first
            // SelectedObject is assigned.
            this.SelectedObjectChanging += OnSelectedObjectChanging;
            this.PropertyValidating += OnPropertyValidating;
            this.EditorRequired += OnEditorRequired;
            this.EditorInitialized += OnEditorInitialized;
            this.PropertyValueChanged += OnPropertyValueChanged;
        }

        #endregion

        #region Events

        /// <summary>
        /// Occurs when the value of the <see cref="InError"/> property changes.
        /// </summary>
        public event EventHandler<EventArgs> InErrorChanged;

        #endregion


        #region Properties

        /// <summary>
        /// Gets a value indicating whether there are currently some errors in the
        /// grid.
        /// </summary>
        /// <remarks>This is a shortcut to figure out if one should show or hide the
        /// error box.</remarks>
        public bool InError
        {
            get { return _inError; }

            // Raises InErrorChanged only on a real transition, so repeated failures or repeated
            // successes do not fire it again.
            private set
            {
                if (_inError != value)
                {
                    _inError = value;

                    InErrorChanged.Raise(this);
                }
            }
        }

        #endregion


        #region Methods

        /// <summary>
        /// Saves any dirty values.
        /// </summary>
        public void SaveDirtyValues()
        {
            _itemDictionary.Values.Each(x => x.SaveDirtyValue());
        }

        /// <summary>
        /// Saves all values.
        /// </summary>
        public void SaveValues()
        {
            _itemDictionary.Values.Each(x => x.SaveValue());
        }

        /// <summary>
        /// Called when an editor is initialized.
        /// </summary>
        /// <param name="propertyGridItemEditorInitializedEventArgs">A <see cref="PropertyGridItemEditorInitializedEventArgs"/> containing the event data.</param>
        private void OnEditorInitialized(object sender, PropertyGridItemEditorInitializedEventArgs propertyGridItemEditorInitializedEventArgs)
        {
            ValidatedPropertyStoreItem item;

            // Rows not backed by a validated item keep the grid's default behaviour.
            if (!_itemDictionary.TryGetValue(propertyGridItemEditorInitializedEventArgs.Item.Name, out item))
            {
                return;
            }

            // Lets the item configure its editor once it has been initialized.
            item.InitializeEditor(propertyGridItemEditorInitializedEventArgs.Editor);
        }
            
        /// <summary>
        /// Called when an editor is requested
        /// </summary>
        /// <param name="propertyGridEditorRequiredEventArgs">A <see cref="PropertyGridEditorRequiredEventArgs"/> containing the event data.</param>
        private void OnEditorRequired(object sender, PropertyGridEditorRequiredEventArgs propertyGridEditorRequiredEventArgs)
        {
            ValidatedPropertyStoreItem item;

            if (!_itemDictionary.TryGetValue(propertyGridEditorRequiredEventArgs.Item.Name, out item))
            {
                return;
            }

            // An item may supply its own type-specific editor instance, which then
            // replaces the default editor.
            var editor = item.CreateEditor();

            // A supplied editor instance wins; its runtime type is also reported so the grid does
            // not create a different editor.
            if(!ReferenceEquals(null, editor))
            {
                propertyGridEditorRequiredEventArgs.Editor = editor;
                propertyGridEditorRequiredEventArgs.EditorType = editor.GetType();

                return;
            }

            // Otherwise an item may only override the editor type used in the grid.
            if(item.OverrideEditorType != null)
            {
                propertyGridEditorRequiredEventArgs.EditorType = item.OverrideEditorType;
            }
        }

        private void OnPropertyValidating(object sender, PropertyValidatingEventArgs propertyValidatingEventArgs)
        {
            // The item will be null if it's a category.
            var propertyGridItem = propertyValidatingEventArgs.Item as PropertyGridItem;

            // Category rows and other non-property rows are not validated.
            if(propertyGridItem == null)
            {
                return;
            }

            ValidatedPropertyStoreItem item;

            // Items from a store that are not validated items are never in the dictionary and pass
            // without checks.
            if(!_itemDictionary.TryGetValue(propertyGridItem.Name, out item))
            {
                return;
            }


            // Validate the item. The InError property is used to show or hide the
            // error box (or to take any other relevant action). We also set an error
            // message on the item - that's what shows when we hover the
            // PropertyGridItem.
#pragma warning disable 612,618
            string errorMessage;
            // Cancelling keeps the invalid value out of the item. InError reflects only the most
            // recently validated item, so a later valid edit on another row clears the flag even
            // if an earlier row failed.
            InError = propertyValidatingEventArgs.Cancel = !item.Validate(propertyValidatingEventArgs.NewValue, out errorMessage);
            // Also set on success, so a passing value replaces an earlier error with the empty
            // message.
            propertyGridItem.ErrorMessage = errorMessage;
#pragma warning restore 612,618
        }

        /// <summary>
        /// Called when a property value changes.
        /// </summary>
        /// <param name="propertyGridItemValueChangedEventArgs">A <see cref="PropertyGridItemValueChangedEventArgs"/> containing the event data.</param>
        private void OnPropertyValueChanged(object sender, PropertyGridItemValueChangedEventArgs propertyGridItemValueChangedEventArgs)
        {
            // Every accepted change is saved at once for all dirty items, not just the edited one.
            SaveDirtyValues();
        }

        /// <summary>
        /// Called when the selected item changes.
        /// </summary>
        /// <param name="propertyGridSelectedObjectChangingEventArgs">A <see cref="PropertyGridSelectedObjectChangingEventArgs"/> containing the event data.</param>
        /// <remarks>Used to track all items so that they can be modified at a later point.</remarks>
        private void OnSelectedObjectChanging(object sender, PropertyGridSelectedObjectChangingEventArgs propertyGridSelectedObjectChangingEventArgs)
        {
            // Cleared first so items from the previous object are never validated or saved after
            // the switch.
            _itemDictionary.Clear();


            // NOTE: This is equal to the contents of the property grid.
            var propertyStore = propertyGridSelectedObjectChangingEventArgs.SelectedObject as RadPropertyStore;

            // Any other selected object leaves the grid tracking nothing, so no validation or
            // saving applies.
            if(propertyStore != null)
            {
                // Only items with validation support (our own extended PropertyStoreItem)
                // are tracked by this property grid.
                foreach(var propertyStoreItem in propertyStore.OfType<ValidatedPropertyStoreItem>())
                {
                    // Add throws on a repeated PropertyName within one store, even when the
                    // categories differ.
                    _itemDictionary.Add(propertyStoreItem.PropertyName, propertyStoreItem);
                }
            }
        }

        #endregion
    }
}
