/*
 * Contract for sending a RestSharp request, either as is or deserialized into a given type.
 */
using RestSharp;

namespace GarbeNix.LegiTest.Online.ClientApi
{
    interface IOAuthRestClient
    {
        IRestResponse Execute(IRestRequest request);
        T ExecuteAndDeserialize<T>(IRestRequest request);
    }
}
