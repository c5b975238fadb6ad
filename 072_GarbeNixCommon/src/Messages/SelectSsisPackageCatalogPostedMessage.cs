namespace GarbeNix.Common.Messages
{
    /// <summary>
    /// Reports a chosen SSIS package catalog as an instance name and a database name, together with
    /// the sender and a message origin. All four are set by the constructor and are read-only
    /// afterwards.
    /// </summary>
    public sealed class SelectSsisPackageCatalogPostedMessage
    {

        public SelectSsisPackageCatalogPostedMessage(object sender,object messageOrigin, string instanceName,string databaseName)
        {
            Sender = sender;
            MessageOrigin = messageOrigin;
            InstanceName = instanceName;
            DatabaseName = databaseName;
        }

        public string DatabaseName { get; private set; }
        public string InstanceName { get; private set; }
        public object MessageOrigin { get; private set; }
        public object Sender { get; private set; }

    }
}
