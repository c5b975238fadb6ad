/*
 * Implements IRestApiEndPoint as a mutable holder: name, root JSON path and help URL are fixed at
 * construction, and every other setting can be reassigned. Only the constructor validates input,
 * and the setters accept any value, including null. Of the list members only Parameters starts as
 * an empty list. OutputColumns, Headers, XmlNamespaces and AuthenticationResults stay null until
 * assigned, so code that reads them must check for null.
 */
using System;
using System.Collections.Generic;
using GarbeNix.Common.Rest;

namespace GarbeNix.TaskFactory.Models
{
    public class RestApiEndPoint : IRestApiEndPoint
    {
        private readonly string _name;
        private string _url;
        private readonly string _rootJsonPath;
        private readonly string _apiHelpUrl;
        private List<RestApiEndPointParameter> _parameters;
        private List<OutputColumn> _outputColumns;
        private string _postBody;
        private WebRequestMethod _httpMethod;
        private ApiReturnFormat _returnType;
        private RestApiPaging _paging;
        private List<RestApiHeader> _headers;
        private List<RestApiXmlNamespace> _xmlNamespaces;
        private List<RestApiAuthenticationResult> _authenticationResults;

        /// <summary>
        /// Checks run in this order, so when several arguments are bad the exception names the
        /// first one. rootJsonPath and apiHelpUrl may be empty but not null, while name and url
        /// must be non-empty. For example, name "" with rootJsonPath null throws for rootJsonPath.
        /// PostBody and Paging remain null, and HttpMethod and ReturnType keep their enum default
        /// values.
        /// </summary>
        public RestApiEndPoint(string name, string url, string rootJsonPath, string apiHelpUrl)
        {
            if (rootJsonPath == null)
                throw new ArgumentNullException("rootJsonPath");
            if (apiHelpUrl == null)
                throw new ArgumentNullException("apiHelpUrl");
            if (String.IsNullOrEmpty(name))
                throw new ArgumentNullException("name");
            if (String.IsNullOrEmpty(url))
                throw new ArgumentNullException("url");
            this._name = name;
            this._url = url;
            this._rootJsonPath = rootJsonPath;
            this._apiHelpUrl = apiHelpUrl;
            this._parameters = new List<RestApiEndPointParameter>();
        }

        public string Name
        {
            get { return this._name; }
        }

        public string Url
        {
            get { return this._url; }
            // Unlike the constructor, this setter does not reject null or empty values, so a later
            // assignment can clear the URL.
            set { this._url = value; }
        }

        public List<RestApiEndPointParameter> Parameters
        {
            get { return this._parameters; }
            // Assigning replaces the list reference, so the list can become null, and the getter
            // returns the live list, which callers can change in place.
            set { this._parameters = value; }
        }

        public List<OutputColumn> OutputColumns
        {
            get { return this._outputColumns; }
            set { this._outputColumns = value; }
        }

        public string RootJsonPath
        {
            get { return this._rootJsonPath; }
        }

        public string ApiHelpUrl
        {
            get { return this._apiHelpUrl; }
        }

        public string PostBody
        {
            get { return this._postBody; }
            set { this._postBody = value; }
        }

        public WebRequestMethod HttpMethod
        {
            get { return this._httpMethod; }
            set { this._httpMethod = value; }
        }

        public ApiReturnFormat ReturnType
        {
            get { return this._returnType; }
            set { this._returnType = value; }
        }

        public RestApiPaging Paging
        {
            get { return this._paging; }
            set { this._paging = value; }
        }

        public List<RestApiHeader> Headers
        {
            get { return this._headers; }
            set { this._headers = value; }
        }

        public List<RestApiXmlNamespace> XmlNamespaces
        {
            get { return this._xmlNamespaces; }
            set { this._xmlNamespaces = value; }
        }


        public List<RestApiAuthenticationResult> AuthenticationResults
        {
            get { return this._authenticationResults; }
            set { this._authenticationResults = value; }
        }
    }

}
