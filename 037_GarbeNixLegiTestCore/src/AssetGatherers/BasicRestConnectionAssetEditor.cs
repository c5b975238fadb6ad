/*
 * Edits a basic REST connection asset in WPF controls. SetTypedAsset copies the asset into the
 * controls and builds the header view model, and CommitTypedAsset copies control values back.
 * Change handlers request a commit, keeping the asset in step with the form.
 */
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Net;
using System.Windows;
using System.Windows.Controls;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Rest;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.AssetGatherers
{
	/// <summary>
	///     Interaction logic for BasicRestConnectionAssetEditor.xaml
	/// </summary>
	public partial class BasicRestConnectionAssetEditor : AssetEditor<BasicRestConnectionAsset>
	{
		/// <summary>
		/// Created once, from the headers of the first non-null asset; until then, commits leave
		/// the asset's headers untouched.
		/// </summary>
		private RestHeaderEditorControlViewModel _headerViewModel;

		public BasicRestConnectionAssetEditor(ITestSuite owningSuite)
			: base(owningSuite)
		{
			InitializeComponent();
			// Fills the protocol list before any asset is shown, because SetTypedAsset selects an
			// item by its tag.
			LoadSecurityProtocolCombobox();

			Loaded += OnLoaded;
		}

		private void LoadSecurityProtocolCombobox()
		{
			SecurityProtocolComboBox.Items.Clear();

			// Default carries a RestSecurityProtocolType tag; the other items carry
			// SecurityProtocolType values, which are compared and stored as
			// RestSecurityProtocolType.
			SecurityProtocolComboBox.Items.Add(new ComboBoxItem { Content = "Default", Tag = RestSecurityProtocolType.Default });
			SecurityProtocolComboBox.Items.Add(new ComboBoxItem { Content = "SSL3", Tag = SecurityProtocolType.Ssl3 });
			SecurityProtocolComboBox.Items.Add(new ComboBoxItem { Content = "TLS 1.0", Tag = SecurityProtocolType.Tls });
			SecurityProtocolComboBox.Items.Add(new ComboBoxItem { Content = "TLS 1.1", Tag = SecurityProtocolType.Tls11 });
			SecurityProtocolComboBox.Items.Add(new ComboBoxItem { Content = "TLS 1.2", Tag = SecurityProtocolType.Tls12 });
		}

		private void OnLoaded(object sender, RoutedEventArgs routedEventArgs)
		{
			Loaded -= OnLoaded;
		}

		protected override void CommitTypedAsset()
		{
			Asset.UserName = UserNameTextBox.Text;
			Asset.Password = PasswordTextBox.Password;
			// An indeterminate checkbox leaves the asset's current flag unchanged.
			if(UseBase64Checkbox.IsChecked.HasValue)
				Asset.UseBase64AuthenticationHeader = UseBase64Checkbox.IsChecked.Value;

			Asset.SecurityProtocol =
				(RestSecurityProtocolType)((ComboBoxItem)SecurityProtocolComboBox.SelectedItem).Tag;
				
			var proxy = ProxyControl.Asset;
			// SetTypedAsset gives ProxyControl this asset; when it holds none, the proxy fields
			// keep their values.
			if (proxy != null)
			{
				Asset.ProxyDomain = proxy.ProxyDomain;
				Asset.ProxyHost = proxy.ProxyHost;
				Asset.ProxyUserName = proxy.ProxyUserName;
				Asset.ProxyPassword = proxy.ProxyPassword;
				Asset.ProxyPort = proxy.ProxyPort;
			}

			if (_headerViewModel != null)
			{
				// Replaces rather than merges, so the asset's list matches the editor's list
				// exactly.
				Asset.Headers.Clear();
				_headerViewModel.Headers.Each(Asset.Headers.Add);
			}
		}

		protected override void SetTypedAsset(BasicRestConnectionAsset asset)
		{
			// A null asset leaves every control as it was.
			if (asset != null)
			{
				UserNameTextBox.Text = asset.UserName;
				PasswordTextBox.Password = asset.Password;
				UseBase64Checkbox.IsChecked = asset.UseBase64AuthenticationHeader;

				// Selects the item whose tag equals the stored protocol, or clears the selection
				// if none does.
				SecurityProtocolComboBox.SelectedItem =
					SecurityProtocolComboBox.Items.OfType<ComboBoxItem>().FirstOrDefault(x => (RestSecurityProtocolType)x.Tag == asset.SecurityProtocol);
				ProxyControl.Asset = asset;

				if (_headerViewModel == null)
				{
					_headerViewModel =
						new RestHeaderEditorControlViewModel(asset.Headers,
							VsDialogProviderFactory.CreateDialogProvider(this, Strings.RestHeaderEditor));
					HeaderEditor.DataContext = _headerViewModel;
				}
			}
		}

		/// <summary>
		/// All four handlers request a commit only once both an asset and a suite are attached, so
		/// control changes made earlier are ignored.
		/// </summary>
		private void OnTextChanged(object sender, TextChangedEventArgs e)
		{
			if (Asset != null && Suite != null)
			{
				RaiseCommitRequired();
			}
		}

		private void OnPasswordChanged(object sender, RoutedEventArgs e)
		{
			if (Asset != null && Suite != null)
			{
				RaiseCommitRequired();
			}
		}

		private void Checkbox_OnChecked(object sender, RoutedEventArgs e)
		{
			if (Asset != null && Suite != null)
			{
				RaiseCommitRequired();
			}
		}

		private void Combobox_OnSelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			if (Asset != null && Suite != null)
			{
				RaiseCommitRequired();
			}
		}
	}
}
