namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    /// <summary>
    /// The names SaveToXML writes and LoadFromXML reads (this part of the partial class was missing): the element
    /// is named after the class, as in the other connection managers, and the connection string attribute is the
    /// one LoadFromXML reads.
    /// </summary>
    public partial class DynamicsConnectionManager
    {
        private const string ConnectionNode = "DynamicsConnectionManager";
        private const string ConnectionStringAttribute = "CONNECTIONSTRING";
    }
}
