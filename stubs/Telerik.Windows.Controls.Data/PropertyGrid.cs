// Stand-in for the Telerik UI for WPF property grid (RadPropertyGrid, PropertyDefinition,
// AutoGeneratingPropertyDefinitionEventArgs): lists the public properties of Item as property definitions.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls.Data.PropertyGrid;

namespace Telerik.Windows.Controls.Data.PropertyGrid
{
    public class PropertyDefinition
    {
        public string DisplayName { get; set; }
        public string Description { get; set; }
        public string GroupName { get; set; }
        public DataTemplate EditorTemplate { get; set; }
        public bool IsReadOnly { get; set; }
        public PropertyDescriptor PropertyDescriptor { get; set; }
    }

    public class AutoGeneratingPropertyDefinitionEventArgs : CancelEventArgs
    {
        public AutoGeneratingPropertyDefinitionEventArgs(PropertyDefinition propertyDefinition)
        {
            PropertyDefinition = propertyDefinition;
        }

        public PropertyDefinition PropertyDefinition { get; private set; }
    }
}

namespace Telerik.Windows.Controls
{
    public class RadPropertyGrid : Control
    {
        public static readonly DependencyProperty ItemProperty = DependencyProperty.Register(
            "Item", typeof(object), typeof(RadPropertyGrid), new PropertyMetadata(null, (d, e) => ((RadPropertyGrid)d).GeneratePropertyDefinitions()));

        private readonly ObservableCollection<PropertyDefinition> _propertyDefinitions = new ObservableCollection<PropertyDefinition>();

        public object Item
        {
            get { return GetValue(ItemProperty); }
            set { SetValue(ItemProperty, value); }
        }

        public ObservableCollection<PropertyDefinition> PropertyDefinitions { get { return _propertyDefinitions; } }

        public event EventHandler<AutoGeneratingPropertyDefinitionEventArgs> AutoGeneratingPropertyDefinition;

        private void GeneratePropertyDefinitions()
        {
            _propertyDefinitions.Clear();
            if (Item == null) return;
            foreach (PropertyDescriptor property in TypeDescriptor.GetProperties(Item))
            {
                if (!property.IsBrowsable) continue;
                var definition = new PropertyDefinition
                {
                    DisplayName = property.DisplayName,
                    Description = property.Description,
                    GroupName = property.Category,
                    IsReadOnly = property.IsReadOnly,
                    PropertyDescriptor = property
                };
                var args = new AutoGeneratingPropertyDefinitionEventArgs(definition);
                var handler = AutoGeneratingPropertyDefinition;
                if (handler != null) handler(this, args);
                if (!args.Cancel) _propertyDefinitions.Add(definition);
            }
        }
    }
}
