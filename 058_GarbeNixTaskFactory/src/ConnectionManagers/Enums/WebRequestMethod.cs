namespace GarbeNix.TaskFactory.ConnectionManagers.Enums
{
    /// <summary>
    /// The HTTP verb of a request. The values match GarbeNix.Common.Rest.WebRequestMethod, and callers use
    /// both spellings of each name.
    /// </summary>
    public enum WebRequestMethod
    {
        GET = 0,
        POST = 1,
        PUT = 2,
        DELETE = 3,
        PATCH = 4,
        Get = GET,
        Post = POST,
        Put = PUT,
        Delete = DELETE,
        Patch = PATCH
    }
}
