/*
 * Shows a glyph that follows a FilterState dependency property. The Excluded and ExcludedByParent
 * states draw a cross. The None and Included states draw a check mark. Any other value clears the
 * path. The drawn geometry is exposed internally through Geometry, which reads Path.Data.
 */
using System.Windows;
using System.Windows.Media;
using GarbeNix.CarbonFramework.UI.WrapperModels;

namespace GarbeNix.CarbonFramework.UI.Controls
{
    /// <summary>
    ///     Interaction logic for IncludeButton.xaml
    /// </summary>
    public partial class IncludeButton
    {
        /// <summary>
        /// The default is None. Because WPF skips the callback for a default value, the check mark
        /// appears only after the state changes. For example, after Excluded then None, the check
        /// mark returns.
        /// </summary>
        public static readonly DependencyProperty FilterStateProperty =
            DependencyProperty.Register("FilterState", typeof (FilterState), typeof (IncludeButton), new UIPropertyMetadata(FilterState.None, PropertyChangedCallback));

        private static readonly Geometry ExcludedGeometry = Geometry.Parse("F1 M 26.9166,22.1667L 37.9999,33.25L 49.0832,22.1668L 53.8332,26.9168L 42.7499,38L 53.8332,49.0834L 49.0833,53.8334L 37.9999,42.75L 26.9166,53.8334L 22.1666,49.0833L 33.25,38L 22.1667,26.9167L 26.9166,22.1667 Z");
        private static readonly Geometry IncludedGeometry = Geometry.Parse("F1 M 23.7501,33.25L 34.8334,44.3333L 52.2499,22.1668L 56.9999,26.9168L 34.8334,53.8333L 19.0001,38L 23.7501,33.25 Z");

        public IncludeButton()
        {
            InitializeComponent();
        }

        public FilterState FilterState
        {
            get { return (FilterState) GetValue(FilterStateProperty); }
            set { SetValue(FilterStateProperty, value); }
        }

        /// <summary>
        /// Returns whatever the change callback last put into Path.Data, or the XAML content if the
        /// state has never changed.
        /// </summary>
        internal Geometry Geometry
        {
            get { return Path.Data; }
        }

        private static void PropertyChangedCallback(DependencyObject source,
                                                    DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs)
        {
            var filterButton = source as IncludeButton;
            if (filterButton != null)
            {
                var propertyName = dependencyPropertyChangedEventArgs.Property.Name;

                if (propertyName == "FilterState" && dependencyPropertyChangedEventArgs.NewValue is FilterState)
                {
                    switch ((FilterState) dependencyPropertyChangedEventArgs.NewValue)
                    {
                        // ExcludedByParent shares the cross with Excluded, so a child excluded
                        // through its parent looks the same as one excluded directly.
                        case FilterState.Excluded:
                        case FilterState.ExcludedByParent:
                            filterButton.Path.Data = ExcludedGeometry;
                            // Returning here skips the clearing step that follows the switch.
                            return;
                        case FilterState.None:
                        case FilterState.Included:
                            filterButton.Path.Data = IncludedGeometry;
                            return;
                    }
                }
                // Reached for a state the switch does not list, or for a value that is not a
                // FilterState.
                filterButton.Path.Data = Geometry.Empty;
            }
        }
    }
}
