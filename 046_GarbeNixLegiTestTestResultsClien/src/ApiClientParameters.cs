/*
 * Names of the two parameters the factory reads to decide whether to publish and where the server
 * is.
 */
namespace GarbeNix.LegiTest.TestResults.ClientApi
{
    public static class ApiClientParameters
    {
        public const string PublishResultsParameterName = "PublishResultsToLegiTestServer";
        public const string ServerUrlParameterName = "LegiTestServerUrl";
    }
}
