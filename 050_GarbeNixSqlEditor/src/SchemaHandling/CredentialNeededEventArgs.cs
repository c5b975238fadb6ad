using System.ComponentModel;
using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.SqlEditor.SchemaHandling
{
    /// <summary>
    /// Asks the handler for the credential to reach a database on a server; the handler sets
    /// <see cref="Credential"/>, or sets Cancel to skip the database.
    /// </summary>
    public class CredentialNeededEventArgs : CancelEventArgs
    {
        public CredentialNeededEventArgs(string server, string databaseName)
        {
            Server = server;
            DatabaseName = databaseName;
        }

        public string Server { get; private set; }
        public string DatabaseName { get; private set; }
        public KnownServerCredential Credential { get; set; }
    }
}
