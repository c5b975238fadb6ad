/*
 * Moves OAuth 2 REST connection settings between the editor's input controls and the typed asset.
 * These settings are the access token, the bearer flag, the refresh-token request fields, the API
 * key and secret, the security protocol, the proxy values and the headers. SetTypedAsset fills the
 * controls, selects the protocol item by matching its Tag and, on the first call only, binds a
 * header view model to the asset's Headers. CommitTypedAsset writes everything back, taking the
 * proxy values from the proxy editor's asset and replacing the headers with the view model's list.
 * The change handlers request a commit only while both Asset and Suite are set.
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
	public partial class OAuth2RestConnectionAssetEditor
	{
		/// <summary>
		/// Built once, in the first SetTypedAsset call that gets a non-null asset. Before that,
		/// CommitTypedAsset does not touch the asset's headers.
		/// </summary>
		private RestHeaderEditorControlViewModel _headerViewModel;

		/// <summary>Initializes a new instance of the <see cref="OAuth2RestConnectionAssetEditor" /> class.</summary>
		/// <param name="owningSuite">The owner.</param>
		public OAuth2RestConnectionAssetEditor(ITestSuite owningSuite) : base(owningSuite)
		{
			InitializeComponent();
			// The items must be loaded before SetTypedAsset, which selects one by comparing each
			// Tag with the asset's protocol.
			LoadSecurityProtocolCombobox();
			Loaded += OnLoaded;
		}

		private void LoadSecurityProtocolCombobox()
		{
			SecurityProtocolComboBox.Items.Clear();
			SecurityProtocolComboBox.Items.Add(new ComboBoxItem { Content = "Default", Tag = RestSecurityProtocolType.SystemDefault });
			SecurityProtocolComboBox.Items.Add(new ComboBoxItem { Content = "SSL3", Tag = System.Net.SecurityProtocolType.Ssl3 });
			SecurityProtocolComboBox.Items.Add(new ComboBoxItem {  Content = "TLS 1.0", Tag = System.Net.SecurityProtocolType.Tls });
			SecurityProtocolComboBox.Items.Add(new ComboBoxItem { Content = "TLS 1.1", Tag = System.Net.SecurityProtocolType.Tls11 });
			SecurityProtocolComboBox.Items.Add(new ComboBoxItem { Content = "TLS 1.2", Tag = System.Net.SecurityProtocolType.Tls12 });
		}

		private void OnLoaded(object sender, RoutedEventArgs routedEventArgs)
		{
			Loaded -= OnLoaded;
		}

		protected override void CommitTypedAsset()
		{
			Asset.AccessToken = AccessTokenTextBox.Text;

			// IsChecked is a nullable bool. When it is null, the asset keeps its previous
			// IsBearerToken value.
			if (BearerTokenCheckBox.IsChecked != null)
				Asset.IsBearerToken = BearerTokenCheckBox.IsChecked.Value;

			Asset.RefreshTokenRequestUrl = RefreshTokenUrlTextbox.Text;
			Asset.RefreshTokenAccessJsonPath = RefreshTokenJsonTokenTextbox.Text;
			Asset.RefreshTokenRequestParameters = RefreshTokenParametersTextbox.Text;

#pragma warning disable 612
			Asset.ApiKey = ApiKeyTextBox.Text;
#pragma warning restore 612
#pragma warning disable 612
			Asset.ApiSecret = ApiSecretTextBox.Password;
#pragma warning restore 612
#pragma warning disable 612
			Asset.RefreshToken = RefreshTokenTextbox.Text;
#pragma warning restore 612
			// Requires a selected item. When no item matched the asset's protocol, SelectedItem is
			// null and the cast has nothing to read a Tag from.
			Asset.SecurityProtocol = (RestSecurityProtocolType)((ComboBoxItem)SecurityProtocolComboBox.SelectedItem).Tag;
			// The proxy editor was given the edited asset in SetTypedAsset. When it holds no
			// asset, the proxy fields here are left as they are.
			var proxyAsset = ProxyEditor.Asset;
			if (proxyAsset != null)
			{
				Asset.ProxyDomain = proxyAsset.ProxyDomain;
				Asset.ProxyHost = proxyAsset.ProxyHost;
				Asset.ProxyUserName = proxyAsset.ProxyUserName;
				Asset.ProxyPassword = proxyAsset.ProxyPassword;
				Asset.ProxyPort = proxyAsset.ProxyPort;
			}

			if (_headerViewModel != null)
			{
				// Clearing before re-adding makes the asset's headers match the view model's list
				// in content and order.
				Asset.Headers.Clear();
				foreach (RestRequestHeader header in _headerViewModel.Headers)
				{
					Asset.Headers.Add(header);
				}
			}
		}

		protected override void SetTypedAsset(Assets.OAuth2RestConnectionAsset asset)
		{
		    if (asset == null)
		        return;

            AccessTokenTextBox.Text = asset.AccessToken;
			BearerTokenCheckBox.IsChecked = asset.IsBearerToken;
			RefreshTokenUrlTextbox.Text = asset.RefreshTokenRequestUrl;
			RefreshTokenJsonTokenTextbox.Text = asset.RefreshTokenAccessJsonPath;
			RefreshTokenParametersTextbox.Text = asset.RefreshTokenRequestParameters;
			ApiKeyTextBox.Text = asset.ApiKey;
			ApiSecretTextBox.Password = asset.ApiSecret;
			RefreshTokenTextbox.Text = asset.RefreshToken;

			// Yields null when no item's Tag equals the asset's protocol, which leaves the combo
			// box with nothing selected.
			var currentSecurityProtocol = SecurityProtocolComboBox.Items.OfType<ComboBoxItem>().FirstOrDefault(x => (RestSecurityProtocolType)x.Tag == asset.SecurityProtocol);
			SecurityProtocolComboBox.SelectedItem = currentSecurityProtocol;

			ProxyEditor.Asset = asset;

			// Only the first asset passed creates the view model. Later assets keep the header
			// editor bound to the first asset's Headers.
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

		/// <summary>
		/// Handles checking of the bearer-token box so that flag changes request a commit just like
		/// text and selection edits.
		/// </summary>
		private void Checkbox_OnChecked(object sender, RoutedEventArgs e)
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
