namespace App.PropertyEditors
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// An item modeling a value with enumerable choices.
    /// </summary>
    internal class SelectionProperty<T> : ValidatableDropDownListProperty<T>
    {
        /// <summary>
        /// Called each time the list is requested, so the choices reflect the state when it opens,
        /// not at construction.
        /// </summary>
        private readonly Func<IEnumerable<T>> _values;

        /// <summary>
        /// Initializes a new SelectionProperty property.
        /// </summary>
        /// <param name="propertyName">The name of the property.</param>
        /// <param name="displayName">The display name of the property.</param>
        /// <param name="values">A function to retrieve the possible values of the property.</param>
        /// <param name="selectedValue">The actual value of the property.</param>
        /// <param name="defaultValue">The default value of the property.</param>
        /// <param name="description">The description of the property.</param>
        /// <param name="category">The category of the property.</param>
        /// <param name="saveValue">A callback to save changes to the property.</param>
        /// <param name="saveDirtyValue">A callback to save preview changes to the property.</param>
        public SelectionProperty(string propertyName, string displayName, Func<IEnumerable<T>> values, T selectedValue,
                                          T defaultValue, string description, string category, Action<T> saveValue, Action<T> saveDirtyValue) :
            base(propertyName, displayName, selectedValue, defaultValue, description, category, saveValue, saveDirtyValue)
        {
            _values = values;
        }

        /// <summary>
        /// Gets the possible values of the SelectionProperty.
        /// </summary>
        protected override IEnumerable<T> GetValues()
        {
            // Returned as the function yields it. A null function throws here.
            return _values();
        }
    }
}
