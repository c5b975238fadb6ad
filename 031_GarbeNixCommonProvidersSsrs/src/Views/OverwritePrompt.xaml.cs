/*
 * Shows a prompt window for an OverwriteMessage read from the DataContext, not passed in by the
 * caller. After the shared theme, dispatcher helper and XAML are set up, OverwriteMessage is bound
 * two-way to the DataContext property of that name, so the window and the view model share one
 * value. The cancel button just closes the window.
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
    /// Interaction logic for OverwritePrompt.xaml
    /// </summary>
    public partial class OverwritePrompt : Window
    {
        /// <summary>
        /// The overwrite message property.
        /// </summary>
        public static readonly DependencyProperty OverwriteMessageProperty =
            DependencyProperty.Register(
                "OverwriteMessage",
                typeof(OverwriteMessage),
                typeof(OverwritePrompt),
                new PropertyMetadata(null));

        /// <summary>
        /// Initializes a new instance of the <see cref="OverwritePrompt"/> class.
        /// </summary>
        public OverwritePrompt()
        {
            // Only the first window to get here sets the shared theme. It has to be set before
            // InitializeComponent so the Telerik controls created from the XAML take it up.
            if (StyleManager.ApplicationTheme == null)
            {
                StyleManager.ApplicationTheme = new Windows8Theme();
            }

            DispatcherHelper.Initialize();
            this.InitializeComponent();

            this.Icon = ResourceImageHelper.GetImageSource("exclamation.png");

            // The binding has no Source, so it follows the DataContext; the property stays null
            // until a DataContext is present.
            this.SetBinding(OverwriteMessageProperty, new Binding("OverwriteMessage") { Mode = BindingMode.TwoWay });
        }

        /// <summary>
        /// Gets or sets the overwrite message.
        /// </summary>
        public OverwriteMessage OverwriteMessage
        {
            get { return (OverwriteMessage)this.GetValue(OverwriteMessageProperty); }
            set { this.SetValue(OverwriteMessageProperty, value); }
        }

        private void CancelButton_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }
    }
}
