using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using GarbeNix.Common.Rest;
using GarbeNix.TaskFactory.ConnectionManagers.Hadoop;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnection;
using Microsoft.SqlServer.Dts.Runtime;
using Xunit;
using IRestConnection = GarbeNix.TaskFactory.ConnectionManagers.RestConnection.IRestConnection;
using RestConnectionManagerClass = GarbeNix.TaskFactory.ConnectionManagers.RestConnectionManager.RestConnectionManager;
using RestOAuth2ConnectionManagerClass = GarbeNix.TaskFactory.ConnectionManagers.RestOAuth2ConnectionManager.RestOAuth2ConnectionManager;
using RestOAuthConnectionManagerClass = GarbeNix.TaskFactory.ConnectionManagers.RestOAuthConnectionManager.RestOAuthConnectionManager;

namespace GarbeNix.TaskFactory.ConnectionManagers.Tests
{
    /// <summary>
    /// The connection managers configured as a package would, driving their connections against a listener on
    /// 127.0.0.1.
    /// </summary>
    public class ConnectionManagerTests
    {
        [Fact]
        public void RestConnection_ParameterValueWithSpaceAndAmpersand_ReachesTheServerWhole()
        {
            string query = null;
            using (var server = new LocalHttpServer((request, response) => { query = request.QueryString["q"]; return "{}"; }))
            {
                var manager = new RestConnectionManagerClass { ConnectionString = "ProxyPort=0" };
                var connection = (IRestConnection)manager.AcquireConnection(null);

                connection.GetStringFromEndPoint(server.BaseUrl + "search",
                    new List<EndpointParameterWithValue> { new EndpointParameterWithValue("q", "salt & pepper") });

                Assert.Equal("salt & pepper", query);
            }
        }

        [Fact]
        public void RestConnectionManager_SendsHeadersAndBasicAuthorization_AndReadsReply()
        {
            using (var server = new LocalHttpServer((request, response) => "{\"items\":[1,2]}"))
            {
                var manager = new RestConnectionManagerClass();
                manager.ConnectionString = "UserName=alice;Password=secret;ProxyPort=0;UseBase64AuthenticationHeader=True";
                manager.Headers = new List<Header> { new Header("X-Api-Key", "k1") };

                var connection = (IRestConnection)manager.AcquireConnection(null);
                var reply = connection.GetStringFromEndPoint(server.BaseUrl + "items/{id}",
                    new List<EndpointParameterWithValue> { new EndpointParameterWithValue("id", 7), new EndpointParameterWithValue("page", 2) });

                Assert.Equal(string.Empty, ((RestConnection.RestConnection)connection).AuthenticationResults);
                Assert.Equal("{\"items\":[1,2]}", reply);
                var itemRequest = server.Requests.Single();
                Assert.StartsWith("GET /items/7?", itemRequest.Key);
                Assert.Contains("page=2", itemRequest.Key);
                Assert.Equal("k1", itemRequest.Value["X-Api-Key"]);
                Assert.Equal("Basic " + Convert.ToBase64String(Encoding.ASCII.GetBytes("alice:secret")), itemRequest.Value["Authorization"]);
            }
        }

        [Fact]
        public void RestConnectionManager_ConnectionStringWithoutProxyPort_StopsLoadingAndReportsIt()
        {
            var events = new RecordingEvents();
            var manager = new RestConnectionManagerClass();
            var doc = new XmlDocument();
            var element = doc.CreateElement("RestConnectionManager");
            element.SetAttribute("ConnectionString", "UserName=alice;ProxyHost=proxy.local;SuccessfulAuthenticationToken=token");

            manager.LoadPropertiesFromXml(element, events);

            // The missing ProxyPort cannot be read as a number: loading ends there and is reported.
            Assert.Equal("alice", manager.UserName);
            Assert.Equal("proxy.local", manager.ProxyHost);
            Assert.Equal(string.Empty, manager.SuccessfulAuthenticationToken);
            Assert.Contains(events.Information, text => text.Contains("FormatException"));
        }

        [Fact]
        public void ExcelConnectionManager_ConnectionStringWithoutFilePath_IsRefusedOnAcquire()
        {
            var manager = new Excel.ExcelConnectionManager { ConnectionString = "SheetName=Sheet1;" };

            var error = Assert.Throws<NullReferenceException>(() => manager.AcquireConnection(null));

            Assert.Equal("TF Excel connection manager. No file path specified.", error.Message);
        }

        [Fact]
        public void MarketoConnectionManager_SignsInAndSendsTheAccessTokenWithEachRead()
        {
            using (var server = new LocalHttpServer((request, response) =>
                request.Url.AbsolutePath == "/identity/oauth/token" ? "{\"access_token\":\"mk1\"}" : "{\"result\":[]}"))
            {
                var manager = new Marketo.MarketoConnectionManager { RestApiUrl = server.BaseUrl.TrimEnd('/'), UserName = "cid", Password = "csecret" };

                var connection = (IRestConnection)manager.AcquireConnection(null);
                var reply = connection.GetStringFromEndPoint(server.BaseUrl + "rest/v1/leads.json",
                    new List<EndpointParameterWithValue> { new EndpointParameterWithValue("filterType", "id") });

                Assert.Equal("{\"result\":[]}", reply);
                Assert.Equal("GET /identity/oauth/token?grant_type=client_credentials&client_id=cid&client_secret=csecret", server.Requests[0].Key);
                Assert.Contains("filterType=id", server.Requests[1].Key);
                Assert.Contains("access_token=mk1", server.Requests[1].Key);
            }
        }

        [Fact]
        public void RestOAuth2ConnectionManager_RefreshesTokenThenSendsBearerAuthorization()
        {
            string tokenRequestBody = null;
            using (var server = new LocalHttpServer((request, response) =>
            {
                if (request.Url.AbsolutePath == "/token")
                {
                    tokenRequestBody = LocalHttpServer.ReadBody(request);
                    return "{\"access_token\":\"fresh\"}";
                }
                return "[\"ok\"]";
            }))
            {
                var manager = new RestOAuth2ConnectionManagerClass
                {
                    ApiKey = "app",
                    AccessToken = "old",
                    IsBearerToken = true,
                    RefreshToken = "r1",
                    RefreshTokenRequestUrl = server.BaseUrl + "token?client=$apiKey$",
                    RefreshTokenRequestParameters = "grant_type=refresh_token&refresh_token=$refreshToken$",
                    AccessTokenJsonPath = "access_token"
                };

                var connection = (IRestConnection)manager.AcquireConnection(null);
                var reply = connection.GetStringFromEndPoint(server.BaseUrl + "data", new List<EndpointParameterWithValue>());

                Assert.Equal("[\"ok\"]", reply);
                Assert.StartsWith("POST /token?client=app", server.Requests[0].Key);
                Assert.Equal("grant_type=refresh_token&refresh_token=r1", tokenRequestBody);
                Assert.Equal("Bearer fresh", server.Requests.Last().Value["Authorization"]);
            }
        }

        [Fact]
        public void RestOAuthConnection_SignatureMatchesTheRfc5849Example()
        {
            var manager = new RestOAuthConnectionManagerClass
            {
                ApiKey = "dpf43f3p2l4k3l03",
                ApiSecret = "kd94hf93k423kf44",
                Token = "nnch734d00sl2jdk",
                TokenSecret = "pfkkdhi9sl3r4s00",
                Realm = "Photos",
                SignatureType = OAuth1RestConnection.SignatureTypes.HMACSHA1
            };
            var connection = (RestOAuthConnection)manager.AcquireConnection(null);

            var header = connection.BuildAuthorizationHeader("GET",
                new Uri("http://photos.example.net/photos?file=vacation.jpg&size=original"), "137131202", "chapoH");

            // HMAC-SHA1 of the RFC 5849 section 1.2 base string under "kd94hf93k423kf44&pfkkdhi9sl3r4s00".
            Assert.StartsWith("OAuth realm=\"Photos\", oauth_consumer_key=\"dpf43f3p2l4k3l03\"", header);
            Assert.Contains("oauth_signature=\"MdpQcU8iPSUjWoN%2FUDMsK2sui9I%3D\"", header);
        }

        [Fact]
        public void RestOAuthConnectionManager_SendsSignedOAuth1Authorization()
        {
            using (var server = new LocalHttpServer((request, response) => "{\"photo\":1}"))
            {
                var manager = new RestOAuthConnectionManagerClass { ApiKey = "key", ApiSecret = "secret", Token = "tok", TokenSecret = "toksecret" };
                var connection = (RestOAuthConnection)manager.AcquireConnection(null);

                var reply = connection.GetStringFromEndPoint(server.BaseUrl + "photos",
                    new List<EndpointParameterWithValue> { new EndpointParameterWithValue("size", "original") });

                Assert.Equal("{\"photo\":1}", reply);
                var authorization = server.Requests.Single().Value["Authorization"];
                Assert.StartsWith("OAuth oauth_consumer_key=\"key\"", authorization);
                var fields = authorization.Substring(6).Split(new[] { ", " }, StringSplitOptions.None)
                    .Select(f => f.Split(new[] { '=' }, 2)).ToDictionary(f => f[0], f => Uri.UnescapeDataString(f[1].Trim('"')));
                var expected = connection.BuildAuthorizationHeader("GET", new Uri(server.BaseUrl + "photos?size=original"),
                    fields["oauth_timestamp"], fields["oauth_nonce"]);
                Assert.Equal(expected, authorization);
            }
        }

        [Fact]
        public void SocialOAuthConnectionManager_TwitterSignsInAndReadsWithSignedRequests()
        {
            using (var server = new LocalHttpServer((request, response) =>
                request.Url.AbsolutePath == "/verify" ? "{\"screen_name\":\"gx\"}" : "[{\"text\":\"hi\"}]"))
            {
                var manager = new SocialOAuth.SocialOAuthConnectionManager
                {
                    ConnectionType = SocialOAuth.SocialOAuthConnectionFactory.ConnectionTypeEnum.Twitter,
                    AuthenticationUrl = server.BaseUrl + "verify",
                    ApiKey = "ck",
                    ApiSecret = "cs",
                    Token = "at",
                    TokenSecret = "ats"
                };

                var connection = (SocialOAuth.ISocialConnection)manager.AcquireConnection(null);
                var reply = connection.GetStringFromEndPoint(server.BaseUrl + "statuses/user_timeline.json",
                    new List<SocialOAuth.SocialEndpointParameterWithValue> { new SocialOAuth.SocialEndpointParameterWithValue("count", 5) });

                Assert.Equal("[{\"text\":\"hi\"}]", reply);
                Assert.Equal(server.BaseUrl + "statuses/user_timeline.json?count=5", connection.LastUrl);
                Assert.All(server.Requests, r => Assert.Contains("oauth_consumer_key=\"ck\"", r.Value["Authorization"]));
                Assert.All(server.Requests, r => Assert.Contains("oauth_token=\"at\"", r.Value["Authorization"]));
            }
        }

        [Fact]
        public void RestOAuthConnectionManager_ConnectionStringWithoutProxyPort_StillReadsTheLaterSettings()
        {
            var manager = new RestOAuthConnectionManagerClass();

            manager.ConnectionString = "ApiKey=key;ProxyHost=proxy.local;ProxyUserName=pat;ConfigurationFilePath=api.xml;";

            Assert.Equal(0, manager.ProxyPort);
            Assert.Equal("pat", manager.ProxyUserName);
            Assert.Equal("api.xml", manager.ConfigurationFilePath);
        }

        [Fact]
        public void SocialOAuthConnectionManager_FailedSignIn_IsTriedAgainOnTheNextAcquire()
        {
            int signIns = 0;
            using (var server = new LocalHttpServer((request, response) =>
            {
                if (++signIns == 1)
                {
                    response.StatusCode = 401;
                    return "{\"errors\":[{\"code\":32}]}";
                }
                return "{\"screen_name\":\"gx\"}";
            }))
            {
                var manager = new SocialOAuth.SocialOAuthConnectionManager
                {
                    ConnectionType = SocialOAuth.SocialOAuthConnectionFactory.ConnectionTypeEnum.Twitter,
                    AuthenticationUrl = server.BaseUrl + "verify",
                    ApiKey = "ck",
                    ApiSecret = "cs",
                    Token = "at",
                    TokenSecret = "ats"
                };

                Assert.ThrowsAny<Exception>(() => manager.AcquireConnection(null));
                var connection = manager.AcquireConnection(null);

                Assert.NotNull(connection);
                Assert.Equal(2, server.Requests.Count);
            }
        }

        [Fact]
        public void TwitterConnection_AppendsAnEscapedPairToAUrlThatHasAQuery()
        {
            using (var server = new LocalHttpServer((request, response) => "{}"))
            {
                var manager = new SocialOAuth.SocialOAuthConnectionManager
                {
                    ConnectionType = SocialOAuth.SocialOAuthConnectionFactory.ConnectionTypeEnum.Twitter,
                    AuthenticationUrl = server.BaseUrl + "verify",
                    ApiKey = "ck",
                    ApiSecret = "cs",
                    Token = "at",
                    TokenSecret = "ats"
                };

                var connection = (SocialOAuth.ISocialConnection)manager.AcquireConnection(null);
                connection.GetStringFromEndPoint(server.BaseUrl + "search/tweets.json?lang=en",
                    new List<SocialOAuth.SocialEndpointParameterWithValue> { new SocialOAuth.SocialEndpointParameterWithValue("q", "gx & co") });

                Assert.Equal(server.BaseUrl + "search/tweets.json?lang=en&q=gx%20%26%20co", connection.LastUrl);
                Assert.Equal("GET /search/tweets.json?lang=en&q=gx%20%26%20co", server.Requests.Last().Key);
            }
        }

        [Fact]
        public void HadoopConnectionManager_ListsAndReadsAFileOverWebHdfs()
        {
            string baseUrl = null;
            using (var server = new LocalHttpServer((request, response) =>
            {
                var op = request.QueryString["op"];
                if (op == "GETHOMEDIRECTORY")
                {
                    return "{\"Path\":\"/user/" + request.QueryString["user.name"] + "\"}";
                }
                if (op == "LISTSTATUS" && request.Url.AbsolutePath == "/webhdfs/v1/data")
                {
                    return "{\"FileStatuses\":{\"FileStatus\":[" +
                        "{\"pathSuffix\":\"a.csv\",\"type\":\"FILE\",\"length\":12,\"owner\":\"hdfs\",\"permission\":\"644\"}," +
                        "{\"pathSuffix\":\"old\",\"type\":\"DIRECTORY\",\"length\":0,\"owner\":\"hdfs\",\"permission\":\"755\"}]}}";
                }
                if (op == "OPEN" && request.Url.AbsolutePath == "/webhdfs/v1/data/a.csv")
                {
                    response.StatusCode = 307;
                    response.RedirectLocation = baseUrl + "datanode/a.csv?op=OPEN";
                    return string.Empty;
                }
                if (request.Url.AbsolutePath == "/datanode/a.csv")
                {
                    return "id,name\n1,x\n";
                }
                response.StatusCode = 404;
                return "{\"RemoteException\":{\"message\":\"File does not exist\"}}";
            }))
            {
                baseUrl = server.BaseUrl;
                var manager = new HadoopConnectionManager { ServerHost = server.BaseUrl, UserName = "hdfs" };

                var connection = (IHadoopConnection)manager.AcquireConnection(null);
                var listing = connection.GetDirectoryFiles("/data");
                string content;
                using (var reader = new StreamReader(connection.OpenFile("/data/a.csv")))
                {
                    content = reader.ReadToEnd();
                }

                Assert.Equal(new[] { "a.csv" }, listing.Files.Select(f => f.PathSuffix).ToArray());
                Assert.Equal(new[] { "old" }, listing.Directories.Select(f => f.PathSuffix).ToArray());
                Assert.Equal(12, listing.Files.Single().Length);
                Assert.Equal("id,name\n1,x\n", content);
                Assert.StartsWith("GET /webhdfs/v1/?op=GETHOMEDIRECTORY&user.name=hdfs", server.Requests[0].Key);
            }
        }

        private sealed class RecordingEvents : IDTSInfoEvents
        {
            public List<string> Information { get; } = new List<string>();

            public bool FireError(int errorCode, string subComponent, string description, string helpFile, int helpContext)
            {
                Information.Add(description);
                return false;
            }

            public void FireWarning(int warningCode, string subComponent, string description, string helpFile, int helpContext)
            {
            }

            public void FireInformation(int informationCode, string subComponent, string description, string helpFile, int helpContext, ref bool fireAgain)
            {
                Information.Add(description);
            }
        }
    }
}
