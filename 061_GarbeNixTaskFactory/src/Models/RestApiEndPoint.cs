/*
 * Holds one endpoint's settings as loaded from configuration. The name, help URL and root JSON
 * path are fixed at construction, while the URL and every list or option can be reassigned
 * afterwards. Parameters starts as an empty list, but OutputColumns, Headers, XmlNamespaces,
 * AuthenticationResults and Paging stay null until assigned.
 */
using System;
using Collection = System.Collections.Generic.List<System.String>;
using System.Collections.Generic;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using GarbeNix.Common.Rest;

namespace GarbeNix.TaskFactory.Models
{
    public class RestApiEndPoint : IRestApiEndPoint
    {
        #region Fields

        private readonly string _name;
        private string _url;
        private readonly string _rootJsonPath;
        private readonly string _apiHelpUrl;
        private List<RestApiEndPointParameter> _parameters;
        private List<OutputColumn> _outputColumns;

        #endregion

        #region Constructors

        /// <summary>
        /// rootJsonPath and apiHelpUrl may be empty but not null, whereas name and url must be
        /// non-empty. Each violation throws ArgumentNullException.
        /// </summary>
        public RestApiEndPoint(string name, string url, string rootJsonPath, string apiHelpUrl)
        {
            if (rootJsonPath == null) throw new ArgumentNullException("rootJsonPath");
            if (apiHelpUrl == null) throw new ArgumentNullException("apiHelpUrl");

            if (string.IsNullOrEmpty(name)) throw new ArgumentNullException("name");
            if (string.IsNullOrEmpty(url)) throw new ArgumentNullException("url");
            _name = name;
            _url = url;
            _rootJsonPath = rootJsonPath;
            _apiHelpUrl = apiHelpUrl;

            _parameters = new List<RestApiEndPointParameter>();

        }

        #endregion

        #region Properties
        public string Name
        {
            get { return _name; }
        }

        /// <summary>
        /// Unlike Name, the URL can be changed after construction.
        /// </summary>
        public string Url
        {
            get { return _url; }
            set { _url = value; }
        }

        public List<RestApiEndPointParameter> Parameters
        {
            get { return _parameters; }
            set { _parameters = value; }
        }

        public List<OutputColumn> OutputColumns
        {
            get { return _outputColumns; }
            set { _outputColumns = value; }
        }
        public string RootJsonPath
        {
            get { return _rootJsonPath; }
        }

        public string ApiHelpUrl
        {
            get { return _apiHelpUrl; }
        }

        public string PostBody { get; set; }

        public WebRequestMethod HttpMethod { get; set; }

        public ApiReturnFormat ReturnType { get; set; }

        public RestApiPaging Paging { get; set; }

        public List<RestApiHeader> Headers { get; set; }

        public List<RestApiXmlNamespace> XmlNamespaces { get; set; }

        public List<RestApiAuthenticationResult> AuthenticationResults { get; set; }
        #endregion

    }
}
