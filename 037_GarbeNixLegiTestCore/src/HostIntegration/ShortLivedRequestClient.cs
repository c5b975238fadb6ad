using System;
using System.Net;

namespace GarbeNix.LegiTest.Core.HostIntegration {
    /// <summary>
    /// A web client that sends requests with a short timeout.
    /// </summary>
    public class ShortLivedRequestClient : WebClient {
        /// <summary>
        /// Downloads the data as a string.
        /// </summary>
        /// <param name="address">The address to load.</param>
        /// <returns>The text data at the given address.</returns>
        public static string GetString(string address) {
            return GetString(address, false);
        }

        /// <summary>
        /// Downloads the data as a string.
        /// </summary>
        /// <param name="address">The address to load.</param>
        /// <param name="withDefaultCredentials">
        /// <c>true</c> if the connection should automatically include the current user credentials; <c>false</c> if it should not.
        /// </param>
        /// <returns>The text data at the given address.</returns>
        public static string GetString(string address, bool withDefaultCredentials) {
            // A new client is created and disposed for every call, so no settings carry over from
            // one probe to the next.
            using (var client = new ShortLivedRequestClient()) {
                if (withDefaultCredentials) {
                    client.UseDefaultCredentials = true;
                }
                // Network failures and timeouts throw WebException; the factories' Supports
                // methods catch it and treat it as "not supported".
                return client.DownloadString(address);
            }
        }

        /// <inheritdoc />
        protected override System.Net.WebRequest GetWebRequest(Uri address) {
            var request = base.GetWebRequest(address);
            if (request != null) {
                // The timeout is 5000 ms, which is 5 seconds per request. Because Create probes
                // the factories in turn, a dead address can block for about 10 seconds.
                request.Timeout = 5000; // Short-lived (for probing) requests always have a small timeout.
            }

            return request;
        }
    }
}
