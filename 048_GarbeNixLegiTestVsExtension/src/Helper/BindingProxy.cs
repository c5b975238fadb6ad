/*
 * Holds a TestSuiteDesignerViewModel in a Freezable so the view model can be stored and bound as a
 * WPF object through its DataContext dependency property.
 */
using System.Runtime.InteropServices;
using System.Windows;
using GarbeNix.LegiTest.VsExtension.ViewModels;

namespace GarbeNix.LegiTest.VsExtension.Helper
{
    [ComVisible(false)]
    public class BindingProxy : Freezable
    {
        #region Overrides of Freezable
        /// <summary>
        /// Freezable requires this factory so clones and frozen copies can be created as
        /// BindingProxy instances.
        /// </summary>
        protected override Freezable CreateInstanceCore()
        {
            return new BindingProxy();
        }
        #endregion

        #region Proxy Dependancy Property to fix Bindings
        /// <summary>
        /// Registered with a null default, so the property reads null until it is set or bound.
        /// </summary>
        public static readonly DependencyProperty DataContextProperty =
            DependencyProperty.Register("DataContext", typeof(TestSuiteDesignerViewModel), typeof(BindingProxy), new UIPropertyMetadata(null));


        public TestSuiteDesignerViewModel DataContext
        {
            get { return (TestSuiteDesignerViewModel)GetValue(DataContextProperty); }
            set { SetValue(DataContextProperty, value); }
        }
        #endregion
    }
}
