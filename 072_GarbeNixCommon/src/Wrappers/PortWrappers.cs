namespace GarbeNix.Common.Wrappers
{
    /// <summary>
    /// The authorization scheme used in authentication messages to the remote party.
    /// </summary>
    public enum AuthorizationScheme
    {
        /// <summary>
        /// Basic method. Should only be used with a secure connection.
        /// </summary>
        Basic = 0,
        /// <summary>
        /// Digest authentication
        /// </summary>
        Digest = 1,
        /// <summary>
        /// Proprietary method. Allows the full header to be specified in the Authorization property.
        /// </summary>
        Proprietary = 2,
        /// <summary>
        /// No authorization
        /// </summary>
        None = 3,
        /// <summary>
        /// NTLM authentication
        /// </summary>
        Ntlm = 4,
        /// <summary>
        /// Negotiate authentication
        /// </summary>
        Negotiate = 5,
        /// <summary>
        /// OAuth authentication
        /// </summary>
        OAuth = 6
    }

    /// <summary>
    /// Controls how redirections are followed.
    /// </summary>
    public enum FollowRedirect
    {
        /// <summary>Don't follow redirections</summary>
        Never = 0,
        /// <summary>Always follow redirections</summary>
        Always = 1,
        /// <summary>Only follow redirections to the same host</summary>
        Same = 2
    }

    /// <summary>
    /// The state of each password validation performed.
    /// </summary>
    public enum PasswordValidationState
    {
        /// <summary>
        /// The password was not tested against the local policy.
        /// </summary>
        NotTested = 0,
        /// <summary>
        /// The password passed the local policy.
        /// </summary>
        Valid = 1,
        /// <summary>
        /// The password failed the local policy.
        /// </summary>
        Invalid = 2
    }
}
