using System.Collections.Generic;
using System.Net;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnection
{
    /// <summary>
    /// The connection object the Rest, Rest OAuth, Rest OAuth2 and Marketo connection managers hand to the
    /// components: reads an endpoint with parameters and keeps the state of the last call.
    /// </summary>
    public interface IRestConnection
    {
        string GetStringFromEndPoint(string url, IList<EndpointParameterWithValue> parameters);

        string GetStringFromEndPoint(string url, IList<EndpointParameterWithValue> parameters,
            Enums.WebRequestMethod requestMethod, string postData, string contentType);

        IList<Header> Headers { get; set; }

        int ExecutionTimeout { get; set; }

        Enums.ApiReturnFormat ApiReturnFormat { get; set; }

        string LastUrl { get; }

        IWebProxy Proxy { get; set; }

        CookieContainer CookieContainer { get; set; }

        int LastStatus { get; }

        string LastStatusMessage { get; }
    }

    /// <summary>
    /// A connection that signs in with a user name and password.
    /// </summary>
    public interface IRestBasicAuthentication
    {
        string Authenticate(string userName, string password);
    }

    /// <summary>
    /// A connection that keeps the answer of its sign-in call.
    /// </summary>
    public interface IRestReturnsAuthenticationResults
    {
        string AuthenticationResults { get; }
    }

    /// <summary>
    /// A connection that sends a body to an endpoint.
    /// </summary>
    public interface ICanPostData
    {
        string PostDataToEndPoint(Enums.WebRequestMethod requestMethod, string endPoint, string dataToPost);
    }

    /// <summary>
    /// Content types sent with endpoint requests.
    /// </summary>
    public static class EndpointContentType
    {
        public const string ApplicationJson = "application/json";
    }
}
