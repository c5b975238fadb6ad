/*
 * Gives a partial control two dependency properties, Text and Path, which share one static change
 * callback. The callback switches on the changed property's name and copies the value into
 * LabelBlock's Text or IconPath's Data. A null value becomes an empty string or Geometry.Empty.
 */
using System;
using System.Windows;
using System.Windows.Markup;
using System.Windows.Media;

namespace GarbeNix.UI.Controls
{
    public partial class PathButton
    {
        public static readonly DependencyProperty PathProperty = DependencyProperty.Register(
            "Path", typeof (Geometry), typeof (PathButton),
            new UIPropertyMetadata(Geometry.Empty, PropertyChangedCallback));
        public static readonly DependencyProperty TextProperty = DependencyProperty.Register(
            "Text", typeof (String), typeof (PathButton),
            new UIPropertyMetadata(string.Empty, PropertyChangedCallback));

        public PathButton()
        {
            InitializeComponent();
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
        /// WPF runs this only on real value changes, so the empty defaults never overwrite what the
        /// markup sets on LabelBlock or IconPath until Text or Path is first assigned.
        /// </summary>
        private static void PropertyChangedCallback(DependencyObject source,
                                                    DependencyPropertyChangedEventArgs
                                                        dependencyPropertyChangedEventArgs)
        {
            PathButton texEditor = source as PathButton;

            if (texEditor == null) return;

            string dependencyPropertyName = dependencyPropertyChangedEventArgs.Property.Name;
            switch (dependencyPropertyName)
            {
                case "Text":
                    texEditor.LabelBlock.Text = dependencyPropertyChangedEventArgs.NewValue != null
                                                       ? dependencyPropertyChangedEventArgs.NewValue.ToString()
                                                       : string.Empty;
                    break;
                case "Path":
                    // A value that is null or not a Geometry falls back to Geometry.Empty, which
                    // leaves the icon with nothing to draw.
                    texEditor.IconPath.Data = dependencyPropertyChangedEventArgs.NewValue as Geometry ??
                                               Geometry.Empty;
                    break;
            }
        }
    }
}
