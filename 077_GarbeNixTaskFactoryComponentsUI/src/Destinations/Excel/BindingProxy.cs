/*
 * Holds an ExcelDestinationViewModel in a dependency property on a Freezable, so the view model
 * can be set through a binding and read back from wherever the proxy is reachable.
 */
using GarbeNix.TaskFactory.Components.UI.Destinations.Excel.ViewModels;
using System.Runtime.InteropServices;
using System.Windows;

namespace GarbeNix.TaskFactory.Components.UI.Destinations.Excel
{
    [ComVisible(false)]
    public class BindingProxy : Freezable
    {
        /// <summary>
        /// Freezable requires this factory for creating new instances; it returns an empty proxy.
        /// </summary>
        protected override Freezable CreateInstanceCore()
        {
            return new BindingProxy();
        }

        #region DataContext

        public ExcelDestinationViewModel DataContext
        {
            get { return (ExcelDestinationViewModel)GetValue(DataContextProperty); }
            set { SetValue(DataContextProperty, value); }
        }

        /// <summary>
        /// The registered name "DataContext" must match the wrapper property above; the default
        /// value is null.
        /// </summary>
        public static readonly DependencyProperty DataContextProperty =
            DependencyProperty.Register("DataContext", typeof(ExcelDestinationViewModel), typeof(BindingProxy), new UIPropertyMetadata(null));

        #endregion
    }
}
