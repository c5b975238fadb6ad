using System;
using System.CodeDom.Compiler;
using GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth.ViewModels;
using Microsoft.SqlServer.Dts.Runtime;
using System.Windows.Controls;
using System.Windows.Markup;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth.Views
{
    /// <summary>
    /// Interaction logic for RestOAuthForm.xaml
    /// </summary>
    public partial class RestOAuthForm : BaseWindow
    {
        /// <summary>
        /// The view model is created with wrappers around the given manager and closes this window
        /// when it raises RequestClose.
        /// </summary>
        public RestOAuthForm(ConnectionManager connectionManager)
        {
            InitComponent();
            var viewModel = new RestOAuthViewModel(new ConnectionManagerWrapper(connectionManager), new DialogService());
            DataContext = viewModel;
            viewModel.RequestClose += (sender, e) => Close();
            // A missing or unreadable icon is ignored so the dialog still opens.
            try
            {
                Icon = GetIconFromResources("GarbeNix.TaskFactory.ConnectionManagers.UI.Resources.RestSource.ico");
            }
            catch { }
        }

        /// <summary>
        /// The XAML is loaded by a relative pack URI that includes the assembly version, so the URI
        /// must match the versioned assembly name or loading fails.
        /// </summary>
        private void InitComponent()
        {
            if (_contentLoaded) return;
            _contentLoaded = true;

            //loads the xaml of this window from the versioned assembly
            Uri resource = new Uri("/GarbeNix.TaskFactory.ConnectionManagers" + GarbeNix.TaskFactory.Common.GetVersionNumber() + ".UI;component/restoauth/views/restoauthform.xaml", UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resource);
        }

        public void Close()
        {
            // Reached after a save; Cancel closes through IsCancel, so the dialog result is false.
            DialogResult = true;
            base.Close();
        }
    }
}
