using System.Collections.Generic;
using GarbeNix.TaskFactory.ConnectionManagers.SocialOAuth;
using Xunit;

namespace GarbeNix.TaskFactory.ConnectionManagers.Tests
{
    /// <summary>
    /// The Facebook and LinkedIn connections add the token and endpoint parameters to a URL that already holds a query.
    /// </summary>
    public class SocialConnectionTests
    {
        [Fact]
        public void FacebookConnection_TokenAfterOneQueryPair_IsJoinedWithAnAmpersand()
        {
            using (var server = new LocalHttpServer((request, response) => "{}"))
            {
                var connection = new FacebookConnection();
                connection.SetCredentials("key", "secret", "tok", null);

                connection.GetStringFromEndPoint(server.BaseUrl + "me?fields=id", new List<SocialEndpointParameterWithValue>());

                Assert.Equal("GET /me?fields=id&access_token=tok", server.Requests[0].Key);
            }
        }

        [Fact]
        public void LinkedInConnection_ParameterAfterAQuery_IsJoinedWithAnAmpersand()
        {
            using (var server = new LocalHttpServer((request, response) => "{}"))
            {
                var connection = new LinkedInConnection();
                connection.SetCredentials("key", "secret", "tok", "toksecret");

                connection.GetStringFromEndPoint(server.BaseUrl + "people?a=1",
                    new List<SocialEndpointParameterWithValue> { new SocialEndpointParameterWithValue("count", 5) });

                Assert.Equal("GET /people?a=1&format=json&count=5", server.Requests[0].Key);
            }
        }
    }
}
