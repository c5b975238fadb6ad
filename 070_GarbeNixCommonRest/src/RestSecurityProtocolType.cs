namespace GarbeNix.Common.Rest
{
    /// <summary>
    /// Values are the numeric protocol flags used by the framework's security protocol setting, so
    /// they can be cast directly.
    /// </summary>
    public enum RestSecurityProtocolType
    {
        Default = 0,
        Ssl3 = 48,
        Tls = 192,
        Tls11 = 768,
        Tls12 = 3072,

        // Other names callers use for the same settings.
        SystemDefault = Default,
        DefaultToTls12IfDotNetIsBefore45 = Default,
        ForceTls12 = Tls12,
    }
}
