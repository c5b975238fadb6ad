using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.Rest.Unpackers;
using GarbeNix.Common.Sql.RowStoreGrid;

namespace GarbeNix.Common.Rest
{
    /// <summary>
    /// Entry points for a row grid, a single value, or a call whose reply is ignored, all over an
    /// IRestConnection.
    /// </summary>
    public static class RestGridLoader
    {
        /// <summary>
        /// Gets a grid from a webrequest against a RESTful API.
        /// </summary>
        /// <param name="connection">Connection to an API</param>
        /// <param name="endpointUrl">The endpoint of the API to query</param>
        /// <param name="postData">Form POST data that will be included in the post.  Ignored if the request type is anything other than a POST.</param>
        /// <param name="contentType">Content type of form inputs.   Ignored if the request type is anything other than a POST.</param>
        /// <param name="columns">Collections of columns to map to the API return values.</param>
        /// <param name="httpRequestMethod">method with which to make the web request</param>
        /// <param name="resultsReturnFormat">REST return format of the query</param>
        /// <param name="cursorValueTokenPath">JSON or XML path to the cursor token node</param>
        /// <param name="cursorQueryStringParameter">Query string parameter wih the cursor value into</param>
        /// <param name="cursorFinishedValue">Value the API returns when there are no more cursors</param>
        /// <param name="isCursorValueUrl">If the cursor value should be used in the next url request</param>
        /// <returns>a populated row store grid</returns>
        [SuppressMessage("Microsoft.Design", "CA1054:UriParametersShouldNotBeStrings", MessageId = "1#")]
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        public static Grid LoadGrid(IRestConnection connection,
            String endpointUrl,
            string postData,
            string contentType,
            IList<RestColumn> columns,
            WebRequestMethod httpRequestMethod,
            ApiReturnFormat resultsReturnFormat,
            String rootPath,
            string cursorValueTokenPath,
            string cursorQueryStringParameter,
            string cursorFinishedValue,
            bool isCursorValueUrl)
        {
            // Passes no headers.
            return LoadGrid(connection, endpointUrl, postData, contentType, columns, httpRequestMethod, resultsReturnFormat, rootPath, cursorValueTokenPath, cursorQueryStringParameter, cursorFinishedValue, isCursorValueUrl, null);
        }

        /// <summary>
        /// Gets a grid from a webrequest against a RESTful API.
        /// </summary>
        /// <param name="connection">Connection to an API</param>
        /// <param name="endpointUrl">The endpoint of the API to query</param>
        /// <param name="postData">Form POST data that will be included in the post.  Ignored if the request type is anything other than a POST.</param>
        /// <param name="contentType">Content type of form inputs.   Ignored if the request type is anything other than a POST.</param>
        /// <param name="columns">Collections of columns to map to the API return values.</param>
        /// <param name="httpRequestMethod">method with which to make the web request</param>
        /// <param name="resultsReturnFormat">REST return format of the query</param>
        /// <param name="cursorValueTokenPath">JSON or XML path to the cursor token node</param>
        /// <param name="cursorQueryStringParameter">Query string parameter wih the cursor value into</param>
        /// <param name="cursorFinishedValue">Value the API returns when there are no more cursors</param>
        /// <param name="isCursorValueUrl">If the cursor value should be used in the next url request</param>
        /// <returns>a populated row store grid</returns>
        [SuppressMessage("Microsoft.Design", "CA1054:UriParametersShouldNotBeStrings", MessageId = "1#")]
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        public static Grid LoadGrid(IRestConnection connection,
            String endpointUrl,
            string postData,
            string contentType,
            IList<RestColumn> columns,
            WebRequestMethod httpRequestMethod,
            ApiReturnFormat resultsReturnFormat,
            String rootPath,
            string cursorValueTokenPath,
            string cursorQueryStringParameter,
            string cursorFinishedValue,
            bool isCursorValueUrl,
            IList<RestRequestHeader> headers)
        {
            // These are the same checks the reader makes, so bad arguments fail before anything is
            // built.
            if (connection == null)
            {
                throw new ArgumentNullException("connection");
            }
            if (String.IsNullOrEmpty(endpointUrl))
            {
                throw new ArgumentNullException("endpointUrl");
            }
            if (columns == null)
            {
                throw new ArgumentNullException("columns");
            }
            if (rootPath == null)
            {
                throw new ArgumentNullException("rootPath");
            }

            // New up RestDataReader
            var restDataReader = new RestDataReader(connection, endpointUrl, postData, contentType, columns, httpRequestMethod, resultsReturnFormat, rootPath, cursorValueTokenPath, cursorQueryStringParameter, cursorFinishedValue, isCursorValueUrl, headers);

            // The reader is handed to Grid and is not disposed here.
            return new Grid(restDataReader, false);
        }

        /// <summary>
        /// Returns the first column's first row of an API query
        /// </summary>
        /// <param name="connection">The open connection</param>
        /// <param name="endpointUrl">The URL to query</param>
        /// <param name="postData">Form POST data that will be included in the post.  Ignored if the request type is anything other than a POST.</param>
        /// <param name="contentType">Content type of form inputs.   Ignored if the request type is anything other than a POST.</param>
        /// <param name="httpRequestMethod">HTTP method type forthe query</param>
        /// <param name="resultsReturnFormat">JSON or XML representing the results format</param>
        /// <param name="pathToValue">JSONPath token to start with</param>
        /// <returns>a SQL-safe object with a database-friendly value type</returns>
        [SuppressMessage("Microsoft.Design", "CA1054:UriParametersShouldNotBeStrings", MessageId = "1#")]
        public static object ExecuteScalar(IRestConnection connection,
            String endpointUrl,
            string postData,
            string contentType,
            WebRequestMethod httpRequestMethod,
            ApiReturnFormat resultsReturnFormat,
            string pathToValue)
        {
            // Passes no headers.
            return ExecuteScalar(connection, endpointUrl, postData, contentType, httpRequestMethod, resultsReturnFormat, pathToValue, null);
        }

        [SuppressMessage("Microsoft.Design", "CA1054:UriParametersShouldNotBeStrings", MessageId = "1#")]
        public static object ExecuteScalar(IRestConnection connection,
            String endpointUrl,
            string postData,
            string contentType,
            WebRequestMethod httpRequestMethod,
            ApiReturnFormat resultsReturnFormat,
            string pathToValue,
            IList<RestRequestHeader> headers)
        {
            // Only null is rejected here; the JSON unpacker also rejects an empty path with
            // ArgumentNullException.
            if (connection == null)
            {
                throw new ArgumentNullException("connection");
            }
            if (String.IsNullOrEmpty(endpointUrl))
            {
                throw new ArgumentNullException("endpointUrl");
            }
            if (pathToValue == null)
            {
                throw new ArgumentNullException("pathToValue");
            }

            // Makes a single request and does no cursor paging, unlike LoadGrid.
            var response = connection.GetApiWebRequestString(httpRequestMethod, endpointUrl, postData, contentType, headers);

            var getter = UnpackerFactory.GetUnpacker(resultsReturnFormat);
            // Returns the raw token value, or null when the path matches nothing in the JSON
            // reply.
            return getter.GetSingleValue(response, pathToValue);

        }

        /// <summary>
        /// Executes a REST call against an API endpoint and returns nothing. 
        /// </summary>
        /// <param name="connection">The open connection</param>
        /// <param name="endpointUrl">The URL to query</param>
        /// <param name="postData">Form POST data that will be included in the post.  Ignored if the request type is anything other than a POST.</param>
        /// <param name="contentType">Content type of form inputs.   Ignored if the request type is anything other than a POST.</param>
        /// <param name="httpRequestMethod">HTTP method type forthe query</param>
        [SuppressMessage("Microsoft.Design", "CA1054:UriParametersShouldNotBeStrings", MessageId = "1#")]
        public static void ExecuteNonQuery(IRestConnection connection,
                    String endpointUrl,
                    string postData,
                    string contentType,
                    WebRequestMethod httpRequestMethod)
        {
            // Passes no headers.
            ExecuteNonQuery(connection, endpointUrl, postData, contentType, httpRequestMethod, null);
        }

        /// <summary>
        /// Executes a REST call against an API endpoint and returns nothing. 
        /// </summary>
        /// <param name="connection">The open connection</param>
        /// <param name="endpointUrl">The URL to query</param>
        /// <param name="postData">Form POST data that will be included in the post.  Ignored if the request type is anything other than a POST.</param>
        /// <param name="contentType">Content type of form inputs.   Ignored if the request type is anything other than a POST.</param>
        /// <param name="httpRequestMethod">HTTP method type forthe query</param>
        /// <param name="headers">Header values to include</param>
        [SuppressMessage("Microsoft.Design", "CA1054:UriParametersShouldNotBeStrings", MessageId = "1#")]
        public static void ExecuteNonQuery(IRestConnection connection,
                    String endpointUrl,
                    string postData,
                    string contentType,
                    WebRequestMethod httpRequestMethod,
                    IList<RestRequestHeader> headers)
        {
            if (connection == null)
            {
                throw new ArgumentNullException("connection");
            }
            if (String.IsNullOrEmpty(endpointUrl))
            {
                throw new ArgumentNullException("endpointUrl");
            }

            // The reply is discarded, and any exception from the connection reaches the caller.
            connection.GetApiWebRequestString(httpRequestMethod, endpointUrl, postData, contentType, headers);
        }
    }
}
