/*
 * Wraps a RestSharp client so that requests carry a bearer token looked up in TokenStore by base
 * URL and test suite id. Execute adds that header and sends a request again when it got status
 * code 0. On a 401 it refreshes the token at the OpenID Connect token endpoint and sends once
 * more. Any remaining 4xx or 5xx result becomes an InvalidOperationException. The token is cached
 * in _token and replaced only by a successful refresh.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Net;
using IdentityModel.Client;
using Microsoft.IdentityModel.Protocols;
using Microsoft.IdentityModel.Protocols.OpenIdConnect;
using Newtonsoft.Json;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.HostIntegration;
using RestSharp;
using IHttpResponse = RestSharp.IRestResponse;
using IHttpRequest = RestSharp.IRestRequest;

namespace GarbeNix.LegiTest.Online.ClientApi
{
    internal class OAuthRestClient : IOAuthRestClient
    {
        readonly IRestClient _client;
        readonly Guid _testSuiteId;

        string _token;

        /// <summary>
        /// Lazy lookup: the store is read only while _token is null. The trailing slash is trimmed
        /// so a base URL written with or without it maps to the same key.
        /// </summary>
        string Token => _token ?? (_token = TokenStore.GetTokenFor(_client.BaseUrl.OriginalString.TrimEnd('/'), _testSuiteId)?.AccessToken);

        void RefreshToken()
        {
            // Without a stored entry there is no refresh token, so the cached token stays as it
            // is.
            var entry = TokenStore.GetTokenFor(_client.BaseUrl.OriginalString.TrimEnd('/'), _testSuiteId);
            if (entry == null) return;

            var oidcSettings = OidcSettingsFactory.Create();
            // Finds the token endpoint from the authority's well-known configuration and blocks on
            // the async calls with Result, so the refresh runs synchronously on the caller's
            // thread.
            var tokenClient = new TokenClient(new System.Net.Http.HttpClient(), new TokenClientOptions { Address = (new ConfigurationManager<OpenIdConnectConfiguration>(oidcSettings.Authority + "/.well-known/openid-configuration", new OpenIdConnectConfigurationRetriever())).GetConfigurationAsync().Result.TokenEndpoint, ClientId = oidcSettings.ClientId, ClientSecret = oidcSettings.ClientSecret });
            var token = tokenClient.RequestRefreshTokenAsync(entry.RefreshToken).Result;

            // A failed refresh leaves both the store and the cache unchanged.
            if (token.IsError) return;

            TokenStore.SetTokensFor(_client.BaseUrl.OriginalString.TrimEnd('/'), token.AccessToken, token.RefreshToken, _testSuiteId);
            _token = token.AccessToken;
        }

        public OAuthRestClient(IRestClient client, Guid testSuiteId)
        {
            if (client == null) throw new ArgumentNullException(nameof(client));

            _client = client;
            _testSuiteId = testSuiteId;
        }

        public IHttpResponse Execute(IHttpRequest request)
        {
            if (request == null) throw new ArgumentNullException(nameof(request));

            if (!string.IsNullOrWhiteSpace(Token))
                request.AddHeader("Authorization", $"Bearer {Token}");

            var result = _client.Execute(request);

            // RestSharp reports status code 0 when no HTTP response arrived, so the request is
            // sent once more. A second 0 is not 401 and below 400, so it is returned to the
            // caller.
            if (result.StatusCode == 0)
                result = _client.Execute(request);

            if (result.StatusCode == HttpStatusCode.Unauthorized)
            {
                // The old Authorization header is removed first so that the resent request does
                // not carry two of them.
                var authToken = request.Parameters.FirstOrDefault(x => x.Type == ParameterType.HttpHeader && x.Name == "Authorization");
                if (authToken != null) request.Parameters.Remove(authToken);

                RefreshToken();

                request.AddHeader("Authorization", $"Bearer {Token}");

                result = _client.Execute(request);
            }

            if (((int)result.StatusCode) >= 400 && ((int)result.StatusCode) <= 499)
                throw new InvalidOperationException(string.Format(CultureInfo.InvariantCulture, "The server rejected the request to {0}: {1}", request.Resource, string.IsNullOrWhiteSpace(result.Content) ? "No response given" : result.Content));

            if (((int)result.StatusCode) >= 500)
                throw new InvalidOperationException(string.Format(CultureInfo.InvariantCulture, "The server failed while handling the request to {0}: {1}", request.Resource, string.IsNullOrWhiteSpace(result.Content) ? "No response given" : result.Content));

            return result;
        }

        public T ExecuteAndDeserialize<T>(IHttpRequest request)
        {
            var content = Execute(request).Content;
            return string.IsNullOrWhiteSpace(content) ? default (T) : JsonConvert.DeserializeObject<T>(content);
        }
    }
}
