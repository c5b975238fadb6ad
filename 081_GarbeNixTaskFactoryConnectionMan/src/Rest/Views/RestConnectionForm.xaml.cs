/*
 * Hosts the WPF REST connection dialog. The constructor loads the XAML, binds a
 * RestConnectionViewModel built over the connection manager, and closes the window with a positive
 * DialogResult when the view model raises RequestClose.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.ConnectionManagers.UI.Rest.ViewModel;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Rest.Views
{
    /// <summary>
    /// Interaction logic for RestConnectionForm.xaml
    /// </summary>
    public partial class RestConnectionForm : BaseWindow
    {
        public RestConnectionForm(ConnectionManager connectionManager)
        {
            InitComponent();

            var viewModel = new RestConnectionViewModel(new ConnectionManagerWrapper(connectionManager), new DialogService());
            DataContext = viewModel;

            viewModel.RequestClose += Close;

            try
            {
                // If the embedded icon cannot be loaded, the error is ignored and the dialog still
                // opens.
                Icon = GetIconFromResources("GarbeNix.TaskFactory.ConnectionManagers.UI.Resources.RestSource.ico");
            }
            catch
            {
            }
        }

        private void InitComponent()
        {
            // _contentLoaded keeps the XAML from being loaded twice into the same window.
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;

            // InitializeComponent
            var resourceLocater = new Uri("/GarbeNix.TaskFactory.ConnectionManagers" + Common.GetVersionNumber() + ".UI;component/rest/views/restconnectionform.xaml", System.UriKind.Relative);
            // The URI builds the assembly name from Common.GetVersionNumber, so it must match the
            // built assembly or loading fails.
            System.Windows.Application.LoadComponent(this, resourceLocater);
        }

        /// <summary>
        /// Every close through this method reports success, so the caller's ShowDialog yields true.
        /// </summary>
        public void Close()
        {
            DialogResult = true;
            base.Close();
        }
    }
}
