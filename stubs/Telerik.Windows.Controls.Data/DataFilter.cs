// Stand-in for the Telerik UI for WPF data filter (RadDataFilter, ItemPropertyDefinition, EditorCreatedEventArgs):
// a control holding the filter rules (FilterDescriptors) over the properties it offers (ItemPropertyDefinitions).
using System;
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls.Data.DataFilter;
using Telerik.Windows.Data;

namespace Telerik.Windows.Controls.Data.DataFilter
{
    /// <summary>A property the user can filter on.</summary>
    public class ItemPropertyDefinition
    {
        public ItemPropertyDefinition() { }

        public ItemPropertyDefinition(string propertyName, Type propertyType)
            : this(propertyName, propertyType, propertyName) { }

        public ItemPropertyDefinition(string propertyName, Type propertyType, string displayName)
        {
            PropertyName = propertyName;
            PropertyType = propertyType;
            DisplayName = displayName;
        }

        public string PropertyName { get; set; }
        public Type PropertyType { get; set; }
        public string DisplayName { get; set; }
        /// <summary>The type that declares the property, where one was named.</summary>
        public Type ComponentType { get; set; }

        public override string ToString()
        {
            return DisplayName ?? PropertyName;
        }
    }

    public class EditorCreatedEventArgs : EventArgs
    {
        public EditorCreatedEventArgs(FrameworkElement editor, ItemPropertyDefinition itemPropertyDefinition)
        {
            Editor = editor;
            ItemPropertyDefinition = itemPropertyDefinition;
        }

        public FrameworkElement Editor { get; private set; }
        public ItemPropertyDefinition ItemPropertyDefinition { get; private set; }
    }
}

namespace Telerik.Windows.Controls
{
    public class RadDataFilter : Control
    {
        private readonly CompositeFilterDescriptorCollection _filterDescriptors = new CompositeFilterDescriptorCollection();
        private readonly RadObservableCollection<ItemPropertyDefinition> _itemPropertyDefinitions = new RadObservableCollection<ItemPropertyDefinition>();

        public CompositeFilterDescriptorCollection FilterDescriptors { get { return _filterDescriptors; } }

        public RadObservableCollection<ItemPropertyDefinition> ItemPropertyDefinitions { get { return _itemPropertyDefinitions; } }

        public event EventHandler<EditorCreatedEventArgs> EditorCreated;

        /// <summary>Tells the listeners that the value editor of a rule was made.</summary>
        protected virtual void OnEditorCreated(EditorCreatedEventArgs e)
        {
            var handler = EditorCreated;
            if (handler != null) handler(this, e);
        }
    }
}
