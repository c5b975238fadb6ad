/*
 * Holds a Dynamics view's id, display name and FetchXML query as settable strings, all supplied
 * together by the constructor.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.DynamicsConnectionManager
{
    public class DynamicsView
    {
        public DynamicsView(string id, string name, string fetchxml)
        {
            Id = id;
            Name = name;
            FetchXml = fetchxml;
        }

        public string Id { get; set; }
        public string Name { get; set; }
        public string FetchXml { get; set; }
    }
}
