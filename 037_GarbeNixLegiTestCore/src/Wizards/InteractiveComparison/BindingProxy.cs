/*
 * Freezable that holds the interactive comparison view model in a DataContext dependency property,
 * so XAML can place it in resources and bind to the view model from elements that do not inherit
 * the data context.
 */
using System.Runtime.InteropServices;
using System.Windows;

namespace GarbeNix.LegiTest.Core.Wizards.InteractiveComparison
{
    [ComVisible(false)]
    public class BindingProxy : Freezable
    {
        /// <summary>
        /// Freezable requires this factory for creating copies; a plain new instance is enough
        /// because the only state is the dependency property.
        /// </summary>
        protected override Freezable CreateInstanceCore()
        {
            return new BindingProxy();
        }

        public static readonly DependencyProperty DataContextProperty =
            DependencyProperty.Register("DataContext", typeof(InteractiveComparisonControlViewModel), typeof(BindingProxy), new UIPropertyMetadata(null));

        public InteractiveComparisonControlViewModel DataContext
        {
            get { return (InteractiveComparisonControlViewModel)GetValue(DataContextProperty); }
            set { SetValue(DataContextProperty, value); }
        }
    }
}
