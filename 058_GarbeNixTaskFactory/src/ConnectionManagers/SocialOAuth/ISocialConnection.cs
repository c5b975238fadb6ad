using System.Collections.Generic;
using System.Net;

namespace GarbeNix.TaskFactory.ConnectionManagers.SocialOAuth
{
    /// <summary>
    /// The connection object the Social OAuth connection manager hands to the Twitter, Facebook and LinkedIn
    /// sources.
    /// </summary>
    public interface ISocialConnection
    {
        string AuthenticationUri { get; set; }

        IWebProxy Proxy { get; set; }

        string LastUrl { get; }

        string Authenticate(string apiKey, string apiSecret, string token, string tokenSecret);

        string GetStringFromEndPoint(string url, IList<SocialEndpointParameterWithValue> parameters);
    }

    /// <summary>
    /// A connection that trades an OAuth authorization code for an access token.
    /// </summary>
    public interface ICodeToToken
    {
        string TurnCodeIntoToken(string code, string apiKey, string apiSecret);
    }

    /// <summary>
    /// A named value sent to a social endpoint.
    /// </summary>
    public class SocialEndpointParameterWithValue
    {
        public SocialEndpointParameterWithValue()
        {
        }

        public SocialEndpointParameterWithValue(string name, object value)
        {
            Name = name;
            Value = value;
        }

        public string Name { get; set; }

        public object Value { get; set; }

        public string Description { get; set; }
    }

    /// <summary>
    /// The Facebook Graph API connection.
    /// </summary>
    public class GraphFacebookConnection : FacebookConnection
    {
    }

    /// <summary>
    /// Makes the connection for a social network.
    /// </summary>
    public static class SocialOAuthConnectionFactory
    {
        public enum ConnectionTypeEnum
        {
            Twitter = 1,
            Facebook = 2,
            LinkedIn = 3
        }

        public static ISocialConnection GetConnection(ConnectionTypeEnum connectionType)
        {
            switch (connectionType)
            {
                case ConnectionTypeEnum.Twitter:
                    return new TwitterConnection();
                case ConnectionTypeEnum.Facebook:
                    return new FacebookConnection();
                case ConnectionTypeEnum.LinkedIn:
                    return new LinkedInConnection();
                default:
                    throw new System.ArgumentOutOfRangeException("connectionType");
            }
        }
    }
}
