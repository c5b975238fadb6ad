using System;
using System.Text;
using GarbeNix.LegiTest.HostIntegration;
using GarbeNix.LegiTest.TestResults.ClientApi;

namespace GarbeNix.LegiTest.Core.HostIntegration {
    /// <summary>
    /// Provides factory methods for creating communication instances to communicate with LegiTest server.
    /// </summary>
    public class LegiTestServerApiClientFactory : IApiClientFactory {
        /// <inheritdoc />
        public bool Supports(string targetServer) {
            // A blank address is rejected before any network request is made.
            if (string.IsNullOrWhiteSpace(targetServer)) {
                return false;
            }

            try {
                // This probe sends the current user's credentials, so a server that requires
                // integrated authentication can still answer.
                var result = ShortLivedRequestClient.GetString(targetServer.TrimEnd('/') + "/api/LegiTest/Identity", true);
                if (string.IsNullOrWhiteSpace(result)) {
                    return false;
                }

                // The address counts only if the response text contains "LegiTest Server",
                // ignoring case.
                return result.IndexOf("LegiTest Server", StringComparison.OrdinalIgnoreCase) >= 0;
            } catch (System.Net.WebException) {
                // Nothing at that address, or not a LegiTest server.
            }
            return false;
        }

        /// <inheritdoc />
        public ILegiTestApiClient Create(string targetServer, bool failOnServerPublishFailure, Guid testSuiteId) {
            return new LegiTestApiClient(targetServer, failOnServerPublishFailure);
        }

        /// <inheritdoc />
        public void ShowLogOnDialog(string targetServer, Guid testSuiteId) {
            /* No-op */
        }
    }
}
