/*
 * Moves OAuth 1 REST connection settings between the editor's input controls and the typed asset.
 * SetTypedAsset fills the text and password boxes, hands the asset to the proxy editor and selects
 * the combo box item whose Tag equals the asset's security protocol. CommitTypedAsset copies the
 * control values back and replaces the asset's headers with those held by the header view model.
 * The text, password and selection handlers call RaiseCommitRequired only while both Asset and
 * Suite are set.
 */
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.UI.VisualStudioExtensibility.Helper;
using GarbeNix.Common.Rest;

namespace GarbeNix.LegiTest.Core.AssetGatherers
{
	public partial class OAuth1RestConnectionAssetEditor
	{
		/// <summary>
		/// Created in the first SetTypedAsset call that gets a non-null asset. Until then
		/// CommitTypedAsset leaves the asset's headers untouched.
		/// </summary>
		private RestHeaderEditorControlViewModel _headerViewModel;

		/// <summary>Initializes a new instance of the <see cref="OAuth1RestConnectionAssetEditor"/> class.</summary>
		/// <param name="owningSuite">The owning suite.</param>
		public OAuth1RestConnectionAssetEditor(ITestSuite owningSuite) : base(owningSuite)
		{
			InitializeComponent();
			// The items must exist before SetTypedAsset runs, because it finds the item to select
			// by comparing each item's Tag with the asset's protocol.
			LoadSecurityProtocolCombobox();
			Loaded += OnLoaded;
		}

		private void LoadSecurityProtocolCombobox()
		{
			SecurityProtocolComboBox.Items.Clear();
			SecurityProtocolComboBox.Items.Add(new ComboBoxItem { Content = "Default", Tag = RestSecurityProtocolType.SystemDefault });
			SecurityProtocolComboBox.Items.Add(new ComboBoxItem { Content = "SSL3", Tag = RestSecurityProtocolType.Ssl3 });
			SecurityProtocolComboBox.Items.Add(new ComboBoxItem { Content = "TLS 1.0", Tag = RestSecurityProtocolType.Tls });
			SecurityProtocolComboBox.Items.Add(new ComboBoxItem { Content = "TLS 1.1", Tag = RestSecurityProtocolType.Tls11 });
			SecurityProtocolComboBox.Items.Add(new ComboBoxItem { Content = "TLS 1.2", Tag = RestSecurityProtocolType.Tls12 });
		}

		private void OnLoaded(object sender, RoutedEventArgs routedEventArgs)
		{
			Loaded -= OnLoaded;
		}

		protected override void CommitTypedAsset()
		{
			Asset.ApiKey = ApiKeyTextBox.Text;
			Asset.ApiSecret = ApiSecretTextBox.Password;
			Asset.Token = TokenTextBox.Text;
			Asset.TokenSecret = TokenSecretTextBox.Password;
			// Requires a selected item. If no item's Tag matched the asset's protocol in
			// SetTypedAsset, SelectedItem is null and this cast has nothing to read a Tag from.
			Asset.SecurityProtocol = (RestSecurityProtocolType)((ComboBoxItem)SecurityProtocolComboBox.SelectedItem).Tag;

			if (_headerViewModel != null)
			{
				// Clearing and re-adding makes the asset's header list hold the view model's
				// headers in the same order.
				Asset.Headers.Clear();
				foreach (RestRequestHeader header in _headerViewModel.Headers)
				{
					Asset.Headers.Add(header);
				}
			}
		}

		protected override void SetTypedAsset(Assets.OAuth1RestConnectionAsset asset)
		{
		    if (asset == null)
		        return;

            ApiKeyTextBox.Text = asset.ApiKey;
			ApiSecretTextBox.Password = asset.ApiSecret;
			TokenTextBox.Text = asset.Token;
			TokenSecretTextBox.Password = asset.TokenSecret;
			ProxyEditor.Asset = asset;

			// FirstOrDefault yields null when no Tag matches, which leaves the combo box with no
			// selection.
			var currentSecurityProtocol = SecurityProtocolComboBox.Items.OfType<ComboBoxItem>().FirstOrDefault(x => (RestSecurityProtocolType)x.Tag == asset.SecurityProtocol);
			SecurityProtocolComboBox.SelectedItem = currentSecurityProtocol;

			// Only the first asset builds the view model, over that asset's Headers. Later calls
			// keep the headers bound from that first asset.
			if (_headerViewModel == null)
			{
				_headerViewModel =
					new RestHeaderEditorControlViewModel(asset.Headers,
						VsDialogProviderFactory.CreateDialogProvider(this, Strings.RestHeaderEditor));
				HeaderEditor.DataContext = _headerViewModel;
			}
		}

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

		private void Combobox_OnSelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			if (Asset != null && Suite != null)
			{
				RaiseCommitRequired();
			}
		}
	}
}
