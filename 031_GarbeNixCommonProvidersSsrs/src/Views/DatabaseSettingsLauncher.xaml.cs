namespace GarbeNix.Common.Providers.Ssrs.Views
{
    using System.Windows;
    using System.Windows.Controls;    
    using System.Windows.Media.Animation;
    using Telerik.Windows.Controls;
    using GalaSoft.MvvmLight.Threading;
    using ViewModels;

    /// <summary>
    /// This View won't be used currently; it is a prototype of the workflow the super users will see.
    /// </summary>
    public partial class DatabaseSettingsLauncher : UserControl
    {
        public DatabaseSettingsLauncher()
        {
            // Sets the shared theme and dispatcher before the XAML loads, matching the other
            // views.
            if (StyleManager.ApplicationTheme == null)
            {
                StyleManager.ApplicationTheme = new Windows8Theme();
            }

            DispatcherHelper.Initialize();
            InitializeComponent();
        }
    }
}
