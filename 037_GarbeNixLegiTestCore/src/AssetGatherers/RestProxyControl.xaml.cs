using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Windows.Controls;
using GarbeNix.LegiTest.Core.Assets;

namespace GarbeNix.LegiTest.Core.AssetGatherers
{
    /// <summary>
    /// Interaction logic for RestProxyControl.xaml
    /// </summary>
    public partial class RestProxyControl : UserControl
    {
        RestConnectionAsset _asset;

        /// <summary>
        /// Creates a new RestProxyControl.
        /// </summary>
        public RestProxyControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Gets the REST connection asset updated with the entered proxy settings,
        /// or sets the asset whose proxy settings are shown. A null value is ignored.
        /// </summary>
        public RestConnectionAsset Asset
        {
            get
            {
                // The getter writes the entered values back into the stored asset each time it is
                // read, so reading it mutates the asset and needs a prior set.
                _asset.ProxyDomain = ProxyDomainTextBox.Text;
                _asset.ProxyUserName = ProxyUserNameTextBox.Text;
                _asset.ProxyPassword = ProxyPasswordTextBox.Password;
                // The port text is parsed with the invariant culture; empty or non-numeric text,
                // or a value outside the Int32 range, gives port 0. "8080" becomes 8080.
                int port;
                _asset.ProxyPort = int.TryParse(ProxyPortTextBox.Text, NumberStyles.Integer, CultureInfo.InvariantCulture, out port) ? port : 0;
                _asset.ProxyHost = ProxyHostTextBox.Text;
                return _asset;
            }
            set
            {
                // A null value is ignored, keeping the previous asset and the shown fields.
                if (value == null)
                    return;

                _asset = value;
                ProxyDomainTextBox.Text = _asset.ProxyDomain;
                ProxyUserNameTextBox.Text = _asset.ProxyUserName;
                ProxyPasswordTextBox.Password = _asset.ProxyPassword;
                // Written with the invariant culture so the value parsed back in the getter
                // matches, e.g. 8080 shows as "8080".
                ProxyPortTextBox.Text = _asset.ProxyPort.ToString(CultureInfo.InvariantCulture);
                ProxyHostTextBox.Text = _asset.ProxyHost;
            }
        }
    }
}
