using System.Collections.Generic;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using Xunit;
using RestOAuth2ConnectionManagerClass = GarbeNix.TaskFactory.ConnectionManagers.RestOAuth2ConnectionManager.RestOAuth2ConnectionManager;
using RestOAuthConnectionManagerClass = GarbeNix.TaskFactory.ConnectionManagers.RestOAuthConnectionManager.RestOAuthConnectionManager;

namespace GarbeNix.TaskFactory.ConnectionManagers.Tests
{
    /// <summary>
    /// The OAuth 1 and OAuth 2 connections add endpoint parameters to a URL that already holds a query.
    /// </summary>
    public class RestOAuthConnectionTests
    {
        [Fact]
        public void RestOAuthConnection_ParameterAfterTwoQueryPairs_IsJoinedWithAnAmpersand()
        {
            using (var server = new LocalHttpServer((request, response) => "{}"))
            {
                var manager = new RestOAuthConnectionManagerClass { ApiKey = "key", ApiSecret = "secret", Token = "tok", TokenSecret = "toksecret" };
                var connection = (RestOAuthConnection)manager.AcquireConnection(null);

                connection.GetStringFromEndPoint(server.BaseUrl + "photos?a=1&b=2",
                    new List<EndpointParameterWithValue> { new EndpointParameterWithValue("size", "original") });

                Assert.StartsWith("GET /photos?a=1&b=2&size=original", server.Requests[0].Key);
            }
        }

        [Fact]
        public void RestOAuthConnection_ParameterValueWithSpaceAndAmpersand_ReachesTheServerWhole()
        {
            string query = null;
            using (var server = new LocalHttpServer((request, response) => { query = request.QueryString["q"]; return "{}"; }))
            {
                var manager = new RestOAuthConnectionManagerClass { ApiKey = "key", ApiSecret = "secret", Token = "tok", TokenSecret = "toksecret" };
                var connection = (RestOAuthConnection)manager.AcquireConnection(null);

                connection.GetStringFromEndPoint(server.BaseUrl + "search",
                    new List<EndpointParameterWithValue> { new EndpointParameterWithValue("q", "salt & pepper") });

                Assert.Equal("salt & pepper", query);
            }
        }

        [Fact]
        public void RestOAuth2Connection_ParameterAfterTwoQueryPairs_IsJoinedWithAnAmpersand()
        {
            using (var server = new LocalHttpServer((request, response) => "[]"))
            {
                var manager = new RestOAuth2ConnectionManagerClass { AccessToken = "tok", IsBearerToken = true };
                var connection = (IRestConnection)manager.AcquireConnection(null);

                connection.GetStringFromEndPoint(server.BaseUrl + "data?a=1&b=2",
                    new List<EndpointParameterWithValue> { new EndpointParameterWithValue("c", 3) });

                Assert.StartsWith("GET /data?a=1&b=2&c=3", server.Requests[0].Key);
            }
        }

        [Fact]
        public void RestOAuth2ConnectionManager_RefreshSendsASecretWithReservedCharactersEncoded()
        {
            string tokenRequestBody = null;
            using (var server = new LocalHttpServer((request, response) =>
            {
                tokenRequestBody = LocalHttpServer.ReadBody(request);
                return "{\"access_token\":\"fresh\"}";
            }))
            {
                var manager = new RestOAuth2ConnectionManagerClass
                {
                    ApiKey = "app",
                    ApiSecret = "a+b&c",
                    RefreshToken = "r1",
                    RefreshTokenRequestUrl = server.BaseUrl + "token",
                    RefreshTokenRequestParameters = "client_secret=$apiSecret$&refresh_token=$refreshToken$",
                    AccessTokenJsonPath = "access_token"
                };

                manager.AcquireConnection(null);

                Assert.Equal("client_secret=a%2Bb%26c&refresh_token=r1", tokenRequestBody);
            }
        }
    }
}
