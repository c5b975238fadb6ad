/*
 * Maps a RestConnectionType to a new loader for that kind of connection configuration, creating a
 * fresh instance on each call.
 */
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.Models
{
    public static class RestConnectionConfigurationLoaderFactory
    {
        public static RestConnectionConfigurationLoader GetLoader(RestConnectionType connectionType)
        {
            switch (connectionType)
            {
                case RestConnectionType.OAuth2:
                    return new RestOAuth2ConnectionConfigurationLoader();
                case RestConnectionType.Basic:
                    return new BasicRestConnectionConfigurationLoader();
                case RestConnectionType.OAuth1:
                    return new RestOAuthConnectionConfigurationLoader();
                // Any value not listed above falls back to the Basic loader, the same as
                // RestConnectionType.Basic, so this method never returns null.
                default:
                    return new BasicRestConnectionConfigurationLoader();
            }
        }
    }
}
