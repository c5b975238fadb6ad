/*
 * A result carrying a server record and a credential. Process hands it to the processor's
 * ProcessCredentialRemoved, so the result type picks its own handler, and it throws
 * ArgumentNullException for a null processor.
 */
namespace GarbeNix.Common.Sql.ConnectivityChecking
{
    using System;

    using GarbeNix.Common.Sql.Grouping;

    public class ConnectivityCheckCredentialRemoved : ConnectivityCheckCredentialResult
    {
        public ConnectivityCheckCredentialRemoved(KnownServerRecord serverRecord, KnownServerCredential credential)
            : base(serverRecord, credential)
        {
        }

        public override void Process(IConnectivityCheckResultProcessor processor)
        {
            if (processor == null) throw new ArgumentNullException("processor");

            processor.ProcessCredentialRemoved(this);
        }
    }
}
