/*
 * A request header derived from RestRequestHeader that can be built empty or from a name and
 * value.
 */
using System.Threading.Tasks;
using GarbeNix.Common.Rest;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnection
{
    public class Header : RestRequestHeader
    {
        public Header(string name, string value)
        {
            this.Name = name;
            this.Value = value;
        }

        public Header()
        {
        }
    }
}
