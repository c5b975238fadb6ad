using System.Windows;
using System.Windows.Media;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.ConnectionManagers.UI.Excel.ViewModel;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.Excel.Views
{
    /// <summary>
    /// Interaction logic for ExcelConnectionForm.xaml
    /// </summary>
    public partial class ExcelConnectionForm : BaseWindow
	{
		public ExcelConnectionForm(ConnectionManager connectionManager)
		{
			// Loads the XAML through a URI that includes the version-numbered assembly name.
			this.InitComponent();

			var vm = new ExcelConnectionViewModel(connectionManager, new DialogService());
			this.DataContext = vm;
			// Every close request from the view model goes through the Close override below.
			vm.RequestClose += this.Close;
			
			try
			{
				this.Icon =
					(ImageSource) this.GetIconFromResources(
						"GarbeNix.TaskFactory.ConnectionManagers.UI.Resources.TaskFactoryIcon.ico");
			}
			catch
			{
				// ignored
			}
		}

		private void InitComponent()
		{
			// Guards against loading the XAML into the same window twice.
			if (this._contentLoaded)
			{
				return;
			}

			this._contentLoaded = true;

			var uri =
				new System.Uri(
					"/GarbeNix.TaskFactory.ConnectionManagers" + Common.GetVersionNumber() +
					".UI;component/excel/views/excelconnectionform.xaml",
					System.UriKind.Relative);

			// ReSharper disable once PossiblyMistakenUseOfParamsMethod
			System.Windows.Application.LoadComponent(this, uri);
		}

		/// <summary>
		/// Sets DialogResult to true for the close the view model asks for after a save. Cancel
		/// closes through IsCancel instead, so callers get false.
		/// </summary>
		public new void Close()
		{
			this.DialogResult = true;
			base.Close();
		}
	}
}
