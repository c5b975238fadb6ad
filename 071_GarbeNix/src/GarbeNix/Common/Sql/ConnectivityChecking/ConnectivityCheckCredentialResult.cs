/*
 * Base for results that carry a credential alongside the server record passed to the base result.
 * The credential is set once and may be null.
 */
namespace GarbeNix.Common.Sql.ConnectivityChecking
{
    using GarbeNix.Common.Sql.Grouping;

    public abstract class ConnectivityCheckCredentialResult : ConnectivityCheckResult
    {
        protected ConnectivityCheckCredentialResult(KnownServerRecord serverRecord, KnownServerCredential credential)
            : base(serverRecord)
        {
            this.Credential = credential;
        }

        public KnownServerCredential Credential { get; private set; }
    }
}
