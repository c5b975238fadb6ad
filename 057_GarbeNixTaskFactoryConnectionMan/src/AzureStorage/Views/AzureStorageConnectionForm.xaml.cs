using System.Windows;
using System.Windows.Media;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.ConnectionManagers.UI.AzureStorage.ViewModel;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.AzureStorage.Views
{
    /// <summary>
    /// Interaction logic for AzureStorageConnectionForm.xaml
    /// </summary>
    public partial class AzureStorageConnectionForm : BaseWindow
	{
		public AzureStorageConnectionForm(ConnectionManager connectionManager)
		{
			// Loads the XAML through a URI that includes the version-numbered assembly name.
			this.InitComponent();

			AzureStorageConnectionViewModel vm = new AzureStorageConnectionViewModel(connectionManager, new DialogService());
			this.DataContext = vm;
			// A save in the view model ends up in the Close override below; Cancel closes through IsCancel.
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
					".UI;component/azurestorage/views/azurestorageconnectionform.xaml",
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
