/*
 * Message carrying a sender object and a sequence of SqlServerVersion values. The constructor
 * stores both references as given, without copying them or checking for null, and the private
 * setters keep them fixed afterwards.
 */
namespace GarbeNix.Common.Messages
{
    using System.Collections.Generic;
    using Enums;

    public class AvailableSqlServerVersionsPostedMessage
    {
        public AvailableSqlServerVersionsPostedMessage(object sender, IEnumerable<SqlServerVersion> availableSqlServerVersions)
        {
            this.AvailableSqlServerVersions = availableSqlServerVersions;
            this.Sender = sender;
        }

        public IEnumerable<SqlServerVersion> AvailableSqlServerVersions { get; private set; }

        public object Sender { get; private set; }
    }
}
