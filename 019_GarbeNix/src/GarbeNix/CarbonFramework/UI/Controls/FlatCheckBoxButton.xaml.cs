/*
 * A button-like control that flips Checked on every click and redraws itself from two dependency
 * properties. A single shared callback handles both properties. When Checked becomes true it draws
 * a check-mark geometry into Path, and when it becomes false or holds a non-bool value it clears
 * Path. When Text changes it copies the text into CaptionBlock, showing null as an empty string.
 * The callback runs only when a value changes, so the initial look comes from the XAML until the
 * first change.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace GarbeNix.CarbonFramework.UI.Controls
{
    /// <summary>
    ///     Interaction logic for FlatCheckBoxButton.xaml
    /// </summary>
    public partial class FlatCheckBoxButton
    {
        /// <summary>
        /// The default is false. WPF does not call the change callback for a default value, so Path
        /// keeps its XAML content until Checked is first set to a different value.
        /// </summary>
        public static readonly DependencyProperty CheckedProperty =
            DependencyProperty.Register("Checked",
                                        typeof (bool),
                                        typeof (FlatCheckBoxButton),
                                        new UIPropertyMetadata(false,PropertyChangedCallback));

        /// <summary>
        /// The default is an empty string. CaptionBlock is updated only once Text changes from that
        /// value.
        /// </summary>
        public static readonly DependencyProperty TextProperty =
            DependencyProperty.Register("Text",
                                        typeof (string),
                                        typeof (FlatCheckBoxButton),
                                        new UIPropertyMetadata(string.Empty, PropertyChangedCallback));

        /// <summary>
        /// Parsed once and shared by every instance of the control.
        /// </summary>
        private static readonly Geometry IncludedGeometry = Geometry.Parse("F1 M 23.7501,33.25L 34.8334,44.3333L 52.2499,22.1668L 56.9999,26.9168L 34.8334,53.8333L 19.0001,38L 23.7501,33.25 Z");

        public FlatCheckBoxButton()
        {
            InitializeComponent();
        }

        public bool Checked
        {
            get { return (bool) GetValue(CheckedProperty); }
            set { SetValue(CheckedProperty, value); }
        }

        public string Text
        {
            get { return (string) GetValue(TextProperty); }
            set { SetValue(TextProperty, value); }
        }

        protected override void OnClick()
        {
            base.OnClick();
            // The toggle happens after base.OnClick has run, so the base click handling still sees
            // the previous Checked value. For example, false becomes true and draws the check
            // mark.
            Checked = !Checked;
        }

        private static void PropertyChangedCallback(DependencyObject source,
                                                    DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs)
        {
            var filterButton = source as FlatCheckBoxButton;
            if (filterButton != null)
            {
                var propertyName = dependencyPropertyChangedEventArgs.Property.Name;
                // The switch is on the property name because one callback is registered for both
                // properties.
                switch (propertyName)
                {
                    case "Checked":
                        // A non-bool value is treated like false and clears the glyph.
                        if (dependencyPropertyChangedEventArgs.NewValue is bool &&
                            (bool) dependencyPropertyChangedEventArgs.NewValue)
                        {
                            filterButton.Path.Data = IncludedGeometry;
                        }
                        else
                        {
                            filterButton.Path.Data = Geometry.Empty;
                        }
                        break;
                    case "Text":
                        var v = dependencyPropertyChangedEventArgs.NewValue as string;
                        // A null string becomes "", so the caption never receives null.
                        filterButton.CaptionBlock.Text = v ?? string.Empty;
                        break;
                }
            }
        }
    }
}
