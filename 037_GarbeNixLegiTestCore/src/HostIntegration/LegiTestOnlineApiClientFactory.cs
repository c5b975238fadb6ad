/*
 * Probes for, creates clients for, and signs users in to a LegiTest Online service. Supports sends
 * a short-lived request to the server's identity path and accepts the server only if the reply
 * mentions "LegiTest Online". ShowLogOnDialog runs a login web view and stores the tokens it
 * returns for that server and test suite.
 */
using System;
using System.Text;
using GarbeNix.LegiTest.HostIntegration;
using GarbeNix.LegiTest.HostIntegration.Views;
using GarbeNix.LegiTest.Online.ClientApi;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.HostIntegration {
    /// <summary>
    /// Provides factory methods for creating communication instances to communicate with LegiTest Online.
    /// </summary>
    public class LegiTestOnlineApiClientFactory : IApiClientFactory {
        /// <inheritdoc />
        public bool Supports(string targetServer) {
            if (string.IsNullOrWhiteSpace(targetServer)) {
                return false;
            }

            try {
                // TrimEnd keeps a single slash, so both "srv/" and "srv" probe "srv/identity".
                var result = ShortLivedRequestClient.GetString(targetServer.TrimEnd('/') + "/identity");
                if (string.IsNullOrWhiteSpace(result)) {
                    return false;
                }
                // Case-insensitive substring match, so any reply containing the phrase passes.
                return result.IndexOf("LegiTest Online", StringComparison.OrdinalIgnoreCase) >= 0;
            } catch (System.Net.WebException) {
                // Nothing at that address, or not a LegiTest server.
            }
            // Reached after a WebException from the probe, such as a timeout or an HTTP error.
            return false;
        }

        /// <inheritdoc />
        public ILegiTestApiClient Create(string targetServer, bool failOnServerPublishFailure, Guid testSuiteId) {
            return new LegiTestOnlineClient(targetServer, failOnServerPublishFailure, testSuiteId);
        }

        /// <inheritdoc/>
        public void ShowLogOnDialog(string targetServer, Guid testSuiteId) {
            if (string.IsNullOrWhiteSpace(targetServer))
                throw new ArgumentNullException("targetServer");

            var settings = OidcSettingsFactory.Create();
            var window = new LoginWebView(settings);
            window.ShowVsDialog();

            // Tokens are kept only on a reported success. The key is trimmed the same way as in
            // Supports.
            if (window.Result?.Success == true)
                TokenStore.SetTokensFor(targetServer.TrimEnd('/'), window.Result, testSuiteId);
        }
    }
}
