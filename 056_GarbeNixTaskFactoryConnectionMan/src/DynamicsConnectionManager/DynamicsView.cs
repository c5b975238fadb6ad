/*
 * Plain data holder pairing a view's identifier and name with its FetchXml query text.
 */
using System.Threading.Tasks;

namespace GarbeNix.TaskFactory.ConnectionManagers.DynamicsConnectionManager
{
    public class DynamicsView
    {
        /// <summary>
        /// Stores the arguments as given, without null or format checks.
        /// </summary>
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
