using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.HostIntegration;
using GarbeNix.LegiTest.HostIntegration.Views;
using GarbeNix.LegiTest.Online.ClientApi;
using GarbeNix.LegiTest.TestResults.ClientApi;
using GarbeNix.UI.Helper;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.HostIntegration {
    /// <summary>
    /// Provides factory methods for creating LegiTest API client instances.
    /// </summary>
    public static class ApiClientFactory {
        // Keep this in a well-known order of precedence.
        private static readonly IEnumerable<IApiClientFactory> FactoryInstances = new IApiClientFactory[] {
            new LegiTestServerApiClientFactory(),
            new LegiTestOnlineApiClientFactory(),
        };

        /// <summary>
        /// Gets the URL of the LegiTest server, if any, for publishing.
        /// </summary>
        /// <param name="parameterProvider">
        /// <para>The parameter provider to retrieve settings from.</para>
        /// <para>Pass <c>null</c> to indicate that no settings are available or desirable.</para>
        /// </param>
        /// <returns>The server URL, if specified in the configuration and publishing is enabled.</returns>
        /// <remarks>
        /// This method exists merely to determine if a publish would occur without actually doing it; use this, for example, so
        /// a UI can reflect whether the prerequisites for a publish have been set up.
        /// </remarks>
        public static string PublishTargetServer(this IParameterProvider parameterProvider) {
            // The conditional operator binds looser than ??, so this reads as (flag ?? false) ?
            // url : "". A null provider, or publishing being turned off, gives an empty string.
            return parameterProvider?.GetTypedParameter<bool>("PublishResultsToLegiTestServer", false)
                        ?? false ? parameterProvider.GetTypedParameter<string>("LegiTestServerUrl", string.Empty)
                                 : string.Empty;
        }

        /// <summary>
        /// Creates an API client to communicate with LegiTest services, if a supported provider could be found.
        /// </summary>
        /// <param name="parameterProvider">
        /// <para>The parameter provider to retrieve settings from.</para>
        /// <para>Pass <c>null</c> to have all instances be inert.</para>
        /// </param>
        /// <param name="failOnServerPublishFailure">
        /// <c>true</c> if this client should throw an exception if any server publish error is encountered; <c>false</c> if errors should
        /// be ignored.
        /// </param>
        /// <returns>A suitable API client. If the service could not be found, an inert client is returned instead.</returns>
        public static ILegiTestApiClient Create(IParameterProvider parameterProvider, bool failOnServerPublishFailure) {
            // No dispatcher is passed, so a client that needs a sign-in never prompts from this
            // overload.
            return Create(PublishTargetServer(parameterProvider), failOnServerPublishFailure, null, Guid.Empty);
        }

        /// <summary>
        /// Creates an API client to communicate with LegiTest services, if a supported provider could be found.
        /// </summary>
        /// <param name="testSuite">
        /// <para>The test suite to retrieve settings from.</para>
        /// <para>Pass <c>null</c> to have all instances be inert.</para>
        /// </param>
        /// <param name="failOnServerPublishFailure">
        /// <c>true</c> if this client should throw an exception if any server publish error is encountered; <c>false</c> if errors should
        /// be ignored.
        /// </param>
        /// <param name="dispatcher">
        /// The dispatcher for the current calling context, used to invoke UI requests (if necessary) on the correct thread, or <c>null</c>
        /// if no dispatcher can be provided.
        /// </param>
        /// <returns>A suitable API client. If the service could not be found, an inert client is returned instead.</returns>
        public static ILegiTestApiClient Create(ITestSuite testSuite, bool failOnServerPublishFailure, IDispatcher dispatcher) {
            // A null suite, or a null parameter provider, gives a null server and an empty suite
            // id, which ends in an inert client.
            return Create(testSuite?.CreateParameterProvider()?.PublishTargetServer(), failOnServerPublishFailure, dispatcher, testSuite?.UniqueId ?? Guid.Empty);
        }

        /// <summary>
        /// Creates an API client to communicate with LegiTest services, if a supported provider could be found.
        /// </summary>
        /// <param name="server">The URL of the LegiTest server to use.</param>
        /// <param name="failOnServerPublishFailure">
        /// <c>true</c> if this client should throw an exception if any server publish error is encountered; <c>false</c> if errors should
        /// be ignored.
        /// </param>
        /// <param name="dispatcher">
        /// The dispatcher for the current calling context, used to invoke UI requests (if necessary) on the correct thread, or <c>null</c>
        /// if no dispatcher can be provided.
        /// </param>
        public static ILegiTestApiClient Create(string server, bool failOnServerPublishFailure, IDispatcher dispatcher) {
            // Passes an empty suite id, so any tokens stored after sign-in are keyed without a
            // suite.
            return Create(server, failOnServerPublishFailure, dispatcher, Guid.Empty);
        }

        /// <summary>
        /// Creates an API client to communicate with LegiTest services, if a supported provider could be found.
        /// </summary>
        /// <param name="server">The URL of the LegiTest server to use.</param>
        /// <param name="failOnServerPublishFailure">
        /// <c>true</c> if this client should throw an exception if any server publish error is encountered; <c>false</c> if errors should
        /// be ignored.
        /// </param>
        /// <param name="dispatcher">
        /// The dispatcher for the current calling context, used to invoke UI requests (if necessary) on the correct thread, or <c>null</c>
        /// if no dispatcher can be provided.
        /// </param>
        /// <param name="testSuiteId">The internal ID of the test suite.</param>
        public static ILegiTestApiClient Create(string server, bool failOnServerPublishFailure, IDispatcher dispatcher, Guid testSuiteId) {
            // Factories are tried in order, and each Supports call makes a network probe with a
            // timeout of up to 5 seconds. The server factory is probed first, so an address that
            // answers both probes is treated as a LegiTest server. An empty or whitespace server
            // matches no factory.
            var factory = FactoryInstances.FirstOrDefault(x => x.Supports(server));
            var result = factory?.Create(server, failOnServerPublishFailure, testSuiteId);

            // This happens when no factory matched or the chosen factory returned null; callers
            // always get a usable client.
            if (result == null) {
                return new InertApiClient();
            }

            // Interrupt until authn has been done if needed.
            if (result.RequiresAuthorization && !result.HasAuthorizationCredentials && dispatcher != null) {
                // factory cannot be null here because result came from it. The dialog runs through
                // the dispatcher so the window opens on the UI thread.
                dispatcher.Invoke(() => factory.ShowLogOnDialog(server, testSuiteId));
            }

            // The client is returned even if sign-in was skipped or failed.
            return result;
        }
    }
}
