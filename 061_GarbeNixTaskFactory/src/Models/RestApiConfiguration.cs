/*
 * Reads an XML configuration file into a list of REST endpoint descriptions. LoadConfiguration
 * checks the path, parses the file and hands the root element to LoadEndPoints. LoadEndPoints
 * builds one RestApiEndPoint per EndPoints/EndPoint element and fills in its parameters, paging,
 * output columns, post body, namespaces, headers and authentication results through the Get
 * helpers. The file path is kept in a field so that GetOutputColumns and GetParameters can name it
 * in their error messages, which relies on LoadConfiguration having run first. Missing optional
 * attributes fall back to defaults, and unparsable values surface as the exceptions thrown by
 * Enum.Parse or Convert.
 */
using System;
using System.IO;
using System.Xml;
using System.Linq;
using System.Xml.Linq;
using System.Globalization;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using System.Collections.Generic;
using System.Xml.XPath;
using GarbeNix.Common.Rest;

namespace GarbeNix.TaskFactory.Models
{
    /// <summary>
    /// The load steps are virtual or protected so that a subclass or test can replace how
    /// endpoints, columns and parameters are read.
    /// </summary>
    public class RestApiConfiguration : IRestApiConfiguration
    {
        #region Fields

        /// <summary>
        /// Set by LoadConfiguration before parsing and read only when building error messages, so
        /// it is null if the column or parameter readers run without a prior load.
        /// </summary>
        private string _configurationFile;

        #endregion

        #region Constructors

        public RestApiConfiguration()
        {
            // Starts with an empty list so that EndPoints is not null before any file is loaded.
            EndPoints = new List<IRestApiEndPoint>();
        }

        #endregion

        #region Properties

        /// <summary>
        /// Each LoadConfiguration call replaces this list as a whole rather than appending to it.
        /// </summary>
        public List<IRestApiEndPoint> EndPoints { get; set; }

        #endregion

        #region Methods

        /// <summary>
        /// A second call discards the endpoints from the first. A null or empty path throws
        /// ArgumentNullException, and a path with no file throws ArgumentException.
        /// </summary>
        public virtual void LoadConfiguration(string configurationFile)
        {
            if (string.IsNullOrEmpty(configurationFile)) throw new ArgumentNullException("configurationFile");
            if (!File.Exists(configurationFile)) throw new ArgumentException(string.Format(CultureInfo.InvariantCulture, "Configuration file '{0}' does not exist.", configurationFile));

            // Stored before parsing so that errors raised while reading columns and parameters can
            // name this file.
            _configurationFile = configurationFile;

            // Load the root element we need to worrk with
            var readerSettings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Parse, XmlResolver = null };
            XDocument configDoc;
            // The reader accepts a DTD in the file, and with no resolver set it does not fetch
            // external resources. The using block closes the file once the document has loaded,
            // and malformed XML throws from XDocument.Load.
            using (var reader = XmlReader.Create(configurationFile, readerSettings))
            {
                configDoc = XDocument.Load(reader);
            }
            // The root element's name is not checked; only its EndPoints/EndPoint children are
            // read.
            var root = configDoc.Root;

            EndPoints = LoadEndPoints(root);
        }

        /// <summary>
        /// Returns the endpoints in document order, or an empty list when there are no EndPoint
        /// elements. The first invalid endpoint aborts the whole load with an exception, so no
        /// partial list is returned.
        /// </summary>
        protected virtual List<IRestApiEndPoint> LoadEndPoints(XElement root)
        {
            // Load the end points from the file
            var endPointElements = root.XPathSelectElements("./EndPoints/EndPoint");
            var endPoints = new List<IRestApiEndPoint>();
            foreach (var endPoint in endPointElements)
            {
                var endPointNameAttribute = endPoint.Attribute("Name");
                var endPointUrlAttribute = endPoint.Attribute("Url");
                var rootJsonPath = endPoint.Attribute("RootJsonPath");
                var apiUrlAttribute = endPoint.Attribute("ApiUrl");
                var endpointReturnTypeAttribute = endPoint.Attribute("ReturnType");
                var httpMethodAttribute = endPoint.Attribute("HttpMethod");

                // Name and Url are the only required attributes, and a missing one throws a plain
                // Exception. An empty value passes this check but is then rejected by the
                // RestApiEndPoint constructor with ArgumentNullException.
                if (endPointNameAttribute == null) throw new Exception("The name parameter for an endpoint is missing from the configuration. All endpoints must have a name.");
                if (endPointUrlAttribute == null) throw new Exception(string.Format("The url parameter for an endpoint is missing from the configuration. All endpoints must have a url."));

                // RootJsonPath and ApiUrl default to empty strings rather than null because the
                // RestApiEndPoint constructor throws on null for both.
                string jsonRootRowPath = string.Empty;
                if (rootJsonPath != null) jsonRootRowPath = rootJsonPath.Value;

                string apiUrl = string.Empty;
                if (apiUrlAttribute != null) apiUrl = apiUrlAttribute.Value;

                // The defaults are Json and Get. Enum.Parse is case-sensitive here, so a wrongly
                // cased or unknown name throws ArgumentException, while a numeric string is taken
                // as the underlying enum value.
                var retType = ApiReturnFormat.Json;
                var httpMethod = WebRequestMethod.Get;
                if (endpointReturnTypeAttribute != null)
                {
                    retType = (ApiReturnFormat)Enum.Parse(typeof(ApiReturnFormat), endpointReturnTypeAttribute.Value);
                }
                if (httpMethodAttribute != null)
                {
                    httpMethod = (WebRequestMethod)Enum.Parse(typeof(WebRequestMethod), httpMethodAttribute.Value);
                }

                // The endpoint name is passed to the column and parameter readers only so that
                // their error messages can name the endpoint.
                var ep = new RestApiEndPoint(endPointNameAttribute.Value, endPointUrlAttribute.Value, jsonRootRowPath, apiUrl)
                              {
                                  ReturnType = retType,
                                  HttpMethod = httpMethod,
                                  Parameters = GetParameters(endPoint, endPointNameAttribute.Value),
                                  Paging = GetPaging(endPoint),
                                  OutputColumns = GetOutputColumns(endPoint, endPointNameAttribute.Value),
                                  PostBody = GetPostBody(endPoint),
                                  XmlNamespaces = GetXmlNamespaces(endPoint),
                                  Headers = GetHeaders(endPoint),
                                  AuthenticationResults = GetAuthenticationResults(endPoint)
                              };
                endPoints.Add(ep);
            }
            return endPoints;
        }

        /// <summary>
        /// Returns null rather than an empty object when the endpoint has no Paging child, so
        /// callers must check for null. Missing attributes leave their strings null.
        /// IsPagingTokenUrl is false when absent; otherwise Convert.ToBoolean accepts "true" or
        /// "false" in any case and throws FormatException on other text such as "1".
        /// </summary>
        private static RestApiPaging GetPaging(XElement endPoint)
        {
            var paging = endPoint.XPathSelectElement("./Paging");
            if (paging == null) return null;
            var pagingTokenAttribute = paging.Attribute("PagingToken");
            var isFinishedPagingValue = paging.Attribute("IsFinishedPagingValue");
            var pagingQueryStringValue = paging.Attribute("PagingQueryStringValue");
            var ipt = paging.Attribute("IsPagingTokenUrl");
            return new RestApiPaging()
            {
                PagingToken = pagingTokenAttribute?.Value,
                PagingQueryStringValue = pagingQueryStringValue?.Value,
                IsFinishedPagingValue = isFinishedPagingValue?.Value,
                IsPagingTokenUrl = ipt != null && Convert.ToBoolean(ipt.Value)
            };
        }

        /// <summary>
        /// Each Namespace element becomes one entry, and a missing Prefix or Uri becomes an empty
        /// string. The list is empty when the XmlNamespaces section is absent.
        /// </summary>
        private List<RestApiXmlNamespace> GetXmlNamespaces(XElement endPoint)
        {
            return (from ns in endPoint.XPathSelectElements("./XmlNamespaces/Namespace")
                    let prefixAtt = ns.Attribute("Prefix")
                    let uriAtt = ns.Attribute("Uri")
                    select new RestApiXmlNamespace
                    {
                        Prefix = prefixAtt?.Value ?? string.Empty,
                        Uri = uriAtt?.Value ?? string.Empty
                    }).ToList();
        }

        /// <summary>
        /// Each Result element becomes one entry, with a missing Name or Value becoming an empty
        /// string. Duplicate names are kept as separate entries.
        /// </summary>
        private List<RestApiAuthenticationResult> GetAuthenticationResults(XElement endPoint)
        {
            return (from ns in endPoint.XPathSelectElements("./AuthenticationResults/Result")
                    let nameAtt = ns.Attribute("Name")
                    let valueAtt = ns.Attribute("Value")
                    select new RestApiAuthenticationResult
                    {
                        Name = nameAtt?.Value ?? string.Empty,
                        Value = valueAtt?.Value ?? string.Empty
                    }).ToList();
        }
        /// <summary>
        /// Works the same way for Headers/Header; nothing removes duplicate or empty header names.
        /// </summary>
        private List<RestApiHeader> GetHeaders(XElement endPoint)
        {
            return (from ns in endPoint.XPathSelectElements("./Headers/Header")
                    let nameAtt = ns.Attribute("Name")
                    let valueAtt = ns.Attribute("Value")
                    select new RestApiHeader
                    {
                        Name = nameAtt?.Value ?? string.Empty,
                        Value = valueAtt?.Value ?? string.Empty
                    }).ToList();
        }

        /// <summary>
        /// Returns the concatenated text of the first PostBody element, including any text in its
        /// child elements, or an empty string when there is no PostBody.
        /// </summary>
        private static string GetPostBody(XElement endPoint)
        {
            return endPoint.XPathSelectElement("./PostBody")?.Value ?? string.Empty;
        }


        /// <summary>
        /// Taking an xml element for an end point, get the output columns as a list.
        /// </summary>
        /// <param name="endPoint">The xml element for the end point. Passed in to allow mocking.</param>
        protected virtual List<OutputColumn> GetOutputColumns(XElement endPoint, string currentElementName)
        {
            // Load the output columns for the end point
            var outputColumnElements = endPoint.XPathSelectElements("./OutputColumns/OutputColumn");
            var outputColumnList = new List<OutputColumn>();
            foreach (var outputColumn in outputColumnElements)
            {
                var dataTypeAttribute = outputColumn.Attribute("DataType");
                // Without a DataType attribute a column is DT_WSTR. With one, the value must be
                // integer text and is cast without checking that it names a defined enum member.
                var type = DataType.DT_WSTR;
                if (dataTypeAttribute != null)
                {
                    type = (DataType)Convert.ToInt32(dataTypeAttribute.Value);
                }
                var nameAttribute = outputColumn.Attribute("Name");
                // A column with no Name aborts loading with an XmlException that names the
                // endpoint and the file.
                if (nameAttribute == null)
                {
                    throw new XmlException(string.Format(CultureInfo.InvariantCulture, "Could not load configuration file. There is an attribute with a missing name element in the '{0}' section of '{1}'", currentElementName, _configurationFile));
                }
                var columnName = nameAttribute.Value.ToString();

                var lengthAttribute = outputColumn.Attribute("Length");
                // Length, Precision, Scale and CodePage each default to 0 when absent. A present
                // value that is not integer text makes Convert.ToInt32 throw FormatException.
                var length = lengthAttribute == null ? 0 : Convert.ToInt32(lengthAttribute.Value);

                var precisionAttribute = outputColumn.Attribute("Precision");
                var precision = precisionAttribute == null ? 0 : Convert.ToInt32(precisionAttribute.Value);

                var scaleAttribute = outputColumn.Attribute("Scale");
                var scale = scaleAttribute == null ? 0 : Convert.ToInt32(scaleAttribute.Value);

                var codePageAttribute = outputColumn.Attribute("CodePage");
                var codePage = codePageAttribute == null ? 0 : Convert.ToInt32(codePageAttribute.Value);

                var tokenPath = outputColumn.Attribute("TokenPath");
                // The TokenPath attribute is stored as the column's ColumnMetadata, and is empty
                // when absent.
                var tempStr = tokenPath == null ? string.Empty : Convert.ToString(tokenPath.Value);

                // LineageID starts at 0 here; nothing in this class assigns it another value.
                var col = new OutputColumn()
                              {
                                  Name = columnName,
                                  CodePage = codePage,
                                  ColumnMetadata = tempStr,
                                  DataType = type,
                                  Length = length,
                                  Precision = precision,
                                  Scale = scale,
                                  LineageID = 0
                              };
                outputColumnList.Add(col);
            }
            return outputColumnList;
        }

        /// <summary>
        /// Given an end point as an XElement, pull all the aprameters in that end point
        /// and return them as a list.
        /// </summary>
        protected virtual List<RestApiEndPointParameter> GetParameters(XElement endPoint, string currentElementName)
        {
            // Load any parameters the end point requires
            var paramsList = endPoint.XPathSelectElements("./Parameters/Parameter");
            var parameters = new List<RestApiEndPointParameter>();
            foreach (var param in paramsList)
            {
                // The parameter type is kept as a type-name string, defaulting to "System.String"
                // when there is no Type attribute.
                var pType = param.Attribute("Type")?.Value ?? "System.String";

                var paremNameElement = param.Attribute("Name");
                if (paremNameElement == null)
                {
                    throw new XmlException(string.Format(CultureInfo.InvariantCulture, "Could not load configuration file. There is an attribute with a missing name element in the '{0}' section of '{1}'", currentElementName, _configurationFile));
                }
                var pName = paremNameElement.Value;

                var paremVDescriptiont = param.Attribute("Description");
                var pDescription = paremVDescriptiont == null ? string.Empty : paremVDescriptiont.Value;

                var paramRequiredAttribute = param.Attribute("Required");
                // Required is false unless the attribute parses as true. Any text other than a
                // boolean throws FormatException.
                var pRequired = paramRequiredAttribute != null && Convert.ToBoolean(paramRequiredAttribute.Value);

                // Parameters are added in document order, and duplicate names are not detected.
                var ep = new RestApiEndPointParameter(pName, pType, pDescription, pRequired);
                parameters.Add(ep);
            }
            return parameters;
        }

        #endregion
    }
}
