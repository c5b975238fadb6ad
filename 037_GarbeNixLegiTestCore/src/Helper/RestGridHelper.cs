using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

using GarbeNix.Common.Rest;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Core.Filtering;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>Class RestGridHelper</summary>
    public static class RestGridHelper
    {
        /// <summary>Loads the grid.</summary>
        /// <param name="connection">The connection.</param>
        /// <param name="endpointUrl">The endpoint URL.</param>
        /// <param name="postData">The post data.</param>
        /// <param name="contentType">The content type.</param>
        /// <param name="columns">The columns.</param>
        /// <param name="httpRequestMethod">The http request method.</param>
        /// <param name="resultsReturnFormat">The results return format.</param>
        /// <param name="rootPath">The root path.</param>
        /// <param name="cursorValueTokenPath">The cursor value token path.</param>
        /// <param name="cursorQueryStringParameter">The cursor query string parameter.</param>
        /// <param name="cursorFinishedValue">The cursor finished value.</param>
        /// <param name="isCursorValueUrl">if set to <c>true</c> [is cursor value URL].</param>
        /// <param name="headers">The headers.</param>
        /// <param name="filterExpression">The filter expression.</param>
        /// <returns>Grid.</returns>
        /// <exception cref="System.ArgumentNullException">
        /// connection
        /// or
        /// endpointUrl
        /// or
        /// columns
        /// or
        /// rootPath
        /// </exception>
        [SuppressMessage("Microsoft.Design", "CA1054:UriParametersShouldNotBeStrings", MessageId = "1#", Justification = "For simplicity of code generation")]
        public static Grid LoadGrid(
            IRestConnection connection,
            string endpointUrl,
            string postData,
            string contentType,
            IList<RestColumn> columns,
            WebRequestMethod httpRequestMethod,
            ApiReturnFormat resultsReturnFormat,
            string rootPath,
            string cursorValueTokenPath,
            string cursorQueryStringParameter,
            string cursorFinishedValue,
            bool isCursorValueUrl,
            IList<RestRequestHeader> headers,
            string filterExpression)
        {
            // Only connection, endpointUrl, columns and rootPath are required; the other arguments
            // go to RestDataReader unchecked.
            if (connection == null)
            {
                throw new ArgumentNullException("connection");
            }

            // An empty URL is rejected too, with ArgumentNullException.
            if (string.IsNullOrEmpty(endpointUrl))
            {
                throw new ArgumentNullException("endpointUrl");
            }

            if (columns == null)
            {
                throw new ArgumentNullException("columns");
            }

            if (rootPath == null)
            {
                // An empty rootPath is allowed; only null is rejected.
                throw new ArgumentNullException("rootPath");
            }

            // The reader is disposed once the grid is built, so Grid must read all rows inside
            // this block.
            using (var reader = new RestDataReader(
                connection,
                endpointUrl,
                postData,
                contentType,
                columns,
                httpRequestMethod,
                resultsReturnFormat,
                rootPath,
                cursorValueTokenPath,
                cursorQueryStringParameter,
                cursorFinishedValue,
                isCursorValueUrl,
                headers))
            {
                // Without a filter expression the grid is built from the raw reader.
                if (string.IsNullOrEmpty(filterExpression))
                {
                    return new Grid(reader, false);
                }
                
                // The filtered reader wraps the raw one, and both are disposed after the Grid has
                // read from them.
                using (var filteredReader = FilterFactory.Create(filterExpression).Apply(reader))
                {
                    return new Grid(filteredReader, false);
                }


            }
        }
    }
}
