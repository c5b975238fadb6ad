/*
 * Code-behind for the OAuth 1 editing window. It loads its XAML, makes a RestOAuthViewModel over a
 * wrapped connection manager its DataContext, and closes itself with a true dialog result whenever
 * the view model raises RequestClose.
 */
using System.Windows.Media;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth.ViewModels;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth.Views
{
    /// <summary>
    /// Interaction logic for RestOAuthForm.xaml
    /// </summary>
    public partial class RestOAuthForm
    {
        public RestOAuthForm(ConnectionManager connectionManager)
        {
            InitComponent();
            var viewModel = new RestOAuthViewModel(new ConnectionManagerWrapper(connectionManager), new DialogService());
            this.DataContext = viewModel;
            viewModel.RequestClose += (sender, e) => { this.Close(); };
            // A missing or unreadable icon is ignored so the window still opens.
            try { this.Icon = this.GetIconFromResources("GarbeNix.TaskFactory.ConnectionManagers.UI.Resources.RestSource.ico"); }
            catch (System.Exception) { }
        }

        void InitComponent()
        {
            if (_contentLoaded) return;
            _contentLoaded = true;
            // The path embeds the version number from Common.GetVersionNumber, so it has to match
            // the versioned assembly name for the XAML to load.
            System.Uri resourceLocater = new System.Uri("/GarbeNix.TaskFactory.ConnectionManagers" + GarbeNix.TaskFactory.Common.GetVersionNumber() + ".UI;component/restoauth/views/restoauthform.xaml", System.UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocater);
        }

        public void Close()
        {
            // Setting DialogResult to true makes ShowDialog in RestOAuthConnectionUI return true
            // after either Save or Close.
            this.DialogResult = true;
            base.Close();
        }
    }
}
