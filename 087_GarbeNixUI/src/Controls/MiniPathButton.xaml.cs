/*
 * Adds three dependency properties, Text, Path and InnerPadding, to a partial control whose named
 * elements are created by InitializeComponent. All three registrations share one static change
 * callback. The callback switches on the property name and copies the new value into LabelBlock's
 * Text, IconPath's Data or ContentGrid's Margin, using an empty string, Geometry.Empty or a 6.0
 * thickness when the value is missing.
 */
using System;
using System.Windows;
using System.Windows.Markup;
using System.Windows.Media;

namespace GarbeNix.UI.Controls
{
    public partial class MiniPathButton
    {
        /// <summary>
        /// The 6.0 default on every side is repeated as the fallback in the callback, so changing
        /// one without the other makes them disagree.
        /// </summary>
        public static readonly DependencyProperty InnerPaddingProperty = DependencyProperty.Register(
            "InnerPadding", typeof (Thickness), typeof (MiniPathButton),
            new PropertyMetadata(new Thickness(6.0), PropertyChangedCallback));
        public static readonly DependencyProperty PathProperty = DependencyProperty.Register(
            "Path", typeof (Geometry), typeof (MiniPathButton),
            new UIPropertyMetadata(Geometry.Empty, PropertyChangedCallback));
        public static readonly DependencyProperty TextProperty = DependencyProperty.Register(
            "Text", typeof (String), typeof (MiniPathButton),
            new UIPropertyMetadata(string.Empty, PropertyChangedCallback));

        public MiniPathButton()
        {
            InitializeComponent();
        }

        public Thickness InnerPadding
        {
            get { return (Thickness)GetValue(InnerPaddingProperty); }
            set { SetValue(InnerPaddingProperty, value); }
        }

        public Geometry Path
        {
            get { return (Geometry) GetValue(PathProperty); }
            set { SetValue(PathProperty, value); }
        }

        public String Text
        {
            get { return (String) GetValue(TextProperty); }
            set { SetValue(TextProperty, value); }
        }

        /// <summary>
        /// WPF calls this only when a value actually changes, so the registered defaults are never
        /// pushed into the child elements; those keep what the markup gives them until each
        /// property is first set.
        /// </summary>
        private static void PropertyChangedCallback(DependencyObject source,
                                                    DependencyPropertyChangedEventArgs
                                                        dependencyPropertyChangedEventArgs)
        {
            MiniPathButton texEditor = source as MiniPathButton;

            if (texEditor == null) return;

            string dependencyPropertyName = dependencyPropertyChangedEventArgs.Property.Name;
            // The case labels must match the names passed to Register; a renamed property with no
            // matching case is ignored without error.
            switch (dependencyPropertyName)
            {
                case "Text":
                    // Setting Text = null shows an empty label instead of failing on ToString.
                    texEditor.LabelBlock.Text = dependencyPropertyChangedEventArgs.NewValue != null
                                                         ? dependencyPropertyChangedEventArgs.NewValue.ToString()
                                                         : string.Empty;
                    break;
                case "Path":
                    texEditor.IconPath.Data = dependencyPropertyChangedEventArgs.NewValue as Geometry ??
                                               Geometry.Empty;
                    break;
                case "InnerPadding":
                    if(dependencyPropertyChangedEventArgs.NewValue is Thickness)
                        texEditor.ContentGrid.Margin = (Thickness)dependencyPropertyChangedEventArgs.NewValue;
                    else texEditor.ContentGrid.Margin = new Thickness(6.0);
                    break;
            }
        }
    }
}
