/*
 * Hosts the Excel connection editor window. It loads its XAML from the versioned UI assembly and
 * binds an ExcelConnectionViewModel over the given connection manager. It ends ShowDialog with a
 * true result whenever the view model raises RequestClose.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Excel.Views
{
    using System;
    using System.Windows;
    using GarbeNix.TaskFactory.ConnectionManagers.UI.Excel.ViewModel;
  using Microsoft.SqlServer.Dts.Runtime;

    /// <summary>
    /// Class for form defining an Excel Connection.
    /// </summary>
    public partial class ExcelConnectionForm : BaseWindow
    {
      public ExcelConnectionForm(ConnectionManager connectionManager)
        {
            InitComponent();

          var viewModel = new ExcelConnectionViewModel(connectionManager, new DialogService());

            this.DataContext = viewModel;
            viewModel.RequestClose += this.Close;
            try
            {
            // A failure to load the embedded icon is ignored, so the window still opens with its
            // default icon.
            this.Icon = GetIconFromResources("GarbeNix.TaskFactory.ConnectionManagers.UI.Resources.TaskFactoryIcon.ico");
            }
            catch { }
        }

        private void InitComponent()
        {
            // The _contentLoaded flag ensures the XAML is loaded into this window only once.
            if (_contentLoaded)
                return;

            _contentLoaded = true;
            var resourceLocater = new Uri("/GarbeNix.TaskFactory.ConnectionManagers" + Common.GetVersionNumber() + ".UI;component/excel/views/excelconnectionform.xaml", UriKind.Relative);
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
