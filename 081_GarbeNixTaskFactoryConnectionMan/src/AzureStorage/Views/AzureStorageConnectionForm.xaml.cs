/*
 * Hosts the Azure Storage editing window. The constructor loads its XAML and binds a new view
 * model built over the given connection manager. When the view model raises RequestClose, Close
 * sets a true dialog result and shuts the window.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.UI.AzureStorage.Views
{
    using System;
    using System.Windows;
    using GarbeNix.TaskFactory.ConnectionManagers.UI.AzureStorage.ViewModel;
    using Microsoft.SqlServer.Dts.Runtime;

    /// <summary>
    /// Class for form defining an Azure (blob) Storage Connection.
    /// </summary>
    public partial class AzureStorageConnectionForm : BaseWindow
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        public AzureStorageConnectionForm(ConnectionManager connectionManager)
        {
            this.InitComponent();
            var viewModel = new AzureStorageConnectionViewModel(connectionManager, new DialogService());

            this.DataContext = viewModel;
            viewModel.RequestClose += this.Close;
            try
            {
            // Icon loading is wrapped so that any failure leaves the default window icon instead
            // of stopping the form from opening.
            this.Icon = GetIconFromResources("GarbeNix.TaskFactory.ConnectionManagers.UI.Resources.TaskFactoryIcon.ico");
            }
            catch { }
        }

        private void InitComponent()
        {
            if (_contentLoaded)
                return;

            _contentLoaded = true;
            // Common.GetVersionNumber() is inserted into the assembly name, so the XAML is
            // resolved from the versioned UI assembly. The _contentLoaded flag keeps this load to
            // a single time.
            var resourceLocater = new Uri("/GarbeNix.TaskFactory.ConnectionManagers" + Common.GetVersionNumber() + ".UI;component/azurestorage/views/azurestorageconnectionform.xaml", UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocater);
        }

        /// <summary>
        /// Close the form.
        /// </summary>
        public void Close() 
        { 
            this.DialogResult = true;
            base.Close();
        }
    }
}
