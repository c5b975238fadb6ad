using System.Collections.Generic;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnection
{
    /// <summary>
    /// A single REST request with its headers and timeout (implemented by RestRequest).
    /// </summary>
    public interface IRestRequest
    {
        List<Header> Headers { get; set; }

        int ExecutionTimeout { get; set; }

        string GetApiWebRequestString(Enums.WebRequestMethod method, string url, string postData, string contentType);
    }
}
