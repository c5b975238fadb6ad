/*
 * Hosts the Marketo connection dialog as a WPF window. The constructor loads the XAML, wraps the
 * SSIS connection manager, and binds a new view model as DataContext. It subscribes Close to the
 * view model's RequestClose and then tries to set an icon. The window's DialogResult is what
 * MarketoConnectionUI returns to the designer.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.ConnectionManagers.UI.Marketo.ViewModel;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Marketo.Views
{
    public partial class MarketoConnectionForm : BaseWindow
    {
        public MarketoConnectionForm(ConnectionManager connectionManager)
        {          
            InitComponent();
			// The wrapper is the only route by which the view model reads and writes the
			// connection manager.
			var connectionManagerWrapper = new ConnectionManagerWrapper(connectionManager);
            var viewModel = new MarketoConnectionViewModel(connectionManagerWrapper, new DialogService());
            DataContext = viewModel;
            // A close requested by the view model after Save runs this Close and so sets
            // DialogResult to true; Cancel closes through IsCancel with false.
            viewModel.RequestClose += Close;
            try
            {
                // Any failure to load the icon is swallowed, and the window keeps its default
                // icon.
                Icon = GetIconFromResources("GarbeNix.TaskFactory.ConnectionManagers.UI.Resources.TaskFactoryIcon.ico");
			}
            catch
            {
            }
        }

        private void InitComponent()
        {
            // The guard ensures the XAML is loaded only once per instance.
            if (_contentLoaded)
            {
                return;
            }
            _contentLoaded = true;
            // The version string from GetVersionNumber is placed between "ConnectionManagers" and
            // ".UI", so the pack URI points at the assembly name for that version.
            var resourceLocator = new Uri("/GarbeNix.TaskFactory.ConnectionManagers" + GarbeNix.TaskFactory.Common.GetVersionNumber() + ".UI;component/marketo/views/marketoconnectionform.xaml", UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocator);
        }

        public void Close()
        {
            // WPF throws InvalidOperationException when DialogResult is set on a window that was
            // not shown with ShowDialog.
            DialogResult = true;
            base.Close();
        }
    }
}
