/*
 * Declares an empty public class with no fields, methods or base type beyond object.
 */
using System.ServiceModel;
using System.Web;
using GarbeNix.Common.Json;
using GarbeNix.Common.Rest;
using GarbeNix.TaskFactory.ConnectionManagers.AccessToken;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnection
{
    public class RestConnectionBase
    {
    }
}
