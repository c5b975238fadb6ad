using System.Collections.Generic;

namespace GarbeNix.Common.Rest
{
    /// <summary>
    /// A connection to a REST API: sends one request and returns the response body as text.
    /// </summary>
    public interface IRestConnection
    {
        /// <summary>
        /// Sends a request with the given method, body, content type and extra headers to the URL
        /// and returns the response body.
        /// </summary>
        string GetApiWebRequestString(WebRequestMethod method, string url, string postData, string contentType, IList<RestRequestHeader> headers);
    }
}
