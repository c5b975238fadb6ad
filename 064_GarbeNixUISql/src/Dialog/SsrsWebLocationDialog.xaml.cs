/*
 * Edits a WebLocation in a WPF dialog that returns true when OK is clicked. The constructor sets a
 * default theme if none is set, binds the dependency property two-way to "Location" on the data
 * context, and then assigns the given or a newly created location.
 */
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Data;
using GarbeNix.Common.ResourceLocations;
using Telerik.Windows.Controls;

namespace GarbeNix.UI.Sql.Dialog
{
    /// <summary>
    ///   Interaction logic for SsrsWebLocationDialog.xaml
    /// </summary>
    public partial class SsrsWebLocationDialog
    {
        /// <summary>
        /// Registered under the name "WebLocation", which matches the CLR wrapper rather than this
        /// field's name.
        /// </summary>
        public static readonly DependencyProperty LocationProperty = DependencyProperty.Register(
            "WebLocation",
            typeof(WebLocation),
            typeof(SsrsWebLocationDialog));

        public SsrsWebLocationDialog(WebLocation location)
        {
            if (StyleManager.ApplicationTheme == null)
            {
                StyleManager.ApplicationTheme = new Windows8Theme();
            }

            InitializeComponent();
            SetBinding(LocationProperty, new Binding("Location") { Mode = BindingMode.TwoWay });
            // This runs after SetBinding, so the two-way binding can push the value to its source.
            // If the created location is not a WebLocation, the as cast yields null.
            WebLocation = location ?? Location.CreateLocation(ResourceLocationType.SsrsWebLocation) as WebLocation;
        }

        public WebLocation WebLocation
        {
            get { return (WebLocation)GetValue(LocationProperty); }
            set { SetValue(LocationProperty, value); }
        }

        private void Ok_OnClick(object sender, RoutedEventArgs e)
        {
            // Setting DialogResult closes the modal window, and ShowDialog returns true.
            DialogResult = true;
        }
    }
}
