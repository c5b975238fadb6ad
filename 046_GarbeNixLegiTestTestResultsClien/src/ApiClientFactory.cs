/*
 * Picks the results client for the program. It reads whether to publish and the server address
 * from the parameter provider. Publishing with a usable address gets a client built from that
 * address; anything else gets the inert client.
 */
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.HostIntegration;

namespace GarbeNix.LegiTest.TestResults.ClientApi
{
    public static class ApiClientFactory
    {
        public static ILegiTestApiClient Create(IParameterProvider parameterProvider,bool failOnServerPublishFailure )
        {
            var shouldPublish = false;
            var url = string.Empty;

            // A null provider keeps both defaults (false and empty), so the inert client is
            // returned.
            if (parameterProvider != null)
            {
                shouldPublish = parameterProvider.GetTypedParameter(ApiClientParameters.PublishResultsParameterName, false);
                url = parameterProvider.GetTypedParameter(ApiClientParameters.ServerUrlParameterName, string.Empty);
            }


            // A blank or whitespace-only address falls back to the inert client even when
            // publishing is requested.
            if (shouldPublish && !string.IsNullOrWhiteSpace(url))
            {
                return new LegiTestApiClient(url,failOnServerPublishFailure);
            }
            else
            {
                return new InertApiClient();
            }

        }



    }
}
