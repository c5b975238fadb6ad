/*
 * An empty class with no members, state or behavior.
 */
using System.Threading.Tasks;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnection
{
    public class RestConnectionBase
    {

    }
}
