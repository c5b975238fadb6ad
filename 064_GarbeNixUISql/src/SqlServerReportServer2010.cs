/*
 * Wraps the generated SSRS 2010 SOAP client; the constructor stores only the server address, and
 * each call builds a fresh client from it through CreateNewClient. TestWebserverConnection sends
 * one ListItemTypes request as a probe. It turns the outcome, including communication failures,
 * into a WebServiceResultEventArgs instead of an exception. The client is disposed by the using
 * block of the method that created it.
 */
#region Using Directives

using System;
using System.Diagnostics.CodeAnalysis;
using System.Net;
using System.Resources;
using System.Security.Principal;
using System.ServiceModel;
using System.ServiceModel.Channels;
using GarbeNix.UI.Sql.EventArguments;
using GarbeNix.UI.Sql.SqlServerReportServer2010WebService;

#endregion

namespace GarbeNix.UI.Sql
{
    /// <summary>
    ///     This class adds extra information to the SSRS wrapper created by Microsoft.
    /// </summary>
    public class SqlServerReportServer2010
    {
        /// <summary>
        /// Set once in the constructor and never null, because the constructor rejects null.
        /// </summary>
        private readonly Uri _webserverUri;

        /// <summary>
        ///     Initializes a new instance of the <see cref="SqlServerReportServer2010" /> type.
        /// </summary>
        /// <remarks>
        ///     Initializing the object doesn't try to connect to the <paramref name="webserverUri" />.
        /// </remarks>
        /// <param name="webserverUri">
        ///     The URI of the webserver that is hosting the report server.
        /// </param>
        /// <exception cref="ArgumentNullException">
        ///     Thrown when the <paramref name="webserverUri" /> isn't provided.
        /// </exception>
        public SqlServerReportServer2010(Uri webserverUri)
        {
            if (webserverUri == null)
            {
                throw new ArgumentNullException("webserverUri");
            }

            _webserverUri = webserverUri;
        }

        /// <summary>
        /// Simple test method to high-light errors when connecting to a SSRS 2010 web service
        /// </summary>
        public WebServiceResultEventArgs TestWebserverConnection()
        {
            // A new client is created for each test, and nothing is kept between calls.
            using (ReportingService2010SoapClient client = CreateNewClient(_webserverUri))
            {
                WebServiceResultEventArgs result = new WebServiceResultEventArgs();
                try
                {
                    string[] connectionsReturned;
                    // Serves only as a reachability probe; the returned item types are checked for
                    // null and otherwise discarded.
                    client.ListItemTypes(null, out connectionsReturned);
                    if (connectionsReturned == null)
                    {
                        result.IsErrorPresent = true;
                        result.ErrorMessage = "Couldn't connect to the web service.";
                    }
                }
                catch (EndpointNotFoundException e)
                {
                    // The channel is aborted so that disposing the client at the end of the using
                    // block doesn't attempt a normal close on it.
                    client.Abort();
                    result.ErrorMessage = "Couldn't reach the web service.  Message returned from engine: " + e.Message;
                    result.ExceptionMessage = e.Message;
                    result.IsErrorPresent = true;
                }
                catch (FaultException e)
                {
                    result.ErrorMessage = "There was an error while attempting to connect to the web service.  Message returned from engine: " + e.Message;
                    result.ExceptionMessage = e.Message;
                    result.IsErrorPresent = true;
                }
                catch (CommunicationException e)
                {
                    // Endpoint-not-found and fault exceptions both derive from
                    // CommunicationException, so they must be caught first and this clause sees
                    // only the rest. Exceptions outside these three types, such as timeouts,
                    // propagate to the caller.
                    client.Abort();
                    result.ErrorMessage = "There was an error communicating with the web service.  Message returned from engine: " + e.Message;
                    result.ExceptionMessage = e.Message;
                    result.IsErrorPresent = true;
                }
                // When the probe succeeds, the result is returned without any field being set
                // here.
                return result;
            }
        }

        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "This client creation method is used by subsequent methods and they are responsible for disposing the object that they have request be created.")]
        private static ReportingService2010SoapClient CreateNewClient(Uri endpointUri)
        {
            // The parameterless constructor takes its binding from configuration; the address is
            // replaced for every scheme.
            ReportingService2010SoapClient client = new ReportingService2010SoapClient();
            client.Endpoint.Address = new EndpointAddress(endpointUri);

            // For https the binding is replaced with transport security and Windows
            // authentication; other schemes keep the configured binding.
            if (endpointUri.Scheme == "https")
            {
                BasicHttpBinding binding = new BasicHttpBinding(BasicHttpSecurityMode.Transport);
                binding.Security.Transport.ClientCredentialType = HttpClientCredentialType.Windows;
                client.Endpoint.Binding = binding;
            }

            if (client.ClientCredentials != null)
            {
                // Requests carry the current user's Windows credentials, and the server is allowed
                // to impersonate that user.
                client.ClientCredentials.Windows.ClientCredential = CredentialCache.DefaultNetworkCredentials;
                client.ClientCredentials.Windows.AllowedImpersonationLevel = TokenImpersonationLevel.Impersonation;
            }
            // Ownership passes to the caller, which must dispose or abort the client.
            return client;
        }
    }
}
