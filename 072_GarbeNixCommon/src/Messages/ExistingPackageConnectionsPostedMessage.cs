/*
 * Message carrying a sequence of connection manager names. Unlike most of these messages, its
 * property has a public setter.
 */
namespace GarbeNix.Common.Messages
{
    using System.Collections.Generic;

    public class ExistingPackageConnectionsPostedMessage
    {
        public ExistingPackageConnectionsPostedMessage(IEnumerable<string> connectionManagerNames)
        {
            this.ConnectionManagerNames = connectionManagerNames;
        }

        public IEnumerable<string> ConnectionManagerNames { get; set; }
    }
}
