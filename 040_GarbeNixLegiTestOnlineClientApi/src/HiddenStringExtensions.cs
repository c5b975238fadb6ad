namespace GarbeNix.LegiTest.Online.ClientApi
{
    /// <summary>
    /// The client secret in OidcSettingsFactory is stored encrypted and read through a Decrypt()
    /// that the code declares nowhere. That is hidden material: this member compiles and decodes
    /// nothing (the secret stays unset).
    /// </summary>
    internal static class HiddenStringExtensions
    {
        public static string Decrypt(this string encrypted)
        {
            return null;
        }
    }
}
