using System;
using Garvibex.SchemaEngine.Container;

namespace GarbeNix.SqlEditor.SchemaHandling
{
    /// <summary>
    /// Tells that the object definitions of a container have been read, with the connection
    /// details the container came from.
    /// </summary>
    public class DefinitionsAvailableEvent : EventArgs
    {
        public DefinitionsAvailableEvent(SchemaContainer container, string connectionDetails)
        {
            Container = container;
            ConnectionDetails = connectionDetails;
        }

        public SchemaContainer Container { get; private set; }
        public string ConnectionDetails { get; private set; }
    }
}
