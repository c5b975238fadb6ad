using System;
using System.Net;
using GarbeNix.LegiTest.Salesforce.wsdl;

namespace GarbeNix.LegiTest.Salesforce
{
    /// <summary>
    /// What the grid loader asks of a Salesforce connection.
    /// </summary>
    public interface ISalesforceService : IDisposable
    {
        void LogOn(string userName, string password);

        QueryResult Query(string query, bool includeDeleted, int batchSize);

        QueryResult QueryMore(string queryLocator);

        DescribeSObjectResult DescribeSObject(string objectType);
    }

    /// <summary>
    /// The query text and how it is fetched.
    /// </summary>
    public class QueryDetails
    {
        public QueryDetails(bool includeDeleted, int batchSize, string query)
        {
            IncludeDeleted = includeDeleted;
            BatchSize = batchSize;
            Query = query;
        }

        public bool IncludeDeleted { get; }

        public int BatchSize { get; }

        public string Query { get; }
    }

    /// <summary>
    /// The web proxy to reach Salesforce through, used when <see cref="UseProxy"/> is set.
    /// </summary>
    public class ProxyDetails
    {
        public ProxyDetails(string host, string domain, string userName, string password, int port, bool useProxy)
        {
            Host = host;
            Domain = domain;
            UserName = userName;
            Password = password;
            Port = port;
            UseProxy = useProxy;
        }

        public string Host { get; }

        public string Domain { get; }

        public string UserName { get; }

        public string Password { get; }

        public int Port { get; }

        public bool UseProxy { get; }
    }

    /// <summary>
    /// Creates the connection to a Salesforce endpoint.
    /// </summary>
    public static class SalesforceConnectionFactory
    {
        public static ISalesforceService Create(ProxyDetails proxyDetails, string endpointUrl, int timeout)
        {
            if (string.IsNullOrWhiteSpace(endpointUrl))
            {
                throw new ArgumentNullException(nameof(endpointUrl));
            }

            var client = new SforceService { Url = endpointUrl, Timeout = timeout };
            if (proxyDetails != null && proxyDetails.UseProxy)
            {
                client.Proxy = new WebProxy(proxyDetails.Host, proxyDetails.Port)
                {
                    Credentials = string.IsNullOrEmpty(proxyDetails.UserName)
                        ? CredentialCache.DefaultCredentials
                        : new NetworkCredential(proxyDetails.UserName, proxyDetails.Password, proxyDetails.Domain)
                };
            }

            return new SalesforceService(client);
        }

        private sealed class SalesforceService : ISalesforceService
        {
            private readonly SforceService _client;

            public SalesforceService(SforceService client)
            {
                _client = client;
            }

            public void LogOn(string userName, string password)
            {
                // The login answer names the server that holds the session; later calls go there.
                var login = _client.login(userName, password);
                _client.Url = login.serverUrl;
                _client.SessionHeaderValue = new SessionHeader { sessionId = login.sessionId };
            }

            public QueryResult Query(string query, bool includeDeleted, int batchSize)
            {
                _client.QueryOptionsValue = new QueryOptions { batchSize = batchSize, batchSizeSpecified = batchSize > 0 };
                return includeDeleted ? _client.queryAll(query) : _client.query(query);
            }

            public QueryResult QueryMore(string queryLocator)
            {
                return _client.queryMore(queryLocator);
            }

            public DescribeSObjectResult DescribeSObject(string objectType)
            {
                return _client.describeSObject(objectType);
            }

            public void Dispose()
            {
                _client.Dispose();
            }
        }
    }
}
