using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Contracts;
using GarbeNix.LegiTest.Core;
using GarbeNix.LegiTest.Salesforce.Exceptions;
using GarbeNix.LegiTest.Salesforce.wsdl;

namespace GarbeNix.LegiTest.Salesforce
{
    /// <summary>
    /// Base class for performing low-level commands against Salesforce (statement execution).
    /// </summary>
    public static class SalesforceGridLoader
    {
        /// <summary>
        /// Regex expression examining the query for aggregate functions
        /// </summary>
        private const string AggregateFunctionsExpression = @"(AVG|COUNT|COUNT_DISTINCT|MIN|MAX|SUM)\(.*\)";

        /// <summary>
        /// Method to take variables and load a grid.
        /// </summary>
        /// <param name="queryDetails">The query descriptions.</param>
        /// <param name="proxyDetails">The proxy descriptions.</param>
        /// <param name="userName">The name of the user for authentication.</param>
        /// <param name="password">The password of the user for authentication.</param>
        /// <param name="endpointUrl">The endpoint url.</param>
        /// <param name="timeout">The timeout.</param>
        /// <param name="diskBased">If true, the query will be stored to disk.</param>
        /// <returns>A grid containing the query results</returns>
        /// <exception cref="ArgumentNullException">query cannot be null or empty.</exception>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        [SuppressMessage("Microsoft.Design", "CA1054:UriParametersShouldNotBeStrings", MessageId = "4#")]
        [SuppressMessage("Microsoft.Design", "CA1054:UriParametersShouldNotBeStrings", MessageId = "2#")]
        public static Grid LoadGrid(
            QueryDetails queryDetails,
            ProxyDetails proxyDetails,
            string userName,
            string password,
            string endpointUrl,
            int timeout,
            bool diskBased)
        {
            // LoadColumns below has no matching guard, so a null queryDetails there fails later,
            // inside the reader or at queryDetails.Query.
            if (queryDetails == null)
            {
                throw new ArgumentNullException("queryDetails");
            }

            // The service is not disposed here because the returned grid keeps reading through the
            // data reader that holds it; the CA2000 suppression reflects that ownership passes to
            // the grid.
            var service = SalesforceConnectionFactory.Create(proxyDetails, endpointUrl, timeout);
            // LogOn must come before the reader is built, since the reader queries through this
            // same service.
            service.LogOn(userName, password);

            // When diskBased is true the grid stores the rows on disk instead of in memory.
            return new Grid(new SalesforceDataReader(service, queryDetails), diskBased);
        }

        /// <summary>
        /// Method to take variables and load a grid.
        /// </summary>
        /// <param name="userName">The name of the user for authentication.</param>
        /// <param name="password">The password of the user for authentication.</param>
        /// <param name="endpointUrl">The endpoint url.</param>
        /// <param name="useProxy">True is a proxy is to be used.</param>
        /// <param name="proxyHost">The proxy host.</param>
        /// <param name="proxyDomain">The domain of the user for the proxy</param>
        /// <param name="proxyUserName">The name of the user for the proxy.</param>
        /// <param name="proxyPassword">The password of the user for the proxy.</param>
        /// <param name="proxyPort">The port to access the proxy.</param>
        /// <param name="timeout">The service timeout</param>
        /// <param name="includeDeleted">if set to <c>true</c> yield deleted records.</param>
        /// <param name="batchSize">Size of the batch.</param>
        /// <param name="query">The query.</param>
        /// <param name="diskBased">If true, the query will be stored to disk.</param>
        /// <returns>A grid containing the query results</returns>
        [SuppressMessage("Microsoft.Design", "CA1054:UriParametersShouldNotBeStrings", MessageId = "2#")]
        public static Grid LoadGrid(
            string userName,
            string password,
            string endpointUrl,
            bool useProxy,
            string proxyHost,
            string proxyDomain,
            string proxyUserName,
            string proxyPassword,
            int proxyPort,
            int timeout,
            bool includeDeleted,
            int batchSize,
            string query,
            bool diskBased)
        {
            // The useProxy flag is passed last, after the port, matching the ProxyDetails
            // constructor order.
            var proxyDetails = new ProxyDetails(proxyHost, proxyDomain, proxyUserName, proxyPassword, proxyPort, useProxy);

            // The flat parameters are packed into detail objects so this overload shares the null
            // check and logon order of the main method.
            return SalesforceGridLoader.LoadGrid(new QueryDetails(includeDeleted, batchSize, query), proxyDetails, userName, password, endpointUrl, timeout, diskBased);
        }

        /// <summary>
        /// Executes the scalar.
        /// </summary>
        /// <param name="queryDetails">The query.</param>
        /// <param name="proxyDetails">The proxy.</param>
        /// <param name="userName">The name of the user for authentication.</param>
        /// <param name="password">The password of the user for authentication.</param>
        /// <param name="endpointUrl">The endpoint url.</param>
        /// <param name="timeout">The service timeout</param>
        /// <returns>A single row/column query result</returns>
        [SuppressMessage("Microsoft.Security", "CA2100:Review SQL queries for security vulnerabilities", Justification = "Reviewed.")]
        [SuppressMessage("Microsoft.Design", "CA1054:UriParametersShouldNotBeStrings", MessageId = "4#")]
        public static object ExecuteScalar(QueryDetails queryDetails, ProxyDetails proxyDetails, string userName, string password, string endpointUrl, int timeout)
        {
            if (queryDetails == null)
            {
                throw new ArgumentNullException("queryDetails");
            }

            // Unlike LoadGrid, the service is scoped to this call because nothing built here
            // outlives the return.
            using (var service = SalesforceConnectionFactory.Create(proxyDetails, endpointUrl, timeout))
            {
                service.LogOn(userName, password);

                QueryResult queryResult = service.Query(queryDetails.Query, queryDetails.IncludeDeleted, queryDetails.BatchSize);

                // Go based on query statement to determine result.  There is no way to hit record count on a SOQL aggregate query.
                if (Regex.IsMatch(queryDetails.Query, AggregateFunctionsExpression, RegexOptions.IgnoreCase)
                    && (queryResult.records == null || queryResult.records.Length == 0))
                {
                    // When an aggregate query returns no records (as with COUNT()), the record
                    // count is the only value returned.
                    return queryResult.size;
                }

                // A query with no rows yields null rather than throwing, so callers can't tell an
                // empty result from a row whose first column is null.
                if (queryResult.records == null)
                {
                    return null;
                }

                // The already fetched result is handed to the reader so the query is not sent a
                // second time; disposing the reader here comes before the service is disposed by
                // the outer using block.
                using (var dataReader = new SalesforceDataReader(service, queryDetails, queryResult))
                {
                    // Only the first column of the first row is read; any further rows or columns
                    // are ignored.
                    return dataReader.Read() ? dataReader[0] : null;
                }
            }
        }

        /// <summary>
        /// Executes the scalar.
        /// </summary>
        /// <param name="userName">The name of the user for authentication.</param>
        /// <param name="password">The password of the user for authentication.</param>
        /// <param name="endpointUrl">The endpoint url.</param>
        /// <param name="useProxy">True is a proxy is to be used.</param>
        /// <param name="proxyHost">The proxy host.</param>
        /// <param name="proxyDomain">The domain of the user for the proxy</param>
        /// <param name="proxyUserName">The name of the user for the proxy.</param>
        /// <param name="proxyPassword">The password of the user for the proxy.</param>
        /// <param name="proxyPort">The port to access the proxy.</param>
        /// <param name="timeout">The service timeout</param>
        /// <param name="query">The query.</param>
        /// <returns>A single row/column query result</returns>
        [SuppressMessage("Microsoft.Security", "CA2100:Review SQL queries for security vulnerabilities", Justification = "Reviewed.")]
        [SuppressMessage("Microsoft.Design", "CA1054:UriParametersShouldNotBeStrings", MessageId = "2#")]
        public static object ExecuteScalar(
            string userName,
            string password,
            string endpointUrl,
            bool useProxy,
            string proxyHost,
            string proxyDomain,
            string proxyUserName,
            string proxyPassword,
            int proxyPort,
            int timeout,
            string query)
        {
            // The proxy details are built even when useProxy is false; the flag travels with them
            // and decides whether the proxy is used.
            var proxyDetails = new ProxyDetails(proxyHost, proxyDomain, proxyUserName, proxyPassword, proxyPort, useProxy);

            // The overload always excludes deleted records and uses a batch size of 1, since at
            // most one value is read.
            return SalesforceGridLoader.ExecuteScalar(new QueryDetails(false, 1, query), proxyDetails, userName, password, endpointUrl, timeout);
        }

        /// <summary>
        /// Loads the columns.
        /// </summary>
        /// <param name="queryDetails">The query details.</param>
        /// <param name="proxyDetails">The proxy details.</param>
        /// <param name="userName">The name of the user for authentication.</param>
        /// <param name="password">The password of the user for authentication.</param>
        /// <param name="endpointUrl">The endpoint url.</param>
        /// <param name="timeout">The service timeout</param>
        /// <returns>List of grid columns</returns>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        [SuppressMessage("Microsoft.Design", "CA1054:UriParametersShouldNotBeStrings", MessageId = "4#")]
        public static IList<GridColumn> LoadColumns(QueryDetails queryDetails, ProxyDetails proxyDetails, string userName, string password, string endpointUrl, int timeout)
        {
            // As in LoadGrid, the service and reader are left undisposed, which is why CA2000 is
            // suppressed for this method.
            var service = SalesforceConnectionFactory.Create(proxyDetails, endpointUrl, timeout);
            service.LogOn(userName, password);

            // Get a datareader.
            var dataReader = new SalesforceDataReader(service, queryDetails);

            // A constructor call never returns null, so this branch cannot run; a query with no
            // rows has to be reported through a null schema table instead.
            if (dataReader == null)
            {
                throw new SalesforceNoResultsException(string.Format(CultureInfo.CurrentUICulture, "Could not load salesforce grid columns. No results were returned from query '{0}'", queryDetails.Query));
            }

            // Get the schema table.
            var schemaTable = dataReader?.GetSchemaTable();

            // A null schema table is reported as "no results" with the query text included in the
            // message.
            if (schemaTable == null)
            {
                throw new SalesforceNoResultsException(string.Format(CultureInfo.CurrentUICulture, "Could not load salesforce grid columns. No results were returned from query '{0}'", queryDetails.Query));
            }

            // Ordinals come from the schema table, so the columns keep the reader's order, and the
            // type name is the full CLR name such as "System.String".
            return (from DataColumn c in schemaTable.Columns
                select new GridColumn(c.Ordinal, c.ColumnName, c.DataType.ToString())).ToList();
        }

        /// <summary>
        /// Loads the columns.
        /// </summary>
        /// <param name="userName">The name of the user for authentication.</param>
        /// <param name="password">The password of the user for authentication.</param>
        /// <param name="endpointUrl">The endpoint url.</param>
        /// <param name="useProxy">True is a proxy is to be used.</param>
        /// <param name="proxyHost">The proxy host.</param>
        /// <param name="proxyDomain">The domain of the user for the proxy</param>
        /// <param name="proxyUserName">The name of the user for the proxy.</param>
        /// <param name="proxyPassword">The password of the user for the proxy.</param>
        /// <param name="proxyPort">The port to access the proxy.</param>
        /// <param name="timeout">The service timeout</param>
        /// <param name="includeDeleted">if set to <c>true</c> yield deleted records.</param>
        /// <param name="query">The query.</param>
        /// <returns>List of grid columns</returns>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        [SuppressMessage("Microsoft.Design", "CA1054:UriParametersShouldNotBeStrings", MessageId = "2#")]
        public static IList<GridColumn> LoadColumns(
            string userName,
            string password,
            string endpointUrl,
            bool useProxy,
            string proxyHost,
            string proxyDomain,
            string proxyUserName,
            string proxyPassword,
            int proxyPort,
            int timeout,
            bool includeDeleted,
            string query)
        {
            var proxyDetails = new ProxyDetails(proxyHost, proxyDomain, proxyUserName, proxyPassword, proxyPort, useProxy);

            // Columns only need the schema, so a batch size of 1 keeps the first fetch small.
            return SalesforceGridLoader.LoadColumns(new QueryDetails(includeDeleted, 1, query), proxyDetails, userName, password, endpointUrl, timeout);
        }
    }
}
