/*
 * Hosts a prompt window whose DependencyMessage comes from its DataContext rather than from the
 * caller. The constructor sets up the shared theme and dispatcher helper, builds the XAML, then
 * binds DependencyMessage two-way to the DataContext property of that name, so a value set on
 * either side reaches the other. Cancel only closes the window.
 */
namespace GarbeNix.Common.Providers.Ssrs.Views
{
    using System.CodeDom.Compiler;
    using System.Diagnostics.CodeAnalysis;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Data;
    using System.Windows.Markup;
    using Converters;
    using GarbeNix.UI.Sql.Converters;
    using GalaSoft.MvvmLight.Threading;
    using Messages;
    using Telerik.Windows.Controls;

    /// <summary>
    /// Interaction logic for DependencyPrompt.xaml
    /// </summary>
    public partial class DependencyPrompt : Window
    {
        /// <summary>
        /// The dependency message property.
        /// </summary>
        public static readonly DependencyProperty DependencyMessageProperty =
            DependencyProperty.Register(
                "DependencyMessage",
                typeof(DependencyMessage),
                typeof(DependencyPrompt),
                new PropertyMetadata(null));

        /// <summary>
        /// Initializes a new instance of the <see cref="DependencyPrompt"/> class.
        /// </summary>
        public DependencyPrompt()
        {
            // The theme is process-wide, so only the first window to run this sets it. Doing so
            // before InitializeComponent lets the Telerik controls built from the XAML use it.
            if (StyleManager.ApplicationTheme == null)
            {
                StyleManager.ApplicationTheme = new Windows8Theme();
            }

            DispatcherHelper.Initialize();
            this.InitializeComponent();

            this.Icon = ResourceImageHelper.GetImageSource("exclamation.png");

            // With no Source, the path resolves against the DataContext; until one is set, the
            // property keeps its null default.
            this.SetBinding(DependencyMessageProperty, new Binding("DependencyMessage") { Mode = BindingMode.TwoWay });
        }

        /// <summary>
        /// Gets or sets the dependency message.
        /// </summary>
        public DependencyMessage DependencyMessage
        {
            get { return (DependencyMessage)this.GetValue(DependencyMessageProperty); }
            set { this.SetValue(DependencyMessageProperty, value); }
        }

        private void Cancel_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }
    }
}
