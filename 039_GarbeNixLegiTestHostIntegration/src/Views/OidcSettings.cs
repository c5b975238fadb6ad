namespace GarbeNix.LegiTest.HostIntegration.Views
{
    /// <summary>
    /// OpenID Connect client settings of the online service (authority, client, redirect and scope).
    /// </summary>
    public class OidcSettings
    {
        public string Authority { get; set; }

        public string ClientId { get; set; }

        public string ClientSecret { get; set; }

        public string RedirectUri { get; set; }

        public string Scope { get; set; }

        public bool LoadUserProfile { get; set; }
    }
}
