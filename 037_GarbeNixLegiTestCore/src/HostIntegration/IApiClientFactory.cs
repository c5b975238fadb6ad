/*
 * A factory for API clients. It reports whether it handles a server, builds clients for one, and
 * shows a logon dialog.
 */
using System;
using GarbeNix.LegiTest.HostIntegration;

namespace GarbeNix.LegiTest.Core.HostIntegration
{
    public interface IApiClientFactory
    {
        bool Supports(string targetServer);

        /// <summary>
        /// failOnServerPublishFailure and testSuiteId are supplied when the client is created.
        /// </summary>
        ILegiTestApiClient Create(string targetServer, bool failOnServerPublishFailure, Guid testSuiteId);

        void ShowLogOnDialog(string targetServer, Guid testSuiteId);
    }
}
