/*
 * Builds the fixed OpenID Connect settings the OAuth client uses for discovery and token refresh.
 * Each call returns a new object and runs Decrypt on the embedded string again to produce the
 * client secret.
 */
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.HostIntegration.Views;

namespace GarbeNix.LegiTest.Online.ClientApi
{
    public static class OidcSettingsFactory
    {
        public static OidcSettings Create()
        {
            return new OidcSettings
            {
                Authority = "https://accounts.example/Account",
                ClientId = "legitest-online",
                ClientSecret = @"UcW5auxZ4zwN7oC8jhUPvYvfI5pg3iP5ciiyb0LZM575H28yJIIDS9F1dOI2grc1Mui1A/hnyu/4SijUhEGqRgZYsbcOTQim4EZ1yH+dvsVzxxJ7+fDUwNv8yeefUM4898fy6VYXPeBgTidgZtk/jCgoq3gLqZdnBxgWo0iQ1mN=".Decrypt(),
                RedirectUri = "local://client.example",
                Scope = "openid profile read write offline_access legitest-api",
                LoadUserProfile = false
            };
        }
    }
}
